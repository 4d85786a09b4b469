' The status window's other buttons, the run modes, the check-for-updates date, the single
' instance listener, the prerequisites and the debug log. Every program the vendor's server
' hands out here is the stand-in installer, which records under Ran\<name> that it ran (the
' prerequisite installers: where the real ones leave their values).
Imports System.IO

''' <summary>
''' Shares the "ARM" collection so these tests never run at the same time as others that touch the
''' same global state.
''' </summary>
<Collection("ARM")>
Public Class OtherJobsTests
    Implements IDisposable

    ''' <summary>
    ''' Each program the catalogue hands out writes its values under this key plus the program name.
    ''' HasRun reads them back.
    ''' </summary>
    Private Const Ran As String = "Software\Garredex Data Management\ARM\Ran\"
    ''' <summary>
    ''' Captions of the message boxes the watcher closed, in the order they were shown.
    ''' </summary>
    Private ReadOnly m_Boxes As New List(Of String)
    ''' <summary>
    ''' Keeps the watcher set up in the constructor so Dispose can stop it.
    ''' </summary>
    Private ReadOnly m_BoxAnswer As Timer

    ''' <summary>
    ''' Each catalogue entry maps an executable name to the registry key it writes and the value
    ''' "1", which is what HasRun then looks for as "Version".
    ''' </summary>
    Public Sub New()
        StatusWindowTests.Reset()
        File.WriteAllText(Path.Combine(ArmEnvironment.Data, "catalogue.ini"), "")
        For Each sName As String In {"ARMperm", "ARMrenewUpd", "sqliteodbc_full", "ARMupdtPre"}
            ArmEnvironment.Catalogue(sName & ".exe=" & Ran & sName & "|1")
        Next
        ' Message boxes are matched by type name. Each one has its caption recorded and is closed,
        ' so code waiting on a modal box carries on without a user.
        m_BoxAnswer = ArmEnvironment.WhenShown(Of Form)(Sub(d)
                                                            If d.GetType().Name = "MessageBoxForm" Then
                                                                m_Boxes.Add(d.Text)
                                                                d.Close()
                                                            End If
                                                        End Sub)
    End Sub

    ''' <summary>
    ''' The watcher is stopped first. Then every registry key the installers write is removed. With
    ''' False, DeleteSubKey does not throw when the key is missing.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        m_BoxAnswer.Stop()
        For Each sKey As String In {"Software\Garredex Data Management\ARM\Ran", "SOFTWARE\Microsoft\NET Framework Setup", "SOFTWARE\Microsoft\DevDiv", "Software\R-core"}
            DeleteHKLMRegistryKey(sKey)
        Next
        Microsoft.Win32.Registry.LocalMachine.DeleteSubKey("SOFTWARE\Microsoft", False)
        ' The driver file exists only if the SQLite installer ran in this test. Its folder is
        ' deleted along with it.
        If File.Exists(SQLiteDriver) Then
            File.Delete(SQLiteDriver)
            Directory.Delete(Path.GetDirectoryName(SQLiteDriver))
        End If
    End Sub

    ''' <summary>The ODBC driver file the program looks for, where Mono resolves it.</summary>
    Private Shared ReadOnly Property SQLiteDriver As String
        Get
            ' GetFullPath collapses the ".." after the slashes are turned around, giving the
            ' SysWow64 folder beside the system folder.
            Return Path.GetFullPath((Environment.SystemDirectory & "\..\SysWow64\sqlite3odbc.dll").Replace("\", "/"))
        End Get
    End Property

    Private Shared Function HasRun(ByVal sName As String) As Boolean
        Return ArmEnvironment.RegValue(Ran & sName, "Version") = "1"
    End Function

    <Fact>
    Public Sub OptionsButtonSetsTheProxyTheNextDownloadGoesThrough()
        ' The proxy is switched off and the settings read again, so this first download has to
        ' fail before the options dialog turns the proxy on.
        lSetRegistryString(HKEY_LOCAL_MACHINE, ArmEnvironment.ArmKey, "Use Proxy", "0")
        ReadProxySettings()
        ArmEnvironment.Serve("files.vendor.example/ARMupdt/options.txt", "through the proxy")
        Dim sFile As String = Path.Combine(ArmEnvironment.Root, "options.txt")
        Assert.False(CBool(HttpDownload("https://files.vendor.example/ARMupdt/options.txt", "", "", sFile, 0, "")))

        Dim f As New SelectUpdatesForm
        f.Show()
        ' The handler fills in the dialog once it appears: proxy on, this machine's address, the
        ' test server's port, and the ARM definition folder for downloads. Then it presses OK.
        Dim tmr As Timer = ArmEnvironment.WhenShown(Of OptionsForm)(Sub(d)
                                                                         d.chkUseProxy.Checked = True
                                                                         d.txtAddress.Text = "127.0.0.1"
                                                                         d.txtPort.Text = ArmEnvironment.Port.ToString
                                                                         d.optARMDef.Checked = True
                                                                         d.cmdOK.PerformClick()
                                                                     End Sub)
        ' The watcher answers the options dialog this click opens. It is stopped straight away so
        ' no later dialog gets filled in.
        f.btnOptions.PerformClick()
        tmr.Stop()
        f.Close()
        Assert.True(CBool(HttpDownload("https://files.vendor.example/ARMupdt/options.txt", "", "", sFile, 0, "")))
        Assert.Equal("through the proxy", File.ReadAllText(sFile))
        ' Choosing the ARM definition folder moves the temporary path to DefRoot\Temp\ and creates
        ' that folder.
        Assert.Equal(ArmEnvironment.DefRoot & "\Temp\", sGetTempPath())
        Assert.True(Directory.Exists(ArmEnvironment.DefRoot & "/Temp"))
        ' The download folder choice is reset both in memory and in the registry, so later tests
        ' get the system temp folder again.
        DownloadFolder = 0
        DeleteHKLMRegistryString(ArmEnvironment.ArmKey, "DownloadFolder")
    End Sub

    <Fact>
    Public Sub SetPermissionsRunsARMpermAndTheStartCheckTestsRights()
        Dim f As New SelectUpdatesForm
        f.Show()
        ' The button runs ARMperm and shows one confirmation box, which the watcher closes.
        f.cmdPermissions.PerformClick()
        f.Close()
        Assert.True(HasRun("ARMperm"))
        Assert.Equal({"Security Confirmation"}, m_Boxes)

        Dim sSnippet As String = ""
        ' A passing check returns 0, leaves the snippet usable for VerifyPermissions, and stores
        ' the check's version number in the registry.
        Assert.Equal(0, PermissionsCheck(sSnippet))
        Assert.Equal("131014", ArmEnvironment.RegValue(ArmEnvironment.ArmKey, "PermCheckVer"))
        Assert.Equal(0, VerifyPermissions(sSnippet))

        ' An install folder that cannot be written: ARMperm runs again, and the check still fails.
        DeleteHKLMRegistryKey(Ran & "ARMperm")
        lSetRegistryString(HKEY_LOCAL_MACHINE, ArmEnvironment.ArmKey, "ARMVersion", "9")
        lSetRegistryString(HKEY_LOCAL_MACHINE, ArmEnvironment.ArmKey & "\9", "Install Path", "/proc/1")
        sSnippet = ""
        Assert.NotEqual(0, PermissionsCheck(sSnippet))
        Assert.Contains("Unable to create test file", sSnippet)
        Assert.True(HasRun("ARMperm"))
    End Sub

    <Fact>
    Public Sub RenewalRunsTheRenewalUtilityWithTheTagOrOffersTheOrderForm()
        StatusWindowTests.ServeArmIni("1320260101", "20261201")
        Dim f As SelectUpdatesForm = StatusWindowTests.ShowStatusWindow(StatusWindowTests.SignIn(StatusWindowTests.Client(), Today.AddDays(-1)))
        ' The renew button's Tag holds the signed-in name and password joined by '|'.
        Assert.Equal("Jane Smith|secret", f.cmdRenew.Tag)
        f.cmdRenew.PerformClick()
        Assert.Equal("X", f.cmdCancel.Tag)
        Assert.False(f.Visible)
        ' The renewal utility runs on its own, so its registry record is polled every 200 ms for
        ' up to 20 seconds.
        Dim t As Date = Now
        Do Until HasRun("ARMrenewUpd") OrElse Now > t.AddSeconds(20)
            Threading.Thread.Sleep(200)
        Loop
        ' The name in the Tag contains a space, so the last space-separated piece of the arguments
        ' is its part after the space, followed by "|secret".
        Assert.Equal("Smith|secret", ArmEnvironment.RegValue(Ran & "ARMrenewUpd", "Arguments").Split(" "c).Last())

        ' With this serial number and the expired footnote, the same button becomes an order-form
        ' link and keeps the ordering address in its Tag.
        SN = 90001
        Dim g As New SelectUpdatesForm
        g.AddFootnotes(eATDfootnotes.ARM9expired)
        Assert.Equal("Order Form", g.cmdRenew.Text)
        Assert.Equal("https://www.vendor-site.example/Sales/Ordering", g.cmdRenew.Tag)
    End Sub

    <Fact>
    Public Sub DetectAndRepairAndForceDefUpdateMarkComponentsForUpdate()
        ' There are three components (indices 0 to 2), with one program key and NumKeys as the
        ' last index. Every installed version equals its update version, so only the run mode
        ' decides the status.
        NumProgramKeys = 1
        NumKeys = 2
        ReDim ComponentInfo(2)
        For i As Integer = 0 To 2
            ComponentInfo(i).Key = "C" & i
            ComponentInfo(i).KeyLocation = StatusWindowTests.WebUpdt
            ComponentInfo(i).Updt_Version = "5"
            ComponentInfo(i).CurrentVersion = "5"
        Next
        ' Detect-and-repair marks just the program component for update, even though its versions
        ' match.
        RunType = eRunType.DetectAndRepair
        SetStatus()
        Assert.Equal({eStatusType.UpdateAvailable, eStatusType.UpToDate, eStatusType.UpToDate}, ComponentInfo.Select(Function(ci) ci.CurrentStatus).ToArray())

        RunType = eRunType.CheckForUpdate
        ' With ForceDefUpdate set to -1 (True), check-for-update marks both non-program components
        ' for update and records NeedsUpdate in their registry keys. Component 0 was reset
        ' beforehand and stays up to date.
        ForceDefUpdate = -1
        ComponentInfo(0).CurrentStatus = eStatusType.UpToDate
        SetStatus()
        ' Reset straight away so later code never sees a forced update.
        ForceDefUpdate = 0
        Assert.Equal({eStatusType.UpToDate, eStatusType.UpdateAvailable, eStatusType.UpdateAvailable}, ComponentInfo.Select(Function(ci) ci.CurrentStatus).ToArray())
        Assert.Equal("1", ArmEnvironment.RegValue(StatusWindowTests.WebUpdt & "\C2", "NeedsUpdate"))
    End Sub

    <Fact>
    Public Sub CheckForUpdatesDateIsWrittenForVersionsWithAnUpdateKey()
        ' Registering armupdtA as an update key gives it a date. ARM9updt gets one too, but
        ' ARM8updt does not.
        lSetRegistryString(HKEY_LOCAL_MACHINE, StatusWindowTests.ArmWebUpdt, "Update0", "armupdtA")
        SetCheckForUpdatesDate()
        ' The integer part of today's OLE date minus 20000, as text. For example, a serial of
        ' 46000.4 gives "26000".
        Dim sExpected As String = CStr(CInt(Int(Now.ToOADate) - 20000))
        Assert.Equal(sExpected, GetSetting("ARMupdtA", "UpdateInfo", "LastUpdate"))
        Assert.Equal(sExpected, GetSetting("ARM9updt", "UpdateInfo", "LastUpdate"))
        Assert.Equal("", GetSetting("ARM8updt", "UpdateInfo", "LastUpdate"))
        DeleteSetting("ARMupdtA")
        DeleteSetting("ARM9updt")
    End Sub

    ''' <summary>
    ''' WndProc is protected, so this subclass hands a made-up message with any lParam straight to
    ''' it, without going through a real message queue.
    ''' </summary>
    Private Class Listener
        Inherits ListenerForm
        Public Sub Receive(ByVal lParam As Integer)
            Dim m As Message = Message.Create(Handle, Native.Win32.CustomMsg.SH_BECOME_DONT_START_MESSAGE, IntPtr.Zero, New IntPtr(lParam))
            WndProc(m)
        End Sub
    End Class

    <Fact>
    Public Sub ListenerBringsTheActiveWindowForwardOnlyForTheMagicParameter()
        ' The listener form is created hidden, and its title carries the current process id, so
        ' another instance can find it.
        SetFocusToPreviousInstance()
        Assert.Equal("ARMupdtInst " & Process.GetCurrentProcess().Id, frmListener.Text)
        Assert.False(frmListener.Visible)
        frmListener.Close()

        Dim f As New Form With {.WindowState = FormWindowState.Minimized}
        frmActive = f
        Dim l As New Listener
        ' Any parameter other than the magic value leaves the active window minimized.
        l.Receive(1234)
        Assert.Equal(FormWindowState.Minimized, f.WindowState)
        l.Receive(Native.Win32.CustomMsg.SH_BECOME_MAGIC_LONG)
        Assert.Equal(FormWindowState.Normal, f.WindowState)
        ' Cleared so later code does not reach the form closed below.
        frmActive = Nothing
        f.Close()
        l.Close()
    End Sub

    <Fact>
    Public Sub PrerequisitesAreDownloadedAndRun()
        ' SQLite: without "UseSQLite" the driver's installer is fetched; when the server has none, the driver is missing.
        DeleteHKLMRegistryString(ArmEnvironment.ArmKey, "UseSQLite")
        ' With no driver installer served on this first run, SQLite mode becomes 1 and "FALSE" is
        ' stored.
        Dim ThisClient As New ClientInfoType With {.Company = "Acme"}
        CheckSqlite(ThisClient)
        Assert.Equal(1, SQLiteMode)
        Assert.Equal("FALSE", ArmEnvironment.RegValue(ArmEnvironment.ArmKey, "UseSQLite"))

        ' The next run tries again: the driver's and the VC runtime's installers are run.
        ArmEnvironment.Catalogue("SQLite3ODBC.exe=" & Ran & "SQLite3ODBC|1|Version|" & SQLiteDriver)
        ArmEnvironment.Catalogue("vcredist_2012(4)_x86.exe=SOFTWARE\Microsoft\DevDiv\vc\Servicing\11.0\RuntimeMinimum|1|Install")
        CheckSqlite(ThisClient)
        Assert.True(HasRun("SQLite3ODBC"))
        ' After the installers have run, the mode is 0 and "True" is stored, with different
        ' capitals from the "FALSE" written earlier.
        Assert.Equal(0, SQLiteMode)
        Assert.Equal("True", ArmEnvironment.RegValue(ArmEnvironment.ArmKey, "UseSQLite"))

        ' ARM before 10: .NET and R installers, and ARMupdtPre.
        ARMversion = 9
        ArmEnvironment.Catalogue("dotNetFx45.exe=SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Full|528040|Release")
        ArmEnvironment.Catalogue("R-win.exe=Software\R-core\R|/opt/R|InstallPath")
        ArmEnvironment.Serve("files.vendor-site.example/R/Rexe.txt", "[Setup]")
        Dim f As New SelectUpdatesForm
        Assert.True(f.CheckPrerequisites())
        Assert.Equal("528040", ArmEnvironment.RegValue("SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Full", "Release"))
        Assert.Equal("/opt/R", ArmEnvironment.RegValue("Software\R-core\R", "InstallPath"))
        ' Contains is used because earlier boxes from this test may also be in the list.
        ARMupdtPre()
        Assert.True(HasRun("ARMupdtPre"))
        Assert.Contains("Security Confirmation", m_Boxes)

        ' A Ralsarex installation with an old ARM.exe gets a new one from ARM.cab.
        ARMversion = 10
        ' ARM.exe in the install folder is made old by both content and timestamp. The served
        ' ARM.cab is built with gcab from the newer ARM.exe in Root, and UpdateARMexe must put
        ' that copy in place.
        lSetRegistryString(HKEY_LOCAL_MACHINE, StatusWindowTests.ArmWebUpdt & "\armupdtA", "Version", "1320220601")
        File.WriteAllText(ArmEnvironment.InstallDir & "/ARM.exe", "old")
        File.SetLastWriteTime(ArmEnvironment.InstallDir & "/ARM.exe", Now.AddDays(-300))
        File.WriteAllText(ArmEnvironment.Root & "/ARM.exe", "new ARM")
        Directory.CreateDirectory(ArmEnvironment.Data & "/files.vendor.example/apatchA")
        ArmEnvironment.Run("gcab", "-c -n """ & ArmEnvironment.Data & "/files.vendor.example/apatchA/ARM.cab"" ARM.exe", ArmEnvironment.Root)
        UpdateARMexe()
        Assert.Equal("new ARM", File.ReadAllText(ArmEnvironment.InstallDir & "/ARM.exe"))
    End Sub

    <Fact>
    Public Sub DebugLogAppendsDatedEntriesOnlyWhenItExists()
        ' Entries are written only when the log file already exists, so the first message leaves
        ' no file behind.
        Dim sLog As String = sProgDirs(10).Replace("\", "/") & "ARMupdtDebug.txt"
        If File.Exists(sLog) Then File.Delete(sLog)
        MsgBoxWithLog("not logged")
        Assert.False(File.Exists(sLog))
        File.WriteAllText(sLog, "")
        MsgBoxWithLog("first entry")
        WriteToDebugLog("second entry")
        Dim sLines() As String = File.ReadAllLines(sLog)
        ' Each entry is a blank line, then today's date, two spaces and the time, then the text.
        ' The time is taken from the line itself, so only its length is compared, not its seconds.
        Assert.Equal({"", Format(Today, "General Date") & Space(2) & sLines(1).Substring(sLines(1).Length - Format(TimeOfDay, "Long Time").Length), "first entry"}, sLines.Take(3).ToArray())
        ' WriteToDebugLog appends in the same way, with its text as the last line.
        Assert.Equal("second entry", sLines.Last())
        File.Delete(sLog)
    End Sub
End Class
