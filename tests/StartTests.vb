' Start, sign-in and options: the progress window's first steps, the licence database download,
' the login dialog and the options dialog, through the program's own code.
Imports System.IO

''' <summary>
''' Grouped with the other "ARM" classes so the shared globals and registry are never changed by two
''' tests at once.
''' </summary>
<Collection("ARM")>
Public Class StartTests
    ''' <summary>
    ''' Every test starts from a freshly seeded installation, since xUnit builds a new instance per
    ''' test.
    ''' </summary>
    Public Sub New()
        ArmEnvironment.SeedInstalledArm()
    End Sub

    <Fact>
    Public Sub SetProgDirsFindsTheInstallationAndTheFolderStandIn()
        ' The seeded installation is version 10. Folder entries 1 and 18 end in a backslash, while
        ' entry 17 does not.
        Assert.Equal(10, ARMversion)
        Assert.Equal(ArmEnvironment.InstallDir & "\", sProgDirs(1))
        Assert.Equal(ArmEnvironment.DefRoot & "\", sProgDirs(18))
        Assert.Equal(ArmEnvironment.DefRoot, sProgDirs(17))
        Dim sAppData As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
        Assert.Equal(sAppData & "\Garredex Data Management\ARM\A.0\", sProgDirs(10))
        ' sGetTempPath adds "\" to whatever Path.GetTempPath() returns.
        Assert.Equal(Path.GetTempPath() & "\", sGetTempPath())

        ' Without a definition root in the registry, the common application data folder is used.
        DeleteHKLMRegistryString(ArmEnvironment.ArmKey, "Definition Root Path")
        ' After the registry value is deleted, the folders are worked out again with argument 0,
        ' and the definition root falls back to ARMdef under common application data.
        SetProgDirs(0)
        Dim sCommon As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
        Assert.Equal(sCommon & "\ARMdef\", sProgDirs(18))
    End Sub

    <Fact>
    Public Sub ConnectToARMClientsDBDownloadsExpandsAndOpensTheServedDatabase()
        ' The local database is deleted and the date stamp cleared, so passing proves the database
        ' was downloaded, expanded and read again.
        File.Delete(ArmEnvironment.InstallDir & "/ACIT2017.mdb")
        DbDateStamp = Nothing
        Assert.Equal(0, ConnectToARMClientsDB())
        Assert.Equal(New Date(2026, 12, 1), DbDateStamp)
        Assert.True(File.Exists(ArmEnvironment.InstallDir & "/ACIT2017.mdb"))
        Assert.True(File.Exists(ArmEnvironment.InstallDir & "/ACIT.mdw"))

        ' ExecCmd, which runs expand.exe, gives the tool's exit code, and -1 when the tool cannot be started.
        Dim sCab As String = Path.Combine(ArmEnvironment.Data, "files.gdmdata.example", "ARMupdt", "ACITmdw.cab")
        ' An exit code of 0 is passed through from the tool, while a path that does not exist
        ' gives -1.
        Assert.Equal(0, ExecCmd(0, "expand.exe", """" & sCab & """ """ & ArmEnvironment.Root & "/ACIT.mdw"""))
        Assert.Equal(-1, ExecCmd(0, ArmEnvironment.Root & "/missing/expand.exe", """" & sCab & """ ""x"""))
    End Sub

    <Fact>
    Public Sub HttpDownloadFetchesOverHttpsThroughTheProxyOnly()
        ArmEnvironment.Serve("files.vendor.example/ARMupdt/hello.txt", "hello")
        Dim sFile As String = Path.Combine(ArmEnvironment.Root, "hello.txt")
        ' The seeded settings route requests through the local proxy, which serves this file over
        ' https.
        Assert.True(CBool(HttpDownload("https://files.vendor.example/ARMupdt/hello.txt", "", "", sFile, 0, "")))
        Assert.Equal("hello", File.ReadAllText(sFile))
        File.Delete(sFile)

        ' A file larger than the size the caller expects is still fetched whole.
        ArmEnvironment.Serve("files.vendor.example/ARMupdt/large.bin", New String("x"c, 300000))
        ' The expected size of 100 does not cut the download short, and all 300000 bytes arrive.
        Assert.True(CBool(HttpDownload("https://files.vendor.example/ARMupdt/large.bin", "", "", sFile, 100, "")))
        Assert.Equal(300000, New FileInfo(sFile).Length)
        File.Delete(sFile)

        ' A file the server lacks: False, no file is left, and it is not asked for again over http.
        Dim sLog As String = sProgDirs(10).Replace("\", "/") & "ARMupdtDebug.txt"
        ' An empty log is created so that HttpDownload's log entries get written and can be
        ' searched for a plain-http retry.
        File.WriteAllText(sLog, "")
        Assert.False(CBool(HttpDownload("https://files.vendor.example/ARMupdt/missing.txt", "", "", sFile, 0, "")))
        Assert.False(File.Exists(sFile))
        Assert.DoesNotContain("http://files.vendor.example", File.ReadAllText(sLog))
        File.Delete(sLog)

        ' Without the proxy setting the vendor's host cannot be reached.
        UseProxyServer = False
        Assert.False(CBool(HttpDownload("https://files.vendor.example/ARMupdt/hello.txt", "", "", sFile, 0, "")))
        Assert.False(File.Exists(sFile))
    End Sub

    <Fact>
    Public Sub LoginDialogRefusesANameAndPasswordTheDatabaseHoldsNoPassingLicenceFor()
        Dim c As New ClientInfoType With {.TelvinoID = "G-1001", .SerNum = 4101, .Version = 10, .CompanyID = 20,
            .Company = "Acme Trials", .Name = "Jane Smith", .PassWord = "secret", .Rights = "U", .AddIns = 0}
        ' The database is repacked after the row is added and then connected again, so the dialog
        ' reads the new client.
        ArmEnvironment.AddClient(c)
        ArmEnvironment.RepackDatabase()
        Assert.Equal(0, ConnectToARMClientsDB())
        SN = 0
        Dim f As New frmLogin
        f.Show()
        f.txtUserName.Text = "Jane Smith"
        f.txtPassword.Text = "secret"
        f.cmdOK.PerformClick()
        ' A refused login leaves SN at 0 and keeps the dialog open with the password masked.
        ' Cancel then hides it without signing in.
        Assert.Equal(0, SN)
        Assert.Contains("not accepted", f.lblStatus.Text)
        Assert.True(f.Visible)
        Assert.Equal("*"c, f.txtPassword.PasswordChar)

        f.cmdCancel.PerformClick()
        Assert.False(f.Visible)
        Assert.Equal(0, SN)
        ' The added rows are removed and the database repacked, so later tests see it as before.
        ArmEnvironment.Sql("DELETE FROM ClientInfo")
        ArmEnvironment.Sql("DELETE FROM Flags")
        ArmEnvironment.RepackDatabase()
    End Sub

    <Fact>
    Public Sub OptionsDialogSavesTheProxyAndTheDownloadFolder()
        Dim f As New OptionsForm
        f.Show()
        ' The dialog opens with the seeded settings: proxy on at this machine and the system temp
        ' folder.
        Assert.True(f.chkUseProxy.Checked)
        Assert.Equal("127.0.0.1", f.txtAddress.Text)
        Assert.True(f.optSystemTemp.Checked)
        f.txtPort.Text = "3128"
        f.txtUser.Text = "proxyuser"
        f.txtPassword.Text = "proxypass"
        f.optARMDef.Checked = True
        f.cmdOK.PerformClick()

        ' The globals are set back to defaults before being read again, so the checks below prove
        ' the values came from what OK saved.
        UseProxyServer = False
        ProxyServerPort = 0
        ProxyUsername = ""
        DownloadFolder = 0
        ReadProxySettings()
        ReadDownloadFolderSetting()
        Assert.True(UseProxyServer)
        Assert.Equal("127.0.0.1", ProxyServerAddress)
        Assert.Equal(3128, ProxyServerPort)
        Assert.Equal("proxyuser", ProxyUsername)
        Assert.Equal("proxypass", ProxyPassword)
        ' Choosing the ARM definition folder is stored as 1, and the temporary path moves to
        ' DefRoot\Temp\.
        Assert.Equal(1, DownloadFolder)
        Assert.Equal(ArmEnvironment.DefRoot & "\Temp\", sGetTempPath())

        ' Cancel changes nothing.
        Dim g As New OptionsForm
        g.Show()
        g.txtPort.Text = "9999"
        g.cmdCancel.PerformClick()
        ' Cancel leaves the port saved earlier both in memory and in storage.
        Assert.Equal(3128, ProxyServerPort)
        ' Removed so later tests use the system temp folder again.
        DeleteHKLMRegistryString(ArmEnvironment.ArmKey, "DownloadFolder")
    End Sub
End Class
