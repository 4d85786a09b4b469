Imports System.IO
Imports System.Net

Module modWeb
    ''' <summary>
    ''' The Boolean result is returned boxed as Object. It is False only when an exception is
    ''' caught, and True when URI fails the IsNullString check and nothing is downloaded.
    ''' </summary>
    Public Function HttpDownload(URI As String, Username As String, Password As String, LocalFile As String, ExpectedSize As Integer, Optional DialogTitle As String = "") As Object
        'Download a file from a web server
        '  As parameters, specify:
        '    URI - the URI of the file to be downloaded on the web server
        '    Username - the username (blank for anonymous access)
        '    Password - the password (blank for anonymous access)
        '    LocalFile  - the location for saving the downloaded file
        '    ExpectedSize - the excepetd size of the file; if 0, no progressbar is shown
        '    DialogTitle - the title for the download dialog

        Dim intTotalSize As Integer
        Dim intPct As Integer
        Dim success As Boolean = True
        Dim bytBuffer(2047) As Byte
        Dim intAmtRead As Integer
        Dim lsMsg As String
        Dim X As Integer

        If Not IsNullString(URI) Then

            Try

                URI = URI.Replace("\", "/")    'Convert UNC-like to website

                ARMValUp.WriteToDebugLog("httpDownload: Downloading " & URI)

                Net.ServicePointManager.Expect100Continue = True
                ' These ServicePointManager settings are process-wide, so later requests anywhere
                ' in the application are also limited to TLS 1.2.
                Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12


                Dim request = DirectCast(WebRequest.Create(URI), HttpWebRequest)
                ' Timeout is in milliseconds and covers GetResponse, so a server that does not
                ' answer within 15 seconds sends control to the Catch.
                request.Timeout = 15000

                ' The proxy comes from settings shared with the rest of the program, not from this
                ' function's parameters.
                If UseProxyServer = True Then
                    Dim proxy As WebProxy

                    proxy = New WebProxy(ProxyServerAddress, ProxyServerPort)
                    proxy.Credentials = New NetworkCredential(ProxyUsername, ProxyPassword)
                    request.Proxy = proxy
                End If

                request.Credentials = New NetworkCredential(Username, Password)


                Using response = DirectCast(request.GetResponse, HttpWebResponse)

                    Using bytStream As Stream = response.GetResponseStream

                        lsMsg = "Downloading..."
                        Using dialogBox As New DownloadForm

                        If Not IsNullString(DialogTitle) Then
                            dialogBox.Text = DialogTitle
                        Else
                            dialogBox.Text = "Downloading " & URI
                        End If

                        dialogBox.lblDownload.Text = lsMsg

                        ' With ExpectedSize 0 the progress bar is left untouched, and the label
                        ' shows a growing row of dots instead of a percentage.
                        If Not ExpectedSize = 0 Then
                            dialogBox.pb.Visible = True
                            dialogBox.pb.Minimum = 0
                            dialogBox.pb.Maximum = ExpectedSize
                        End If

                        Using bytFile As New FileStream(LocalFile, FileMode.Create)

                            Do
                                ' Each pass reads up to 2048 bytes. Read returns 0 at end of
                                ' stream, which ends the loop because Loop While treats a zero
                                ' Integer as False.
                                intAmtRead = bytStream.Read(bytBuffer, 0, bytBuffer.Length)
                                intTotalSize += intAmtRead
                                bytFile.Write(bytBuffer, 0, intAmtRead)

                                X += 1
                                ' The dialog first appears on the 100th read, so a download that
                                ' needs fewer reads never shows it. With full buffers that is
                                ' under roughly 200 KB.
                                If X Mod 100 = 0 Then    'update every x iterations

                                    If X = 100 Then  'First time we've done this

                                        If Not frmActive Is Nothing Then
                                            dialogBox.Show(frmActive)
                                        Else
                                            dialogBox.Show()
                                        End If

                                    End If

                                    If Not ExpectedSize = 0 Then
                                        ' ExpectedSize is counted in units of 1000 bytes. For
                                        ' example, with ExpectedSize 500 and 250000 bytes read,
                                        ' the bar is at 250 and intPct is 250000 / 10 / 500 = 50.
                                        ' Math.Min keeps the bar within Maximum if more data
                                        ' arrives than expected.
                                        dialogBox.pb.Value = Math.Min(CInt(intTotalSize / 1000), ExpectedSize)
                                        intPct = CInt(intTotalSize / 10 / ExpectedSize)
                                        lsMsg = "Downloading... " & Format(intPct, "##") & "%"
                                    Else
                                        lsMsg = lsMsg & "."
                                    End If
                                    dialogBox.lblDownload.Text = lsMsg
                                    dialogBox.Refresh()
                                    ' DoEvents lets the form repaint and respond, because the
                                    ' download runs on the UI thread.
                                    My.Application.DoEvents()

                                End If

                            Loop While intAmtRead

                            bytStream.Close()
                            bytFile.Flush()
                            bytFile.Close()

                            dialogBox.Close()
                            dialogBox.Dispose()
                        End Using
                        End Using

                        bytStream.Close()

                    End Using
                    response.Close()
                End Using

            Catch ex As Exception

                success = False
                ' Any failure in the request, the response or the local file is logged with the
                ' URI and turned into a False result instead of being raised.
                ARMValUp.WriteToDebugLog("httpDownload: Error" & ControlChars.CrLf & URI & ControlChars.CrLf & ex.Message)

            End Try

            ARMValUp.WriteToDebugLog("httpDownload: Done")

        End If

        Return success

    End Function

End Module
