' Stand-in for the vendor's installers (Update.exe, GDMdef.exe, the "Disable_" ones, ARMperm.exe,
' ARMrenewUpd.exe and the prerequisite installers), which cannot be had here. The stand-in web
' server serves this one program under each name its catalogue (catalogue.ini in the folder that
' ARM_STUB_DATA names) lists, as lines  FileName=registry key under HKLM|value|value name|file.
' Run under one of those names, it records that it ran by writing its arguments to the key. When
' the line gives a value, it leaves what the real installer leaves: the value under its name
' (Version when none is given) and, for the ODBC driver, the file; then it runs on past the
' program's 5-second "did not execute" rule, as a real installer does. No value: it writes none
' and exits at once. A name the catalogue lacks exits with 1.
Imports System.IO
Imports Microsoft.Win32

Module Installer
    Function Main(ByVal args() As String) As Integer
        Dim sName As String = Path.GetFileName(Reflection.Assembly.GetEntryAssembly().Location)
        Dim sCatalogue As String = Path.Combine(Environment.GetEnvironmentVariable("ARM_STUB_DATA") & "", "catalogue.ini")
        If Not File.Exists(sCatalogue) Then Return 1
        For Each sLine As String In File.ReadAllLines(sCatalogue)
            If sLine.StartsWith(sName & "=", StringComparison.OrdinalIgnoreCase) Then
                Dim sParts() As String = (sLine.Substring(sName.Length + 1) & "|||").Split("|"c)
                Dim bInstalls As Boolean = sParts(1).Trim().Length > 0
                ' Written through and closed, so the program sees it while this one still runs.
                Using k As RegistryKey = Registry.LocalMachine.CreateSubKey(sParts(0).Trim())
                    k.SetValue("Arguments", String.Join(" ", args))
                    If bInstalls Then k.SetValue(If(sParts(2).Trim().Length > 0, sParts(2).Trim(), "Version"), sParts(1).Trim())
                    k.Flush()
                End Using
                If bInstalls Then
                    If sParts(3).Trim().Length > 0 Then
                        Dim sFile As String = Path.GetFullPath(sParts(3).Trim().Replace("\"c, "/"c))
                        Directory.CreateDirectory(Path.GetDirectoryName(sFile))
                        File.WriteAllText(sFile, "")
                    End If
                    Threading.Thread.Sleep(5500)
                End If
                Return 0
            End If
        Next
        Return 1
    End Function
End Module
