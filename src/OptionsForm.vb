''' <summary>
''' Copies the proxy and download-folder globals into the controls on load. On OK it writes them
''' back: text is trimmed, a port without leading digits becomes 0 through Val, and the folder is
''' either eFolders.ARMDef or 0 for the system temp choice. SetProxySettings and
''' SetDownloadFolderSetting then store them, and Cancel closes without writing. The icon is read
''' from frmMsg, so the message form must already be loaded.
''' </summary>
Public Class OptionsForm

    Private Sub OptionsForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Icon = frmMsg.Icon
        chkUseProxy.Checked = UseProxyServer
        txtAddress.Text = ProxyServerAddress
        txtPort.Text = CStr(ProxyServerPort)
        txtUser.Text = ProxyUsername
        txtPassword.Text = ProxyPassword
        optARMDef.Checked = (DownloadFolder = eFolders.ARMDef)
        optSystemTemp.Checked = Not optARMDef.Checked
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        UseProxyServer = chkUseProxy.Checked
        ProxyServerAddress = txtAddress.Text.Trim
        ProxyServerPort = CInt(Val(txtPort.Text))
        ProxyUsername = txtUser.Text.Trim
        ProxyPassword = txtPassword.Text.Trim
        If optARMDef.Checked Then DownloadFolder = eFolders.ARMDef Else DownloadFolder = 0
        Call SetProxySettings()
        Call SetDownloadFolderSetting()
        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub
End Class
