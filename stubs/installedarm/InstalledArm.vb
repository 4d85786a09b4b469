' Stand-in for an installed ARM (the host program), which is not rebuilt here. It writes what an
' ARM 10 installation leaves: the registry values under HKLM\Software\Garredex Data Management\ARM
' (ARMversion "A", the install path, the definition root, UseSQLite), the proxy setting pointing
' at the stand-in web server, the folders, and an empty ARMupdtDebug.txt in the ARM settings
' folder so that the program logs its messages there.
' Usage: InstalledArm.exe <install folder> <definition root> <proxy port>
Imports System.IO
Imports Microsoft.Win32

Module InstalledArm
    Sub Main(ByVal args() As String)
        Const sARM As String = "HKEY_LOCAL_MACHINE\Software\Garredex Data Management\ARM"
        Dim sInstall As String = args(0)
        Dim sDefRoot As String = args(1)
        Dim sSettings As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData),
                                               "Garredex Data Management", "ARM", "A.0")
        For Each sFolder As String In {sInstall, sDefRoot, sSettings}
            Directory.CreateDirectory(sFolder)
        Next
        Registry.SetValue(sARM, "ARMversion", "A")
        ' Mono's registry tells value names apart by case, and the permission check reads this spelling.
        Registry.SetValue(sARM, "ARMVersion", "A")
        Registry.SetValue(sARM & "\A", "Install Path", sInstall)
        Registry.SetValue(sARM, "Definition Root Path", sDefRoot)
        Registry.SetValue(sARM, "UseSQLite", "True")
        Registry.SetValue(sARM, "Use Proxy", "1")
        Registry.SetValue(sARM, "Proxy Address", "127.0.0.1")
        Registry.SetValue(sARM, "Proxy Port", args(2))
        Dim sLog As String = Path.Combine(sSettings, "ARMupdtDebug.txt")
        If Not File.Exists(sLog) Then File.WriteAllText(sLog, "")
        Console.WriteLine("ARM settings folder: " & sSettings)
    End Sub
End Module
