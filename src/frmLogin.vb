Public Class frmLogin

    Private Sub frmLogin_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Icon = frmMsg.Icon
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' A positive result is the serial number; anything else leaves the dialog open for another try.
        Dim InvalidDatabase As Boolean
        Dim iResult As Integer = IsValidARMUserDB(txtUserName.Text, txtPassword.Text, InvalidDatabase)
        If iResult > 0 Then
            SN = iResult
            Me.Close()
        Else
            lblStatus.Text = "The user name or password was not accepted. Please try again."
        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub
End Class
