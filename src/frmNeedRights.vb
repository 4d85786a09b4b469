' Dialog whose two links each launch the target stored in their Tag text; OK closes it.
Imports System.Windows.Forms

Public Class frmNeedRights
    Private Sub LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles llRights.LinkClicked, LinkLabel1.LinkClicked
        ' Any failure while reading the Tag or launching it is skipped silently.
        On Error Resume Next
        Process.Start(sender.tag.tostring)
    End Sub
    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        Me.Close
    End Sub
End Class
