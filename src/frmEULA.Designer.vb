<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEULA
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEULA))
        Me.lblHdg = New System.Windows.Forms.Label()
        Me.lblPleaseRead = New System.Windows.Forms.Label()
        Me.chkAccept = New System.Windows.Forms.CheckBox()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.rtf = New System.Windows.Forms.RichTextBox()
        Me.SuspendLayout()
        '
        'lblHdg
        '
        Me.lblHdg.AutoSize = True
        Me.lblHdg.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHdg.Location = New System.Drawing.Point(17, 11)
        Me.lblHdg.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblHdg.Name = "lblHdg"
        Me.lblHdg.Size = New System.Drawing.Size(159, 17)
        Me.lblHdg.TabIndex = 0
        Me.lblHdg.Text = "ARM License Update"
        '
        'lblPleaseRead
        '
        Me.lblPleaseRead.AutoSize = True
        Me.lblPleaseRead.Location = New System.Drawing.Point(17, 31)
        Me.lblPleaseRead.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblPleaseRead.Name = "lblPleaseRead"
        Me.lblPleaseRead.Size = New System.Drawing.Size(319, 17)
        Me.lblPleaseRead.TabIndex = 1
        Me.lblPleaseRead.Text = "Please carefully read the following license update"
        '
        'chkAccept
        '
        Me.chkAccept.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkAccept.AutoSize = True
        Me.chkAccept.Location = New System.Drawing.Point(31, 373)
        Me.chkAccept.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.chkAccept.Name = "chkAccept"
        Me.chkAccept.Size = New System.Drawing.Size(312, 21)
        Me.chkAccept.TabIndex = 3
        Me.chkAccept.Text = "I accept the terms of the ARM license update"
        Me.chkAccept.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.Enabled = False
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(368, 400)
        Me.cmdOK.Margin = New System.Windows.Forms.Padding(4, 4, 4, 0)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(117, 27)
        Me.cmdOK.TabIndex = 4
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(493, 400)
        Me.cmdCancel.Margin = New System.Windows.Forms.Padding(4, 4, 0, 0)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(117, 27)
        Me.cmdCancel.TabIndex = 5
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'rtf
        '
        Me.rtf.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rtf.BackColor = System.Drawing.Color.White
        Me.rtf.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rtf.ForeColor = System.Drawing.Color.Black
        Me.rtf.Location = New System.Drawing.Point(31, 79)
        Me.rtf.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.rtf.Name = "rtf"
        Me.rtf.ReadOnly = True
        Me.rtf.Size = New System.Drawing.Size(717, 286)
        Me.rtf.TabIndex = 2
        Me.rtf.TabStop = False
        Me.rtf.Text = resources.GetString("rtf.Text")
        '
        'frmEULA
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(781, 438)
        Me.Controls.Add(Me.rtf)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.chkAccept)
        Me.Controls.Add(Me.lblPleaseRead)
        Me.Controls.Add(Me.lblHdg)
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.MinimizeBox = False
        Me.Name = "frmEULA"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Check for Updates"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Public WithEvents lblHdg As System.Windows.Forms.Label
    Public WithEvents lblPleaseRead As System.Windows.Forms.Label
    Public WithEvents chkAccept As System.Windows.Forms.CheckBox
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents rtf As RichTextBox
End Class
