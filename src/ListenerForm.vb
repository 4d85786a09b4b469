''' <summary>
''' Intercepts a custom window message and, only when its lParam equals SH_BECOME_MAGIC_LONG
''' (isValidParam returns -1, otherwise 0), brings the form held in frmActive to the foreground.
''' Toggling TopMost on then off lifts it above other windows without leaving it pinned there. A
''' minimized form is restored, and DoEvents lets that finish before the bring-to-front steps
''' repeat. On Error Resume Next makes any failure in this sequence be ignored. Every message,
''' including this one, still goes to MyBase.WndProc.
''' </summary>
Public Class ListenerForm
    Private Declare Function SetForegroundWindow Lib "user32.dll" (ByVal hWnd As Integer) As Integer

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Dim lRet As Integer

        Select Case m.Msg
            Case Native.Win32.CustomMsg.SH_BECOME_DONT_START_MESSAGE
                On Error Resume Next
                lRet = isValidParam(m.LParam.ToInt32)
                If lRet Then
                    If frmActive IsNot Nothing Then
                        With frmActive
                            .TopMost = True
                            .TopMost = False
                            .BringToFront()
                            .Focus()
                            SetForegroundWindow(.Handle)
                            ' Set the window state if necessary.
                            If .WindowState = FormWindowState.Minimized Then
                                .WindowState = FormWindowState.Normal
                            End If
                            ' Process the event queue so that
                            ' minimizing the form is completed.
                            Application.DoEvents()
                            ' Bring the form to the front.
                            .BringToFront()
                            .Focus()
                            SetForegroundWindow(.Handle)
                        End With
                    End If
                End If
        End Select
        MyBase.WndProc(m)
    End Sub
    Function isValidParam(ByVal lParam As Integer) As Integer
        isValidParam = -1
        Select Case lParam
            Case Native.Win32.CustomMsg.SH_BECOME_MAGIC_LONG
            Case Else
                isValidParam = 0
        End Select
    End Function
End Class
