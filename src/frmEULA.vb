''' <summary>
''' License dialog where OK is enabled only while chkAccept is checked. OK closes with
''' DialogResult.OK and Cancel with DialogResult.Cancel, so a modal caller can read the choice.
''' </summary>
Public Class frmEULA

    Private Sub chkAccept_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAccept.CheckedChanged
        Me.cmdOK.Enabled = Me.chkAccept.Checked
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
