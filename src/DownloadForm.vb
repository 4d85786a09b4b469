''' <summary>
''' Form whose load handler copies its window icon from frmMsg.
''' </summary>
Public Class DownloadForm

    Private Sub DownloadForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Icon = frmMsg.Icon
    End Sub
End Class
