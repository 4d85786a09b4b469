<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OptionsForm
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.fraProxy = New System.Windows.Forms.GroupBox()
        Me.chkUseProxy = New System.Windows.Forms.CheckBox()
        Me.lblAddress = New System.Windows.Forms.Label()
        Me.txtAddress = New System.Windows.Forms.TextBox()
        Me.lblPort = New System.Windows.Forms.Label()
        Me.txtPort = New System.Windows.Forms.TextBox()
        Me.lblUser = New System.Windows.Forms.Label()
        Me.txtUser = New System.Windows.Forms.TextBox()
        Me.lblPassword = New System.Windows.Forms.Label()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.fraDownload = New System.Windows.Forms.GroupBox()
        Me.optSystemTemp = New System.Windows.Forms.RadioButton()
        Me.optARMDef = New System.Windows.Forms.RadioButton()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.fraProxy.SuspendLayout()
        Me.fraDownload.SuspendLayout()
        Me.SuspendLayout()
        '
        'fraProxy
        '
        Me.fraProxy.Controls.Add(Me.chkUseProxy)
        Me.fraProxy.Controls.Add(Me.lblAddress)
        Me.fraProxy.Controls.Add(Me.txtAddress)
        Me.fraProxy.Controls.Add(Me.lblPort)
        Me.fraProxy.Controls.Add(Me.txtPort)
        Me.fraProxy.Controls.Add(Me.lblUser)
        Me.fraProxy.Controls.Add(Me.txtUser)
        Me.fraProxy.Controls.Add(Me.lblPassword)
        Me.fraProxy.Controls.Add(Me.txtPassword)
        Me.fraProxy.Location = New System.Drawing.Point(12, 12)
        Me.fraProxy.Name = "fraProxy"
        Me.fraProxy.Size = New System.Drawing.Size(360, 150)
        Me.fraProxy.TabIndex = 0
        Me.fraProxy.TabStop = False
        Me.fraProxy.Text = "Proxy / Firewall"
        '
        'chkUseProxy
        '
        Me.chkUseProxy.AutoSize = True
        Me.chkUseProxy.Location = New System.Drawing.Point(12, 20)
        Me.chkUseProxy.Name = "chkUseProxy"
        Me.chkUseProxy.TabIndex = 0
        Me.chkUseProxy.Text = "Use a proxy server"
        Me.chkUseProxy.UseVisualStyleBackColor = True
        '
        'lblAddress
        '
        Me.lblAddress.AutoSize = True
        Me.lblAddress.Location = New System.Drawing.Point(12, 50)
        Me.lblAddress.Name = "lblAddress"
        Me.lblAddress.TabIndex = 1
        Me.lblAddress.Text = "Address:"
        '
        'txtAddress
        '
        Me.txtAddress.Location = New System.Drawing.Point(100, 47)
        Me.txtAddress.Name = "txtAddress"
        Me.txtAddress.Size = New System.Drawing.Size(160, 20)
        Me.txtAddress.TabIndex = 2
        '
        'lblPort
        '
        Me.lblPort.AutoSize = True
        Me.lblPort.Location = New System.Drawing.Point(270, 50)
        Me.lblPort.Name = "lblPort"
        Me.lblPort.TabIndex = 3
        Me.lblPort.Text = "Port:"
        '
        'txtPort
        '
        Me.txtPort.Location = New System.Drawing.Point(302, 47)
        Me.txtPort.Name = "txtPort"
        Me.txtPort.Size = New System.Drawing.Size(48, 20)
        Me.txtPort.TabIndex = 4
        '
        'lblUser
        '
        Me.lblUser.AutoSize = True
        Me.lblUser.Location = New System.Drawing.Point(12, 83)
        Me.lblUser.Name = "lblUser"
        Me.lblUser.TabIndex = 5
        Me.lblUser.Text = "User Name:"
        '
        'txtUser
        '
        Me.txtUser.Location = New System.Drawing.Point(100, 80)
        Me.txtUser.Name = "txtUser"
        Me.txtUser.Size = New System.Drawing.Size(250, 20)
        Me.txtUser.TabIndex = 6
        '
        'lblPassword
        '
        Me.lblPassword.AutoSize = True
        Me.lblPassword.Location = New System.Drawing.Point(12, 116)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.TabIndex = 7
        Me.lblPassword.Text = "Password:"
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(100, 113)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(250, 20)
        Me.txtPassword.TabIndex = 8
        '
        'fraDownload
        '
        Me.fraDownload.Controls.Add(Me.optSystemTemp)
        Me.fraDownload.Controls.Add(Me.optARMDef)
        Me.fraDownload.Location = New System.Drawing.Point(12, 170)
        Me.fraDownload.Name = "fraDownload"
        Me.fraDownload.Size = New System.Drawing.Size(360, 75)
        Me.fraDownload.TabIndex = 1
        Me.fraDownload.TabStop = False
        Me.fraDownload.Text = "Download Folder"
        '
        'optSystemTemp
        '
        Me.optSystemTemp.AutoSize = True
        Me.optSystemTemp.Location = New System.Drawing.Point(12, 20)
        Me.optSystemTemp.Name = "optSystemTemp"
        Me.optSystemTemp.TabIndex = 0
        Me.optSystemTemp.Text = "System temporary folder"
        Me.optSystemTemp.UseVisualStyleBackColor = True
        '
        'optARMDef
        '
        Me.optARMDef.AutoSize = True
        Me.optARMDef.Location = New System.Drawing.Point(12, 45)
        Me.optARMDef.Name = "optARMDef"
        Me.optARMDef.TabIndex = 1
        Me.optARMDef.Text = "Temp folder under the ARM definition root"
        Me.optARMDef.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(216, 255)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 2
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(297, 255)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'OptionsForm
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(384, 290)
        Me.Controls.Add(Me.fraProxy)
        Me.Controls.Add(Me.fraDownload)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "OptionsForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Options"
        Me.fraProxy.ResumeLayout(False)
        Me.fraProxy.PerformLayout()
        Me.fraDownload.ResumeLayout(False)
        Me.fraDownload.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents fraProxy As System.Windows.Forms.GroupBox
    Public WithEvents chkUseProxy As System.Windows.Forms.CheckBox
    Friend WithEvents lblAddress As System.Windows.Forms.Label
    Public WithEvents txtAddress As System.Windows.Forms.TextBox
    Friend WithEvents lblPort As System.Windows.Forms.Label
    Public WithEvents txtPort As System.Windows.Forms.TextBox
    Friend WithEvents lblUser As System.Windows.Forms.Label
    Public WithEvents txtUser As System.Windows.Forms.TextBox
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Public WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents fraDownload As System.Windows.Forms.GroupBox
    Public WithEvents optSystemTemp As System.Windows.Forms.RadioButton
    Public WithEvents optARMDef As System.Windows.Forms.RadioButton
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents cmdCancel As System.Windows.Forms.Button
End Class
