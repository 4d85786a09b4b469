' The status window, behind the licence check: each test signs a client in as a successful check
' would (SN set, the client's record read from the licence database, refused there by its
' checksum so ThisClient.SerNum is 0) and calls the program's code in the order RunUpdater does.
Imports System.IO

''' <summary>
''' The class joins the "ARM" collection, so every test in it shares one ArmEnvironment fixture and,
''' with test parallelisation switched off for the assembly, none of them runs alongside another.
''' </summary>
<Collection("ARM")>
Public Class StatusWindowTests
    ''' <summary>
    ''' The HKLM key holding the shared update list (NumUpdates, UpdateN, ConfigN) and one subkey
    ''' per component; tests seed it and then read back what the program wrote.
    ''' </summary>
    Friend Const WebUpdt As String = "Software\Garredex Data Management\ARM\WebUpdt"
    ''' <summary>
    ''' The per-version key of the installed "A" release; the armupdtA component's installed Version
    ''' and its NeedsUpdate flag live under it.
    ''' </summary>
    Friend Const ArmWebUpdt As String = "Software\Garredex Data Management\ARM\A\WebUpdt"

    ''' <summary>
    ''' xUnit builds a new instance for each test, so calling Reset here gives every test fresh
    ''' registry values and empty licence tables before it starts.
    ''' </summary>
    Public Sub New()
        Reset()
    End Sub

    ''' <summary>A fresh installation and licence database, and the run type a plain start gives.</summary>
    Friend Shared Sub Reset()
        ' Re-seeds the installed-ARM values and module settings first, because some tests change
        ' ARMversion and UseSQLite and re-run SetARMVersion.
        ArmEnvironment.SeedInstalledArm()
        ' Removes the update-list keys for both version layouts and the "9" layout the ARM 9 case
        ' can leave, so no stale Version or NeedsUpdate value reaches the next test.
        For Each sKey As String In {WebUpdt, ArmWebUpdt, "Software\Garredex Data Management\ARM\9\WebUpdt"}
            DeleteHKLMRegistryKey(sKey)
        Next
        ' Empties every table the tests write to: AddClient fills ClientInfo, CompInfo and Flags,
        ' and the expiry tests add CEDinfo rows.
        For Each sTable As String In {"ClientInfo", "CompInfo", "CEDinfo", "Flags"}
            ArmEnvironment.Sql("DELETE FROM " & sTable)
        Next
        ' Reconnects the program's ADO connection to the test database file once its rows are
        ' cleared.
        ConnectToDatabaseViaADO("data source=" & ArmEnvironment.DbFile)
        ' Restores module globals that tests change (SQLiteMode becomes 2 in the ARM 9 case),
        ' together with the run type a plain start gives.
        ForceDefUpdate = 0
        SQLiteMode = 0
        RunType = eRunType.CheckForUpdate
    End Sub

    ''' <summary>
    ''' The default client is licensed for version 10, with no add-ins and company 20; tests vary
    ''' AddIns and CompanyID here, or set message and expiry fields on the returned value.
    ''' </summary>
    Friend Shared Function Client(Optional ByVal AddIns As Integer = 0, Optional ByVal CompanyID As Integer = 20) As ClientInfoType
        Return New ClientInfoType With {.TelvinoID = "G-2002", .SerNum = 4202, .Version = 10, .CompanyID = CompanyID,
            .Company = "Acme Trials", .PurchBy = "Acme Trials", .Name = "Jane Smith", .PassWord = "secret", .Rights = "U", .AddIns = AddIns}
    End Function

    ''' <summary>What the licence check leaves: SN and the client's record, read as RunUpdater's step 1 reads it.</summary>
    Friend Shared Function SignIn(ByVal c As ClientInfoType, Optional ByVal MaintEnd As Date = Nothing) As ClientInfoType
        ' The maintenance end is stored as the date's OLE Automation day number less a fixed
        ' offset; leaving MaintEnd as Nothing stores 0.
        ArmEnvironment.AddClient(c, If(MaintEnd = Nothing, 0, CInt(MaintEnd.ToOADate) - 40179))
        ' Sets SN as a successful licence check leaves it, before the client's record is read.
        SN = c.SerNum
        ' The key count and company start from zero, so the component list is built afresh for
        ' this client.
        NumKeys = 0
        UserCompanyID = 0
        Dim ThisClient As ClientInfoType
        ' Reads the record and fills ComponentInfo and NumKeys; because the record's checksum
        ' fails, the returned ThisClient carries SerNum 0.
        SetUpdateKeysFromARMclientInfo(ThisClient)
        Return ThisClient
    End Function

    ''' <summary>RunUpdater from the component list to the status window, shown without its modal loop.</summary>
    Friend Shared Function ShowStatusWindow(ByVal ThisClient As ClientInfoType) As SelectUpdatesForm
        ' Same order as RunUpdater: configuration keys, then registered update keys, are appended
        ' to the client's components before the form exists.
        AppendConfigurationKeysFromRegistry(ThisClient)
        AppendUpdateKeysFromRegistry(ThisClient)
        Dim f As New SelectUpdatesForm
        f.SetVersionCaptions()
        ' User-specific messages are shown only when the client has a message index or the
        ' installed ARM is older than 10; general messages always follow them.
        If CInt(ThisClient.MsgIdx) > 0 Or ARMversion < 10 Then DisplayUserSpecificMessages(f, ThisClient)
        DisplayGeneralMessages(f, ThisClient)
        ' Handed to BuildFormTable and then to AddFootnotes, so the footnotes use the count the
        ' table produced.
        Dim ATD_NumOpenQuotes As Integer
        ' Installed versions from the registry and offered versions from each component's ini must
        ' both be read before SetStatus compares them.
        ReadUpdateInfoFromRegistry()
        ReadUpdateInfoFromWebIni(f)
        SetStatus()
        BuildFormTable(f, ATD_NumOpenQuotes)
        f.EnableOkButton()
        ' The renewal button carries the client's name and password joined by "|".
        f.cmdRenew.Tag = ThisClient.Name & "|" & ThisClient.PassWord
        f.AddFootnotes(ATD_NumOpenQuotes)
        ' Show rather than ShowDialog, so the test can read and change the form without a modal
        ' loop.
        f.Show()
        Return f
    End Function

    ''' <summary>
    ''' Cells are addressed column first, then row; row 0 holds the headings, so component i sits on
    ''' row i + 1.
    ''' </summary>
    Friend Shared Function Cell(ByVal f As SelectUpdatesForm, ByVal Col As Integer, ByVal Row As Integer) As Control
        Return f.TableLayoutPanel1.GetControlFromPosition(Col, Row)
    End Function

    ''' <summary>
    ''' Serves the ARM update ini that the armupdtA component reads: its armupdtA section offers
    ''' sArmVersion with the description 2026.1, and its GDMdef section offers sDefVersion.
    ''' </summary>
    Friend Shared Sub ServeArmIni(ByVal sArmVersion As String, ByVal sDefVersion As String)
        ArmEnvironment.Serve("files.gdmdata.example/apatchA/armupdt.txt",
            "[armupdtA]" & vbCrLf & "Component=ARM" & vbCrLf & "Version=" & sArmVersion & vbCrLf & "VersionDescription=2026.1" & vbCrLf &
            "Exe=Update.exe" & vbCrLf & "CommandLine=/COMPANYID=:#CompanyID" & vbCrLf & "BackupFile=A7.ARMupdtInst.ini" & vbCrLf &
            "[GDMdef]" & vbCrLf & "Component=ARM Definitions" & vbCrLf & "Version=" & sDefVersion & vbCrLf & "VersionDescription=Defs " & sDefVersion & vbCrLf)
    End Sub

    <Fact>
    Public Sub StatusWindowListsAnUpdateACurrentComponentAndAnUnavailableOne()
        ' ARM is offered above the version installed next, and the definitions at exactly the
        ' installed version, giving one update row and one current row.
        ServeArmIni("1320260101", "20261201")
        lSetRegistryString(HKEY_LOCAL_MACHINE, ArmWebUpdt & "\armupdtA", "Version", "1320250601")
        lSetRegistryString(HKEY_LOCAL_MACHINE, WebUpdt & "\GDMdef", "Version", "20261201")
        Dim f As SelectUpdatesForm = ShowStatusWindow(SignIn(Client()))

        ' GDMdict has no section in the served ini, so its row shows as unavailable with its tick
        ' box disabled.
        Assert.Equal({"armupdtA", "GDMdef", "GDMdict"}, {ComponentInfo(0).Key, ComponentInfo(1).Key, ComponentInfo(2).Key})
        Dim cbArm As CheckBox = Cell(f, kSelectedCol, 1)
        Assert.Equal("ARM", cbArm.Text)
        Assert.True(cbArm.Checked)
        Assert.Equal("Update Available", Cell(f, kStatusCol, 1).Text)
        Assert.Equal("1320250601", Cell(f, kCurrentVerCol, 1).Text)
        Assert.Equal("2026.1", Cell(f, kUpdateVerCol, 1).Text)
        Assert.False(CType(Cell(f, kSelectedCol, 2), CheckBox).Checked)
        Assert.Equal("Current Version", Cell(f, kStatusCol, 2).Text)
        Assert.Equal("GDMdict", Cell(f, kSelectedCol, 3).Text)
        Assert.Equal("Update is unavailable", Cell(f, kStatusCol, 3).Text)
        Assert.False(Cell(f, kSelectedCol, 3).Enabled)
        ' The status pass records the pending update in the component's registry key.
        Assert.Equal("1", ArmEnvironment.RegValue(ArmWebUpdt & "\armupdtA", "NeedsUpdate"))
        Assert.True(f.cmdOK.Enabled)
        Assert.Equal("Updates are available. Select 'Install Updates' to run available updates.", f.lblMessage.Text)
        Assert.False(f.cmdRenew.Visible)
        Assert.Equal("Utility Version: 2026.1", f.lblUtilVer.Text)
        ' The headings stand over their own columns.
        Assert.Same(f.lblHdgSelected, Cell(f, kSelectedCol, 0))
        Assert.Same(f.lblhdgMaintEnd, Cell(f, kMaintEndDateCol, 0))

        ' Unticking the only update disables Install; the second pass of RunUpdater's loop ticks it again.
        cbArm.Checked = False
        Assert.False(f.cmdOK.Enabled)
        ' Lowering the installed definitions below the offered 20261201 turns the GDMdef row into
        ' an update on the next pass.
        lSetRegistryString(HKEY_LOCAL_MACHINE, WebUpdt & "\GDMdef", "Version", "20251201")
        ReadUpdateInfoFromRegistry()
        SetStatus()
        ' UpdateFormTable refreshes the existing rows instead of rebuilding them, so cbArm is the
        ' same tick box and is ticked again because ARM still has an update.
        UpdateFormTable(f)
        Assert.True(cbArm.Checked)
        Assert.Equal("20251201", Cell(f, kCurrentVerCol, 2).Text)
        Assert.Equal("Update Available", Cell(f, kStatusCol, 2).Text)
        f.Close()
    End Sub

    <Fact>
    Public Sub ExpiredMaintenanceMarksTheRowsAndDisablesInstall()
        ServeArmIni("1320260101", "20261201")
        ' Customisation bit 8 expires 30 days from today.
        ArmEnvironment.Sql("INSERT INTO CEDinfo VALUES (8, @p0)", CInt(Today.AddDays(30).ToOADate))
        ' Add-ins 8 and 64 both have maintenance ends; 8 is marked expiring and 64 expired, while
        ' ARM's own maintenance ended yesterday.
        Dim c As ClientInfoType = Client(AddIns:=8 Or 64)
        c.CustHasMaintEnd = 8 Or 64
        c.CustExpiring = 8
        c.CustExpired = 64
        Dim f As SelectUpdatesForm = ShowStatusWindow(SignIn(c, Today.AddDays(-1)))

        ' Expired ARM maintenance shows its date with a single-star marker and disables the ARM
        ' row.
        Assert.Equal(Format(Today.AddDays(-1), "MMM d, yyyy") & " *Expired", Cell(f, kMaintEndDateCol, 1).Text)
        Assert.False(Cell(f, kSelectedCol, 1).Enabled)
        Assert.Equal("Expires On", f.lblhdgMaintEnd.Text)
        ' Rows are found by key because the add-ins decide where components fall in the list.
        Dim iRow As Integer = Array.FindIndex(ComponentInfo, Function(ci) ci.Key = "BASFcont")
        Assert.Equal(Format(Today.AddDays(30), "MMM d, yyyy") & " **Expiring", Cell(f, kMaintEndDateCol, iRow + 1).Text)
        iRow = Array.FindIndex(ComponentInfo, Function(ci) ci.Key = "DASoasis")
        ' An expired customisation shows no date, only the double-star marker, and its status
        ' reads Expired.
        Assert.Equal("**Expired", Cell(f, kMaintEndDateCol, iRow + 1).Text)
        Assert.Equal("Expired", Cell(f, kStatusCol, iRow + 1).Text)
        ' With ARM maintenance expired, Install is off, renewal is offered and Cancel becomes
        ' Close.
        Assert.False(f.cmdOK.Enabled)
        Assert.True(f.cmdRenew.Visible)
        Assert.Equal("Close", f.cmdCancel.Text)
        Assert.StartsWith("*Select the 'Request ARM Renewal' button", f.lblMessage.Text)
        Assert.Contains("**Request Customization renewal", f.lblMessage.Text)
        f.Close()
    End Sub

    <Fact>
    Public Sub ComponentListFollowsTheInstalledArmVersionAddInsAndCompany()
        ' Add-in 1024 adds the BCScoop pair after the three base components.
        Dim ThisClient As ClientInfoType = SignIn(Client(AddIns:=1024))
        Assert.Equal(0, ThisClient.SerNum) ' the licence check refused the record
        Assert.Equal(0, SQLiteMode)
        Assert.Equal({"armupdtA", "GDMdef", "GDMdict", "BCScoop", "BCScoopDict"},
                     ComponentInfo.Take(NumKeys + 1).Select(Function(ci) ci.Key).ToArray())
        Assert.Equal("Update.exe", ComponentInfo(0).Updt_Exe)

        ' Clearing ClientInfo lets SignIn insert a record with the same serial number again.
        ArmEnvironment.Sql("DELETE FROM ClientInfo")
        lSetRegistryString(HKEY_LOCAL_MACHINE, ArmEnvironment.ArmKey, "ARMversion", "9")
        ' Version 9 together with UseSQLite "Never" gives SQLiteMode 2.
        lSetRegistryString(HKEY_LOCAL_MACHINE, ArmEnvironment.ArmKey, "UseSQLite", "Never")
        SetARMVersion()
        Dim c As ClientInfoType = Client(CompanyID:=3469)
        c.MsgIdx = 20252
        SignIn(c)
        Assert.Equal(2, SQLiteMode)
        Assert.Equal("ARM9Updt", ComponentInfo(0).Key)
        Assert.Equal("Update9to2015.exe", ComponentInfo(0).Updt_Exe)
        Assert.Equal("https://files.gdmdata.example/apatchA/2025.2/armupdt.txt", ComponentInfo(0).INI_URL)
        Assert.Equal("ATD_AGB", ComponentInfo(NumKeys).Key)

        ArmEnvironment.Sql("DELETE FROM ClientInfo")
        ' ARM 8 gets the full installer, Setup.exe, instead of an update.
        lSetRegistryString(HKEY_LOCAL_MACHINE, ArmEnvironment.ArmKey, "ARMversion", "8")
        SetARMVersion()
        SignIn(Client())
        Assert.Equal("ARMfull", ComponentInfo(0).Key)
        Assert.Equal("Setup.exe", ComponentInfo(0).Updt_Exe)
    End Sub

    <Fact>
    Public Sub CustomisationExpiryDatesComeFromTheirOwnBit()
        ' Bit 8's date lies 30 days back and bit 16's 30 days ahead; the calls below pass the bit,
        ' then the has-end, expiring and expired masks.
        ArmEnvironment.Sql("INSERT INTO CEDinfo VALUES (8, @p0)", CInt(Today.AddDays(-30).ToOADate))
        ArmEnvironment.Sql("INSERT INTO CEDinfo VALUES (16, @p0)", CInt(Today.AddDays(30).ToOADate))
        ' A date ahead this year, and one already past this year (next year's).
        Assert.Equal(CInt(Today.AddDays(30).ToOADate), CalcCustExpirationDate(16, 16, 16, 0))
        ' Clearing the expiring bit turns the same date 30 days ahead into next year's.
        Assert.Equal(CInt(Today.AddDays(30).AddYears(1).ToOADate), CalcCustExpirationDate(16, 16, 0, 0))
        Assert.Equal(CInt(Today.AddDays(-30).AddYears(1).ToOADate), CalcCustExpirationDate(8, 8, 0, 0))
        ' The expired bit gives the Expired marker instead of a date.
        Assert.Equal(CInt(eMaintEnd.Expired), CalcCustExpirationDate(8, 8, 0, 8))
        ' With the has-end bit clear the result is 0, even though the expired bit is set.
        Assert.Equal(0, CalcCustExpirationDate(8, 0, 0, 8))

        Dim c As ClientInfoType = Client(AddIns:=16)
        c.CustHasMaintEnd = 16
        c.CustExpiring = 16
        SignIn(c)
        ' Add-in 16 puts BASFcoop at index 3, and its companion at index 4 takes the same end
        ' date.
        Assert.Equal("BASFcoop", ComponentInfo(3).Key)
        Assert.Equal(CInt(Today.AddDays(30).ToOADate), ComponentInfo(3).MaintEndDate)
        Assert.Equal(ComponentInfo(3).MaintEndDate, ComponentInfo(4).MaintEndDate)
    End Sub

    <Fact>
    Public Sub RegistryKeysAreAppendedOnceAndBCScoopGoesWithoutItsAddIn()
        ' Four registered updates: an unknown add-on, a lower-case GDMdict, BCScoop without its
        ' add-in, and GDMdef, which is already listed.
        lSetRegistryString(HKEY_LOCAL_MACHINE, WebUpdt, "NumUpdates", "4")
        lSetRegistryString(HKEY_LOCAL_MACHINE, WebUpdt, "Update1", "MyAddOn")
        lSetRegistryString(HKEY_LOCAL_MACHINE, WebUpdt, "Update2", "gdmdict")
        lSetRegistryString(HKEY_LOCAL_MACHINE, WebUpdt, "Update3", "BCScoop")
        lSetRegistryString(HKEY_LOCAL_MACHINE, WebUpdt, "Update4", "GDMdef")
        lSetRegistryString(HKEY_LOCAL_MACHINE, WebUpdt & "\BCScoop", "Version", "1")
        lSetRegistryString(HKEY_LOCAL_MACHINE, WebUpdt & "\MyAddOn", "SettingsURL", "https://files.vendor.example/addon/addon.txt")
        ' Config4 for company 14 adds the BaseC4coop/DictC4 pair and sets UseMDB.
        lSetRegistryString(HKEY_LOCAL_MACHINE, WebUpdt, "Config4", "1")
        Dim ThisClient As ClientInfoType = SignIn(Client(CompanyID:=14))
        AppendConfigurationKeysFromRegistry(ThisClient)
        AppendUpdateKeysFromRegistry(ThisClient)

        ' Only MyAddOn is appended: gdmdict matches GDMdict whatever its case, GDMdef is already
        ' present and BCScoop is dropped.
        Assert.Equal({"armupdtA", "GDMdef", "GDMdict", "BaseC4coop", "DictC4", "MyAddOn"},
                     ComponentInfo.Select(Function(ci) ci.Key).ToArray())
        Assert.Equal("TRUE", ArmEnvironment.RegValue(ArmEnvironment.ArmKey, "UseMDB"))
        ' BCScoop without its add-in is also removed from the registry, both its Version and its
        ' UpdateN entry.
        Assert.Null(ArmEnvironment.RegValue(WebUpdt & "\BCScoop", "Version"))
        Assert.Null(ArmEnvironment.RegValue(WebUpdt, "Update3"))
        ReadUpdateInfoFromRegistry()
        ' A component's SettingsURL becomes its ini URL when the registry is read.
        Assert.Equal("https://files.vendor.example/addon/addon.txt", ComponentInfo(5).INI_URL)
        ' Reset re-seeds ArmKey without removing UseMDB, so it is deleted here.
        DeleteHKLMRegistryString(ArmEnvironment.ArmKey, "UseMDB")
    End Sub

    <Fact>
    Public Sub ReleaseVersionsComeFromLocalHttpAndS3IniFiles()
        Dim sLocal As String = Path.Combine(ArmEnvironment.Root, "local.ini")
        ' An L_INI component reads its ini straight from a local path.
        File.WriteAllText(sLocal, "[LocalDict]" & vbCrLf & "Component=Local Dictionary" & vbCrLf & "Version=7" & vbCrLf)
        ArmEnvironment.Serve("files.vendor.example/http/plain.txt", "[PlainAddOn]" & vbCrLf & "Component=Plain" & vbCrLf & "Version=3" & vbCrLf)
        ArmEnvironment.Serve("s3/arm-dictionary/norritor/armupdtA.ini", "[armupdtA]" & vbCrLf & "Component=ARM (S3)" & vbCrLf & "Version=1320260101" & vbCrLf)
        Environment.SetEnvironmentVariable("AWS_ENDPOINT_URL_S3", "http://127.0.0.1:" & ArmEnvironment.Port)
        SignIn(Client(CompanyID:=6))
        ' Two components are placed after the signed-in ones, and NumKeys is raised afterwards so
        ' the read includes them.
        ComponentInfo(NumKeys + 1) = New ComponentInfoType With {.Key = "LocalDict", .INI_TYPE = "L_INI", .INI_URL = sLocal}
        ComponentInfo(NumKeys + 2) = New ComponentInfoType With {.Key = "PlainAddOn", .INI_URL = "https://files.vendor.example/http/plain.txt"}
        NumKeys += 2
        ReadUpdateInfoFromWebIni(New SelectUpdatesForm)

        Assert.Equal("AWS", ComponentInfo(0).INI_TYPE)
        Assert.Equal("ARM (S3)", ComponentInfo(0).Updt_Description)
        Assert.Equal("1320260101", ComponentInfo(0).Updt_Version)
        ' A component whose ini is missing from the bucket is marked as not accessible rather than
        ' failing the whole read.
        Assert.Equal(eStatusType.UpdateCannotBeAccessed, ComponentInfo(1).CurrentStatus) ' GDMdef.ini is not in the bucket
        Assert.Equal("Local Dictionary", ComponentInfo(NumKeys - 1).Updt_Description)
        Assert.Equal("7", ComponentInfo(NumKeys - 1).Updt_Version)
        Assert.Equal("Plain", ComponentInfo(NumKeys).Updt_Description)
        Assert.Equal("3", ComponentInfo(NumKeys).Updt_Version)
    End Sub

    <Fact>
    Public Sub StatusComparesReleaseAndInstalledVersions()
        ' One program key and four components, all offered 20261201.
        NumProgramKeys = 1
        NumKeys = 3
        ReDim ComponentInfo(3)
        For i As Integer = 0 To 3
            ComponentInfo(i).Key = "C" & i
            ComponentInfo(i).KeyLocation = WebUpdt
            ComponentInfo(i).Updt_Version = "20261201"
        Next
        ComponentInfo(0).CurrentVersion = "20250101"
        ComponentInfo(1).CurrentVersion = "20261201"
        ComponentInfo(2).CurrentVersion = ""
        ComponentInfo(3).CurrentVersion = "20261201"
        ComponentInfo(3).MaintEndDate = eMaintEnd.Expired
        SetStatus()
        ' An empty installed version counts as an update, and an expired maintenance end outranks
        ' an equal version.
        Assert.Equal({eStatusType.UpdateAvailable, eStatusType.UpToDate, eStatusType.UpdateAvailable, eStatusType.Expired},
                     ComponentInfo.Select(Function(ci) ci.CurrentStatus).ToArray())

        ' After an install only that component is settled: Updated once its new version is read.
        ComponentInfo(0).CurrentVersion = "20261201"
        ComponentInfo(2).CurrentVersion = "20261201"
        ' SetStatus(0) settles only component 0, so component 2 keeps its earlier status although
        ' its version now matches.
        SetStatus(0)
        Assert.Equal(eStatusType.Updated, ComponentInfo(0).CurrentStatus)
        Assert.Equal(eStatusType.UpdateAvailable, ComponentInfo(2).CurrentStatus)

        ' An installed version with more digits than the offered one is the newer.
        ComponentInfo(1).Updt_Version = "920261201"
        ComponentInfo(1).CurrentVersion = "1020250101"
        SetStatus(1)
        Assert.Equal(eStatusType.UpToDate, ComponentInfo(1).CurrentStatus)
    End Sub

    <Fact>
    Public Sub AnnouncementsComeFromNewsAndTheClientsMessages()
        ArmEnvironment.Serve("files.vendor.example/ARMupdt/News.txt",
            "[Announcements]" & vbCrLf & "LABEL=4;Servers are down on Sunday" & vbCrLf & "LINK=0;Release notes;https://www.vendor.example/notes" & vbCrLf)
        Dim c As ClientInfoType = Client()
        c.MsgIdx = 1
        Dim ThisClient As ClientInfoType = SignIn(c)
        ' Gives back the serial number the failed check zeroed, so the payment message can quote
        ' SN 4202.
        ThisClient.SerNum = SN ' as a record that passes the check would give it
        Dim f As SelectUpdatesForm = ShowStatusWindow(ThisClient)
        Dim sTexts() As String = f.fraAnnouncements.Controls.Cast(Of Control).Select(Function(l) l.Text).ToArray()
        Assert.Equal({"Without payment, this ARM SN 4202 will stop working soon." & vbNewLine &
                      "E-mail ARM.Support@gdmdata.example to request a copy of the invoice, then pay invoice by credit card on gdmdata.example.",
                      "Servers are down on Sunday", "Release notes"}, sTexts)
        Dim lnk As LinkLabel = f.fraAnnouncements.Controls.OfType(Of LinkLabel).Single()
        Assert.Equal("https://www.vendor.example/notes", lnk.Tag)
        Assert.True(f.fraAnnouncements.Visible)
        ' The announcements frame sits directly above the table.
        Assert.Equal(f.fraAnnouncements.Bottom, f.TableLayoutPanel1.Top)
        ' Controls(1) is the news label, shown in red.
        Assert.Equal(Drawing.Color.Red, f.fraAnnouncements.Controls(1).ForeColor)
        f.Close()

        ' An ARM 9 installation of a client licensed for ARM 10 is told to update.
        lSetRegistryString(HKEY_LOCAL_MACHINE, ArmEnvironment.ArmKey, "ARMversion", "9")
        SetARMVersion()
        Dim g As New SelectUpdatesForm
        DisplayUserSpecificMessages(g, New ClientInfoType With {.Version = 10})
        Assert.Equal("Please update your ARM 9 installation today to use the current supported version.", g.fraAnnouncements.Controls(0).Text)
    End Sub
End Class
