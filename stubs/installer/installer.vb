' Stand-in for the vendor's installers (Update.exe, GDMdef.exe, the "Disable_" ones, ARMperm.exe,
' ARMrenewUpd.exe and the prerequisite installers), which cannot be had here. The stand-in web
' server serves this one program under each name its catalogue (catalogue.ini in the folder that
' ARM_STUB_DATA names) lists, as lines  FileName=registry key under HKLM|Version.
' Run under one of those names, it records that it ran by writing its arguments to the key, and
' writes the Version the catalogue gives there, as the real installer does (no Version: it writes
' none). A name the catalogue lacks exits with 1.
Imports System.IO
Imports Microsoft.Win32

Module Installer
    Function Main(ByVal args() As String) As Integer
        Dim sName As String = Path.GetFileName(Reflection.Assembly.GetEntryAssembly().Location)
        Dim sCatalogue As String = Path.Combine(Environment.GetEnvironmentVariable("ARM_STUB_DATA") & "", "catalogue.ini")
        If Not File.Exists(sCatalogue) Then Return 1
        For Each sLine As String In File.ReadAllLines(sCatalogue)
            If sLine.StartsWith(sName & "=", StringComparison.OrdinalIgnoreCase) Then
                Dim sParts() As String = sLine.Substring(sName.Length + 1).Split("|"c)
                Dim sKey As String = "HKEY_LOCAL_MACHINE\" & sParts(0).Trim()
                Registry.SetValue(sKey, "Arguments", String.Join(" ", args))
                If sParts.Length > 1 AndAlso sParts(1).Trim().Length > 0 Then
                    Registry.SetValue(sKey, "Version", sParts(1).Trim())
                End If
                Return 0
            End If
        Next
        Return 1
    End Function
End Module
