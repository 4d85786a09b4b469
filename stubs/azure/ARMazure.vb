' Stand-in for ARMazure.exe, the vendor's Azure download tool (ARM_Install\Azure under the
' definition root), which cannot be had here. Its one argument is "source|file|destination":
' it fetches source/file over http from the stand-in web server, through the proxy setting the
' program keeps in the registry, and writes it to destination. Exits with 1 when it cannot.
Imports System.Net
Imports Microsoft.Win32

Module ARMazure
    Function Main(ByVal args() As String) As Integer
        Dim sParts() As String = String.Join(" ", args).Split("|"c)
        If sParts.Length < 3 Then Return 1
        Dim sUrl As String = (sParts(0).TrimEnd("/"c) & "/" & sParts(1)).Replace("https://", "http://")
        Const sKey As String = "HKEY_LOCAL_MACHINE\Software\Garredex Data Management\ARM"
        Try
            Using wc As New WebClient
                If CStr(Registry.GetValue(sKey, "Use Proxy", "0")) <> "0" Then
                    wc.Proxy = New WebProxy(CStr(Registry.GetValue(sKey, "Proxy Address", "")), CInt(Registry.GetValue(sKey, "Proxy Port", "0")))
                End If
                wc.DownloadFile(sUrl, sParts(2).Replace("\"c, "/"c))
            End Using
            Return 0
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
            Return 1
        End Try
    End Function
End Module
