' Stand-in for expand.exe, the Windows cabinet tool, which is not to be had here. It takes the
' two command forms the program uses and hands on to Debian's cabextract, found on PATH:
'   expand.exe "x.cab" "out-file"               the cabinet's file written as out-file
'   expand.exe "x.cab" -R -F:* "out-folder"     every file of the cabinet into out-folder
' Backslashes in the paths are folder separators, as on Windows.
Imports System.IO

Module Expand
    Function Main(ByVal args() As String) As Integer
        If args.Length < 2 Then
            Console.Error.WriteLine("usage: expand.exe source.cab destination | expand.exe source.cab -R -F:* folder")
            Return 1
        End If
        Dim sCab As String = args(0).Replace("\"c, "/"c)
        Dim sDest As String = args(args.Length - 1).Replace("\"c, "/"c)
        If args.Length > 2 Then
            Directory.CreateDirectory(sDest)
            Return CabExtract(sCab, sDest)
        End If
        Dim sWork As String = Path.Combine(Path.GetTempPath(), "expand-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sWork)
        Try
            Dim iRet As Integer = CabExtract(sCab, sWork)
            Dim sFiles() As String = Directory.GetFiles(sWork, "*", SearchOption.AllDirectories)
            If iRet <> 0 OrElse sFiles.Length = 0 Then Return If(iRet <> 0, iRet, 1)
            If File.Exists(sDest) Then File.Delete(sDest)
            File.Move(sFiles(0), sDest)
            Return 0
        Finally
            Directory.Delete(sWork, True)
        End Try
    End Function

    Private Function CabExtract(ByVal sCab As String, ByVal sFolder As String) As Integer
        Dim psi As New ProcessStartInfo("cabextract", "-q -d """ & sFolder & """ """ & sCab & """")
        psi.UseShellExecute = False
        Using p As Process = Process.Start(psi)
            p.WaitForExit()
            Return p.ExitCode
        End Using
    End Function
End Module
