<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmNeedRights
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.lblNeedPerm = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.llRights = New System.Windows.Forms.LinkLabel()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.FlowLayoutPanel1.SuspendLayout
        Me.SuspendLayout
        '
        'Label1
        '
        Me.Label1.AutoSize = true
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label1.Location = New System.Drawing.Point(3, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(396, 20)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Insufficient user rights to run Check for Updates"
        '
        'GroupBox1
        '
        Me.GroupBox1.Location = New System.Drawing.Point(3, 23)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(361, 11)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = false
        '
        'Label2
        '
        Me.Label2.AutoSize = true
        Me.Label2.Location = New System.Drawing.Point(3, 37)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(336, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Contact your IT department or IT support person to make this change:"
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.Controls.Add(Me.Label1)
        Me.FlowLayoutPanel1.Controls.Add(Me.GroupBox1)
        Me.FlowLayoutPanel1.Controls.Add(Me.Label2)
        Me.FlowLayoutPanel1.Controls.Add(Me.lblNeedPerm)
        Me.FlowLayoutPanel1.Controls.Add(Me.Label4)
        Me.FlowLayoutPanel1.Controls.Add(Me.llRights)
        Me.FlowLayoutPanel1.Controls.Add(Me.Label5)
        Me.FlowLayoutPanel1.Controls.Add(Me.LinkLabel1)
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(12, 12)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(407, 298)
        Me.FlowLayoutPanel1.TabIndex = 3
        '
        'lblNeedPerm
        '
        Me.lblNeedPerm.AutoSize = true
        Me.lblNeedPerm.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblNeedPerm.Location = New System.Drawing.Point(15, 60)
        Me.lblNeedPerm.Margin = New System.Windows.Forms.Padding(15, 10, 15, 10)
        Me.lblNeedPerm.Name = "lblNeedPerm"
        Me.lblNeedPerm.Size = New System.Drawing.Size(367, 28)
        Me.lblNeedPerm.TabIndex = 3
        Me.lblNeedPerm.Text = "Add permission to allow downloading executable installation files from :#1 to :#2"& _ 
    " or :#3"
        '
        'Label4
        '
        Me.Label4.AutoSize = true
        Me.Label4.Location = New System.Drawing.Point(3, 108)
        Me.Label4.Margin = New System.Windows.Forms.Padding(3, 10, 3, 3)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(381, 26)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "A complete listing of the required windows Security Settings is described on the "& _ 
    "TELVINO website at"
        '
        'llRights
        '
        Me.llRights.AutoSize = true
        Me.llRights.Location = New System.Drawing.Point(15, 140)
        Me.llRights.Margin = New System.Windows.Forms.Padding(15, 3, 10, 10)
        Me.llRights.Name = "llRights"
        Me.llRights.Size = New System.Drawing.Size(337, 13)
        Me.llRights.TabIndex = 5
        Me.llRights.TabStop = true
        Me.llRights.Tag = "https://www.vendor.example/media/documents/RequiredUserRights.pdf"
        Me.llRights.Text = "https://www.vendor.example/media/documents/RequiredUserRights.pdf"
        '
        'Label5
        '
        Me.Label5.AutoSize = true
        Me.Label5.Location = New System.Drawing.Point(3, 173)
        Me.Label5.Margin = New System.Windows.Forms.Padding(3, 10, 3, 3)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(399, 39)
        Me.Label5.TabIndex = 6
        Me.Label5.Text = "Compliance with the Windows Security Settings document and the ability to run Che"& _ 
    "ck for Updates to obtain the current ARM version is a requirement of free TELVINO sup"& _ 
    "port as outlined on the TELVINO website at"
        '
        'LinkLabel1
        '
        Me.LinkLabel1.AutoSize = true
        Me.LinkLabel1.Location = New System.Drawing.Point(15, 218)
        Me.LinkLabel1.Margin = New System.Windows.Forms.Padding(15, 3, 3, 10)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(252, 13)
        Me.LinkLabel1.TabIndex = 7
        Me.LinkLabel1.TabStop = true
        Me.LinkLabel1.Tag = "https://www.vendor.example/Support/Support Options"
        Me.LinkLabel1.Text = "https://www.vendor.example/Support/Support Options"
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(331, 340)
        Me.cmdOK.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(88, 22)
        Me.cmdOK.TabIndex = 15
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = true
        '
        'Label3
        '
        Me.Label3.AutoSize = true
        Me.Label3.Location = New System.Drawing.Point(12, 313)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(39, 13)
        Me.Label3.TabIndex = 16
        Me.Label3.Text = "Label3"
        '
        'frmNeedRights
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdOK
        Me.ClientSize = New System.Drawing.Size(431, 371)
        Me.ControlBox = false
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.FlowLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "frmNeedRights"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Rights Violation"
        Me.FlowLayoutPanel1.ResumeLayout(false)
        Me.FlowLayoutPanel1.PerformLayout
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub
    Friend WithEvents Label1 As Label
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents Label2 As Label
    Friend WithEvents FlowLayoutPanel1 As FlowLayoutPanel
    Friend WithEvents lblNeedPerm As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents llRights As LinkLabel
    Friend WithEvents Label5 As Label
    Friend WithEvents LinkLabel1 As LinkLabel
    Public WithEvents cmdOK As Button
    Friend WithEvents Label3 As Label
End Class
