Public Class MsgForm

    Private Sub MsgForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        frmMsg = Me
        SetFocusToPreviousInstance()
        RunUpdater()
    End Sub

    ''' <summary>Shows the text and repaints at once, since the long steps between calls run on the UI thread.</summary>
    Public Sub UpdateMessage(ByVal sMsg As String)
        lblMessage.Text = sMsg
        Me.Refresh()
    End Sub
End Class
