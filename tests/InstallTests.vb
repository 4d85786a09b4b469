' Installing the ticked updates, behind the licence check: installers served by the stand-in web
' server (the stand-in installer under each name its catalogue lists), install-from-INI actions,
' agreements, required versions, backups, the failure dialog and disabling expired components.
Imports System.IO
Imports System.IO.Compression
Imports Microsoft.Win32

''' <summary>
''' xUnit runs the tests of one collection one after another. These tests all change the program's
''' module globals, its registry keys and the web server's data folder, so keeping them in one
''' collection stops two tests from changing these at once.
''' </summary>
<Collection("ARM")>
Public Class InstallTests
    Implements IDisposable

    ''' <summary>
    ''' These are the registry key paths the status-window tests use: each component's Version is
    ''' read under them, and the test installer records its run there.
    ''' </summary>
    Private Const WebUpdt As String = StatusWindowTests.WebUpdt
    Private Const ArmWebUpdt As String = StatusWindowTests.ArmWebUpdt

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this runs before every test. The empty
    ''' catalogue.ini means the web server serves no installer name, and the test installer exits
    ''' with 1, until a test lists one.
    ''' </summary>
    Public Sub New()
        StatusWindowTests.Reset()
        File.WriteAllText(Path.Combine(ArmEnvironment.Data, "catalogue.ini"), "")
        ' Backup folder index 14 is pointed at ARMBackup under the ARM folder, where a test places
        ' an old-style backup to see what the backup step makes of it.
        sProgDirs(14) = sProgDirs(1) & "ARMBackup\"
        DoNotCloseARM = 0
    End Sub

    ''' <summary>
    ''' Runs after every test: it removes the stored download-folder choice and resets the global,
    ''' so a test that changes it does not pass it on to the next.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        DeleteHKLMRegistryString(ArmEnvironment.ArmKey, "DownloadFolder")
        DownloadFolder = 0
    End Sub

    ''' <summary>
    ''' Version is the value name the test installer writes when its catalogue line names none; the
    ''' tests expect Nothing for a value never written.
    ''' </summary>
    Private Shared Function RegVersion(ByVal sKey As String, Optional ByVal sName As String = "Version") As String
        Return ArmEnvironment.RegValue(sKey, sName)
    End Function

    Private Shared Function Cell(ByVal f As SelectUpdatesForm, ByVal Col As Integer, ByVal Row As Integer) As Control
        Return StatusWindowTests.Cell(f, Col, Row)
    End Function

    ''' <summary>
    ''' For example, Ini("[A]", "B=1") gives "[A]" &amp; vbCrLf &amp; "B=1" &amp; vbCrLf.
    ''' </summary>
    Private Shared Function Ini(ByVal ParamArray sLines() As String) As String
        Return String.Join(vbCrLf, sLines) & vbCrLf
    End Function

    <Fact>
    Public Sub InstallsAnInstallerAndAnIniComponentThenListsThemUpdated()
        ' The first number is compared with armupdtA's installed 1320250601, so ARM needs an
        ' update. The second equals GDMdef's installed 20261201, so GDMdef stays current.
        StatusWindowTests.ServeArmIni("1320260101", "20261201")
        lSetRegistryString(HKEY_LOCAL_MACHINE, ArmWebUpdt & "\armupdtA", "Version", "1320250601")
        lSetRegistryString(HKEY_LOCAL_MACHINE, WebUpdt & "\GDMdef", "Version", "20261201")
        ' The dictionary component's INI has one httpCopy action that puts codes.txt into the
        ' GDMdef folder under the definition root. That folder is created below, and the copied
        ' text is checked after the install.
        ArmEnvironment.Serve("files.gdmdata.example/pp/C1/gdmcodes/gdmcodesdb.txt", Ini("[GDMdict]", "Component=ARM Dictionary", "Version=20261215",
            "[Settings]", "NumActions=1", "[Action1]", "ActionType=httpCopy", "Source=https://files.gdmdata.example/pp/C1/gdmcodes/",
            "File=codes.txt", "Dest=%DefRoot%\GDMdef\codes.txt"))
        ArmEnvironment.Serve("files.gdmdata.example/pp/C1/gdmcodes/codes.txt", "codes 2026")
        ' Update.exe is answered with the test installer. It writes Version 1320260101 and its
        ' arguments under armupdtA, then waits past the 5-second rule so the run counts as
        ' executed.
        ArmEnvironment.Catalogue("Update.exe=" & ArmWebUpdt & "\armupdtA|1320260101")
        ' An installer without a command line after ARM's, which has one.
        ArmEnvironment.Serve("files.gdmdata.example/pp/C3/coop_updt/basfupdt.txt", Ini("[BASFcont]", "Component=Contract", "Version=9"))
        ' BASFcont.exe likewise records version 9, so its arguments can be compared with ARM's.
        ArmEnvironment.Catalogue("BASFcont.exe=" & WebUpdt & "\BASFcont|9")
        Directory.CreateDirectory(ArmEnvironment.DefRoot & "/GDMdef")
        Directory.CreateDirectory(ArmEnvironment.InstallDir & "/ARMBackup")
        ' An old-style backup in ARMBackup; after the update, exactly one zip named after it is
        ' expected in Backup under the install folder.
        File.WriteAllText(ArmEnvironment.InstallDir & "/ARMBackup/A7.ARMupdtInst.ini.a7z", "backup")

        ' Add-in bit 8 brings in the BASFcont component, whose INI is served above.
        Dim f As SelectUpdatesForm = StatusWindowTests.ShowStatusWindow(StatusWindowTests.SignIn(StatusWindowTests.Client(AddIns:=8)))
        Assert.True(CType(Cell(f, kSelectedCol, 3), CheckBox).Checked)
        f.cmdOK.PerformClick()

        ' OK runs the ticked rows; both ARM and row 3 report that their run started rather than a
        ' failure.
        Assert.Equal("Update Initiated", Cell(f, kStatusCol, 1).Text)
        Assert.Equal("Update Initiated", Cell(f, kStatusCol, 3).Text)
        Assert.Equal("1320260101", RegVersion(ArmWebUpdt & "\armupdtA"))
        ' The saved arguments show the command line ARM's installer is given. BASFcont's has no
        ' /COMPANYID.
        Assert.Equal("/NO_PROMPT /COMPANYID=20", RegVersion(ArmWebUpdt & "\armupdtA", "Arguments"))
        Assert.Equal("20261215", RegVersion(WebUpdt & "\GDMdict"))
        Assert.Equal("9", RegVersion(WebUpdt & "\BASFcont"))
        Assert.Equal("/NO_PROMPT", RegVersion(WebUpdt & "\BASFcont", "Arguments"))
        Assert.Equal("codes 2026", File.ReadAllText(ArmEnvironment.DefRoot & "/GDMdef/codes.txt"))
        Assert.Single(Directory.GetFiles(ArmEnvironment.InstallDir & "/Backup", "A7.ARMupdtInst.ini_*.zip"))

        ' RunUpdater's next pass shows the window again with fresh statuses.
        ReadUpdateInfoFromRegistry()
        ' Rereading the versions the installers wrote turns ARM and row 3 into Updated, while the
        ' untouched GDMdef stays Current Version. With nothing left to install, OK is expected to
        ' stay disabled.
        SetStatus()
        UpdateFormTable(f)
        f.EnableOkButton()
        Assert.Equal({"Updated", "Current Version", "Updated"}, {Cell(f, kStatusCol, 1).Text, Cell(f, kStatusCol, 2).Text, Cell(f, kStatusCol, 3).Text})
        Assert.Equal("1320260101", Cell(f, kCurrentVerCol, 1).Text)
        Assert.False(f.cmdOK.Enabled)
        f.Close()
    End Sub

    <Fact>
    Public Sub AnInstallerThatWritesNothingOrIsMissingGivesTheRightsDialog()
        ' Here ARM's offered version equals the installed one, and only GDMdef needs updating: it
        ' is installed as 20251201 and offered as 20261201.
        StatusWindowTests.ServeArmIni("1320250601", "20261201")
        lSetRegistryString(HKEY_LOCAL_MACHINE, ArmWebUpdt & "\armupdtA", "Version", "1320250601")
        lSetRegistryString(HKEY_LOCAL_MACHINE, WebUpdt & "\GDMdef", "Version", "20251201")
        ArmEnvironment.Serve("files.gdmdata.example/pp/C3/coop_updt/basfupdt.txt", Ini("[BASFcont]", "Component=Contract", "Version=9"))
        ' With an empty value part, the test installer records only its arguments and exits at
        ' once, inside the 5-second rule, so GDMdef is reported as not executed (Error Code 2).
        ' BASFcont.exe is on no catalogue line, so the server answers 404 and the download fails
        ' (Error Code 1).
        ArmEnvironment.Catalogue("GDMdef.exe=" & WebUpdt & "\GDMdef|")
        Dim sSeen As New List(Of String)
        ' Each rights dialog has its message recorded and is dismissed with OK so the install goes
        ' on; sSeen follows the order of the rows.
        Dim tmr As Timer = ArmEnvironment.WhenShown(Of frmNeedRights)(Sub(d)
                                                                           sSeen.Add(d.Label3.Text)
                                                                           d.cmdOK.PerformClick()
                                                                       End Sub)
        Dim f As SelectUpdatesForm = StatusWindowTests.ShowStatusWindow(StatusWindowTests.SignIn(StatusWindowTests.Client(AddIns:=8)))
        f.cmdOK.PerformClick()
        ' The watcher is stopped so it cannot act on the dialogs of a later test.
        tmr.Stop()

        Assert.Equal({"GDMdef was not executed (Error Code 2)", "BASFcont was not downloaded (Error Code 1)"}, sSeen)
        Assert.Equal("Unable to run update", Cell(f, kStatusCol, 2).Text)
        Assert.Equal("Unable to run update", Cell(f, kStatusCol, 4).Text)
        ' GDMdef's installer did run, with the full command line; only the version it should leave
        ' is missing.
        Assert.Equal("/NO_PROMPT /COMPANYID=20", RegVersion(WebUpdt & "\GDMdef", "Arguments"))
        ' The failures leave the download-folder choice at 0, which is the system temporary folder
        ' in the options window.
        Assert.Equal(0, DownloadFolder)
        f.Close()
    End Sub

    <Fact>
    Public Sub DetectAndRepairReinstallsArmWithoutTheRightsDialog()
        StatusWindowTests.ServeArmIni("1320260101", "20261201")
        lSetRegistryString(HKEY_LOCAL_MACHINE, ArmWebUpdt & "\armupdtA", "Version", "1320260101")
        lSetRegistryString(HKEY_LOCAL_MACHINE, WebUpdt & "\GDMdef", "Version", "20261201")
        ArmEnvironment.Catalogue("Update.exe=" & ArmWebUpdt & "\armupdtA|1320260101")
        ' Detect and Repair reinstalls ARM even though its installed version equals the offered
        ' one.
        RunType = eRunType.DetectAndRepair
        Dim sSeen As New List(Of String)
        Dim tmr As Timer = ArmEnvironment.WhenShown(Of frmNeedRights)(Sub(d)
                                                                           sSeen.Add(d.Label3.Text)
                                                                           d.cmdOK.PerformClick()
                                                                       End Sub)
        Dim f As SelectUpdatesForm = StatusWindowTests.ShowStatusWindow(StatusWindowTests.SignIn(StatusWindowTests.Client()))
        ' RunUpdater runs a Detect and Repair without asking, and the up-to-date ARM is installed again.
        f.RunSelectedUpdates(0)
        tmr.Stop()

        ' The test installer writes the version and outlasts the 5-second rule, so no rights
        ' dialog appears.
        Assert.Empty(sSeen)
        Assert.Equal("Update Initiated", Cell(f, kStatusCol, 1).Text)
        Assert.Equal("/NO_PROMPT /COMPANYID=20", RegVersion(ArmWebUpdt & "\armupdtA", "Arguments"))
        Assert.Equal("1320260101", RegVersion(ArmWebUpdt & "\armupdtA"))
        ' RunUpdater then shows the same window with ShowDialog; its Close must work (the timer hides it in any case).
        Dim bEnabled As Boolean
        ' The watcher records whether the window is enabled, then cancels and hides it. Hiding a
        ' form shown with ShowDialog ends the modal loop, so the test returns even if Cancel does
        ' not close it.
        tmr = ArmEnvironment.WhenShown(Of SelectUpdatesForm)(Sub(d)
                                                                 bEnabled = d.Enabled
                                                                 d.cmdCancel.PerformClick()
                                                                 d.Hide()
                                                             End Sub)
        f.ShowDialog()
        tmr.Stop()
        Assert.True(bEnabled)
        ' Cancel marks itself with the Tag "X", the mark the expired-component test checks before
        ' disabling.
        Assert.Equal("X", f.cmdCancel.Tag)
        f.Close()
    End Sub

    <Fact>
    Public Sub InstallFromIniCarriesOutEachAction()
        Dim sT As String = ArmEnvironment.DefRoot & "/T"
        Dim sSrc As String = Path.Combine(ArmEnvironment.Root, "src")
        Directory.CreateDirectory(sT)
        Directory.CreateDirectory(sSrc & "/folder")
        Directory.CreateDirectory(ArmEnvironment.InstallDir & "/Cab")
        File.WriteAllText(sSrc & "/s.txt", "source")
        File.WriteAllText(sSrc & "/folder/f.txt", "in folder")
        For Each sName As String In {"kept.txt", "always.txt", "never.txt", "samedate.txt", "gone.txt"}
            File.WriteAllText(sT & "/" & sName, "old")
            ' Every target is made two days old, so its date differs from that of the freshly
            ' written source.
            File.SetLastWriteTime(sT & "/" & sName, Now.AddDays(-2))
        Next
        File.WriteAllText(ArmEnvironment.InstallDir & "/Cab/b.txt", "old b")
        ArmEnvironment.Serve("files.gdmdata.example/pp/T/new.txt", "new")
        For Each sName As String In {"a.txt", "b.txt", "c.txt"}
            File.WriteAllText(sSrc & "/" & sName, "cab " & sName)
        Next
        ' gcab builds T.cab, holding a.txt, b.txt and c.txt, in the server's data under
        ' files.gdmdata.example/pp/T. That matches the Updt_Path and Updt_Exe given below, so the
        ' cab actions download it from there.
        ArmEnvironment.Run("gcab", "-c -n """ & ArmEnvironment.Data & "/files.gdmdata.example/pp/T/T.cab"" a.txt b.txt c.txt", sSrc)
        Dim sAzure As String = ArmEnvironment.DefRoot & "/ARM_Install/Azure"
        Directory.CreateDirectory(sAzure)
        ' The Azure action runs ARMazure.exe from ARM_Install\Azure under the definition root.
        ' This copy fetches through the proxy the registry names, which is the test web server.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ARMazure.exe"), sAzure & "/ARMazure.exe", True)
        Dim sIni As String = Path.Combine(ArmEnvironment.Root, "T.ini")
        ' Nine actions cover each action type and overwrite rule; the result of each is checked
        ' below in the same order.
        File.WriteAllText(sIni, Ini("[TestComp]", "Version=42", "[Settings]", "NumActions=9",
            "[Action1]", "ActionType=httpCopy", "Source=https://files.gdmdata.example/pp/T/", "File=new.txt", "Dest=%DefRoot%\T\http.txt",
            "[Action2]", "ActionType=httpCopy", "Source=https://files.gdmdata.example/pp/T/", "File=new.txt", "Dest=%DefRoot%\T\kept.txt", "Overwrite=Never",
            "[Action3]", "ActionType=httpCopyCab", "NumFiles=2", "File1=a.txt", "Dest1=%MainDir%\Cab", "File2=b.txt", "Dest2=%MainDir%\Cab", "Overwrite2=PreserveExisting",
            "[Action4]", "ActionType=FileCopy", "Source=" & sSrc & "/s.txt", "Dest=%DefRoot%\T\always.txt", "Overwrite=Always",
            "[Action5]", "ActionType=FileCopy", "Source=" & sSrc & "/s.txt", "Dest=%DefRoot%\T\never.txt", "Overwrite=Never",
            "[Action6]", "ActionType=FileCopy", "Source=" & sSrc & "/s.txt", "Dest=%DefRoot%\T\samedate.txt", "Overwrite=SameDate",
            "[Action7]", "ActionType=FolderCopy", "Source=" & sSrc & "/folder", "Dest=%DefRoot%\T\folder", "Overwrite=Always",
            "[Action8]", "ActionType=FileDelete", "NumFiles=1", "File1=%DefRoot%\T\gone.txt",
            "[Action9]", "ActionType=AzureCopyCab", "NumFiles=1", "File1=c.txt", "Dest1=%DefRoot%\T\Azure"))
        ' Updt_Path and Updt_Exe name T.cab on the test server, from which the cab actions take
        ' their files.
        Dim ci As New ComponentInfoType With {.Key = "TestComp", .INI = sIni, .Updt_Exe = "T.cab", .Updt_Path = "https://files.gdmdata.example/pp/T"}
        ' -1 is True in Visual Basic, so InstallFromINI reports success.
        Assert.Equal(-1, InstallFromINI(ci))

        Assert.Equal("new", File.ReadAllText(sT & "/http.txt"))
        ' Overwrite=Never kept the existing file. PreserveExisting did the same for b.txt, while
        ' a.txt, absent before, was extracted.
        Assert.Equal("old", File.ReadAllText(sT & "/kept.txt"))
        Assert.Equal("cab a.txt", File.ReadAllText(ArmEnvironment.InstallDir & "/Cab/a.txt"))
        Assert.Equal("old b", File.ReadAllText(ArmEnvironment.InstallDir & "/Cab/b.txt"))
        Assert.Equal("source", File.ReadAllText(sT & "/always.txt"))
        Assert.Equal("old", File.ReadAllText(sT & "/never.txt"))
        ' SameDate replaced the two-day-old file with the source.
        Assert.Equal("source", File.ReadAllText(sT & "/samedate.txt"))
        Assert.Equal("in folder", File.ReadAllText(sT & "/folder/f.txt"))
        Assert.False(File.Exists(sT & "/gone.txt"))
        Assert.Equal("cab c.txt", File.ReadAllText(sT & "/Azure/c.txt"))
        ' The INI's Version is recorded under the component's key.
        Assert.Equal("42", RegVersion(WebUpdt & "\TestComp"))

        ' From S3: a zipped file, and an installer that records its own version.
        Dim sZip As String = ArmEnvironment.Data & "/s3/arm-dictionary/norritor/dict.zip"
        Directory.CreateDirectory(Path.GetDirectoryName(sZip))
        Using z As ZipArchive = ZipFile.Open(sZip, ZipArchiveMode.Create)
            Using w As New StreamWriter(z.CreateEntry("dict.txt").Open())
                w.Write("dictionary")
            End Using
        End Using
        ArmEnvironment.Catalogue("SynUpd.exe=" & WebUpdt & "\SynComp|77")
        ' This sends the S3 client's path-style requests to the test server, which does not check
        ' the key and secret given in [Settings].
        Environment.SetEnvironmentVariable("AWS_ENDPOINT_URL_S3", "http://127.0.0.1:" & ArmEnvironment.Port)
        File.WriteAllText(sIni, Ini("[SynComp]", "Version=1", "[Settings]", "NumActions=3", "UserName=key", "Password=secret",
            "[Action1]", "ActionType=AWSconnect",
            "[Action2]", "ActionType=AWScopy", "Bucket=arm-dictionary/norritor", "Zip=dict.zip", "File=dict.txt", "Dest=%DefRoot%\T\dict.txt",
            "[Action3]", "ActionType=AWScopyExe", "Bucket=arm-dictionary/norritor", "Exe=SynUpd.exe"))
        InstallFromINI(New ComponentInfoType With {.Key = "SynComp", .INI = sIni})
        Assert.Equal("dictionary", File.ReadAllText(sT & "/dict.txt"))
        ' 77 is expected rather than the INI's Version 1, so the value the installer wrote is the
        ' one that remains.
        Assert.Equal("77", RegVersion(WebUpdt & "\SynComp"))
    End Sub

    <Fact>
    Public Sub AgreementsAndRequiredVersionsDecideWhatIsInstalled()
        ' ARM and GDMdef are both current here, so only the add-in components are at stake.
        StatusWindowTests.ServeArmIni("1320250601", "20261201")
        lSetRegistryString(HKEY_LOCAL_MACHINE, ArmWebUpdt & "\armupdtA", "Version", "1320250601")
        lSetRegistryString(HKEY_LOCAL_MACHINE, WebUpdt & "\GDMdef", "Version", "20261201")
        ArmEnvironment.Serve("files.gdmdata.example/pp/C7/dowupdt/dowupdt.txt", Ini("[DASoasis]", "Component=DAS", "Version=5"))
        ArmEnvironment.Serve("files.gdmdata.example/pp/C7/dowupdt/DASoasis_Agree.rtf", "{\rtf1 DAS agreement}")
        ArmEnvironment.Serve("files.gdmdata.example/pp/C7/dowdict/lanvolix.txt", Ini("[DASoasisDict]", "Component=DAS Dictionary", "Version=6"))
        ArmEnvironment.Serve("web.hosting.example/gdmquarenex/monupdt/monupdt.txt",
            Ini("[MONcoop]", "Component=MON", "Version=7", "Path=https://web.hosting.example/gdmquarenex/monupdt", "Exe=MONcoop.exe", "ReqARMver=1330000000"))
        ArmEnvironment.Catalogue("DASoasis.exe=" & WebUpdt & "\DASoasis|5")
        ArmEnvironment.Catalogue("MONcoop.exe=" & WebUpdt & "\MONcoop|7")
        ' Add-in bits 64 and 128 bring in the DAS components and MONcoop, which must be third,
        ' fourth and fifth in ComponentInfo; row 6 of the window is MONcoop.
        Dim ThisClient As ClientInfoType = StatusWindowTests.SignIn(StatusWindowTests.Client(AddIns:=64 Or 128))
        Assert.Equal({"DASoasis", "DASoasisDict", "MONcoop"}, {ComponentInfo(3).Key, ComponentInfo(4).Key, ComponentInfo(5).Key})

        ' Declined: DASoasis and its dictionary are skipped, and MONcoop's own (unticked) box is read.
        Dim sMessages As New List(Of String)
        ' Watches, across both passes, for a window titled Minimum ARM Version Requirement, and
        ' records and closes each one.
        Dim tmrBox As Timer = ArmEnvironment.WhenShown(Of Form)(Sub(d)
                                                                    sMessages.Add(d.Text)
                                                                    d.Close()
                                                                End Sub, "Minimum ARM Version Requirement")
        Dim f As SelectUpdatesForm = StatusWindowTests.ShowStatusWindow(ThisClient)
        CType(Cell(f, kSelectedCol, 6), CheckBox).Checked = False
        ' Cancelling the DAS agreement skips DASoasis and its dictionary. MONcoop is unticked, so
        ' its version check never shows.
        Dim tmr As Timer = ArmEnvironment.WhenShown(Of frmEULA)(Sub(d) d.cmdCancel.PerformClick())
        f.cmdOK.PerformClick()
        tmr.Stop()
        Assert.Empty(sMessages)
        Assert.Null(RegVersion(WebUpdt & "\DASoasis"))
        Assert.Null(RegVersion(WebUpdt & "\DASoasisDict"))
        Assert.Null(RegVersion(WebUpdt & "\MONcoop", "Arguments"))
        f.Close()

        ' Accepted: installed; MONcoop needs a newer ARM than the installed one and is not installed.
        tmr = ArmEnvironment.WhenShown(Of frmEULA)(Sub(d)
                                                       d.chkAccept.Checked = True
                                                       d.cmdOK.PerformClick()
                                                   End Sub)
        ' A fresh window ticks MONcoop again. Its ReqARMver of 1330000000 exceeds the installed
        ' ARM's 1320250601, so the message appears once and its installer never runs.
        f = StatusWindowTests.ShowStatusWindow(ThisClient)
        f.cmdOK.PerformClick()
        tmr.Stop()
        ' The message watcher is stopped only now, having served both passes.
        tmrBox.Stop()
        Assert.Equal("5", RegVersion(WebUpdt & "\DASoasis"))
        Assert.Equal("6", RegVersion(WebUpdt & "\DASoasisDict"))
        Assert.Equal({"Minimum ARM Version Requirement"}, sMessages)
        Assert.Null(RegVersion(WebUpdt & "\MONcoop", "Arguments"))
        f.Close()
    End Sub

    <Fact>
    Public Sub ClosingTheWindowRunsTheDisableInstallerOfAnExpiredComponent()
        StatusWindowTests.ServeArmIni("1320250601", "20261201")
        ArmEnvironment.Serve("files.gdmdata.example/pp/C3/coop_updt/basfupdt.txt", Ini("[BASFcont]", "Component=Contract", "Version=9"))
        ' BASFcont is installed as version 8 and offered as 9.
        lSetRegistryString(HKEY_LOCAL_MACHINE, WebUpdt & "\BASFcont", "Version", "8")
        ' The Disable_ installer records only its arguments and exits at once.
        ArmEnvironment.Catalogue("Disable_BASFcont.exe=" & WebUpdt & "\BASFcont|")
        Dim c As ClientInfoType = StatusWindowTests.Client(AddIns:=8)
        ' Bit 8 in both the maintenance-end and the expired masks matches the add-in bit 8 given
        ' above, so BASFcont's row shows Expired.
        c.CustHasMaintEnd = 8
        c.CustExpired = 8
        Dim f As SelectUpdatesForm = StatusWindowTests.ShowStatusWindow(StatusWindowTests.SignIn(c))
        Assert.Equal("Expired", Cell(f, kStatusCol, 4).Text)
        f.cmdCancel.PerformClick()
        ' Len of the Tag is nonzero once Cancel has marked it; RunSelectedUpdates(1) then runs the
        ' disable installer of the expired component.
        If Len(f.cmdCancel.Tag) Then f.RunSelectedUpdates(1)
        Assert.Equal("/NO_PROMPT", RegVersion(WebUpdt & "\BASFcont", "Arguments"))
        f.Close()
    End Sub
End Class
