' Licence install, behind the licence check: the client's ARM and ST licence files are written,
' installed, read back by the sign-in code and cleaned up, with a ClientInfoType value as the
' licence database would give it. Every licence file a test writes is deleted again.
Imports System.IO

''' <summary>
''' The shared "ARM" collection makes xUnit run these tests one at a time, along with the other
''' classes in that collection, because they all change the same globals, registry keys and folders.
''' </summary>
<Collection("ARM")>
Public Class LicenceTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts from the seeded installation
    ''' with no licence paths remembered and no licence files on disk.
    ''' </summary>
    Public Sub New()
        ArmEnvironment.SeedInstalledArm()
        ARM_a7l = ""
        ST_a7l = ""
        RemoveLicences()
    End Sub

    ''' <summary>
    ''' Runs after each test, so licences and settings it changed do not carry over to the next
    ''' test.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ArmEnvironment.SeedInstalledArm()
        RemoveLicences()
    End Sub

    ''' <summary>
    ''' Backslashes become forward slashes so the folder works with the file calls below on a
    ''' platform whose separator is '/'.
    ''' </summary>
    Private Shared Function Settings() As String
        Return sProgDirs(10).Replace("\", "/")
    End Function

    ''' <summary>
    ''' All three folders are searched because a licence may sit in any of them. The attributes are
    ''' reset first because File.Delete throws on a read-only file.
    ''' </summary>
    Private Shared Sub RemoveLicences()
        For Each sDir As String In {Settings(), Path.GetTempPath(), ArmEnvironment.InstallDir}
            For Each sFile As String In Directory.GetFiles(sDir, "*.a7l")
                File.SetAttributes(sFile, FileAttributes.Normal)
                File.Delete(sFile)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Gives the same client every time, so a test can change a single field and check that
    ''' matching fails on that field alone.
    ''' </summary>
    Friend Shared Function Client(Optional ByVal Version As Integer = 10) As ClientInfoType
        Return New ClientInfoType With {.TelvinoID = "GX4303", .SerNum = 4303, .Version = Version, .CompanyID = 9,
            .Company = "Evlafen Trials", .PurchBy = "Evlafen Purchasing", .Name = "Jane Smith", .PassWord = "secret",
            .Rights = "U", .AddIns = eAddIns.STbasicMask}
    End Function

    ''' <summary>
    ''' Only the outputs the tests check are returned to the caller. The licensee, purchaser and
    ''' user ID are read into locals and dropped.
    ''' </summary>
    Private Shared Function SignInFromLicenceFiles(ByVal sName As String, ByVal sPassword As String, ByRef sSerNum As String,
                                                   ByRef sTelvinoID As String, ByRef sCompany As String, ByRef iRights As Short) As Short
        Dim sLicensee As String = "", sPurchBy As String = "", sUserID As String = ""
        Return iIsValidARMUserEX(sName, sPassword, Nothing, sLicensee, sSerNum, sTelvinoID, sCompany, sPurchBy, sUserID, iRights, 0, 0)
    End Function

    <Fact>
    Public Sub ArmLicencesAreWrittenInstalledAndReadBackBySignIn()
        ' Old licences are removed at the start of each pass, so the version-9 pass cannot be
        ' satisfied by the file from the version-10 pass.
        For Each iVersion As Integer In {10, 9}
            RemoveLicences()
            Dim c As ClientInfoType = Client(iVersion)
            WriteARMLicense(c)
            InstallA7l()
            ' The installed file name carries the version and the serial number, for example
            ' ARM10-4303.a7l for a version-10 client.
            Dim sName As String = If(iVersion = 10, "ARM10-4303.a7l", "ARM9-4303.a7l")
            Assert.True(File.Exists(Path.Combine(Settings(), sName)))

            Dim sSerNum As String = "", sTelvinoID As String = "", sCompany As String = "", iRights As Short
            Assert.Equal(0S, SignInFromLicenceFiles("Jane Smith", "secret", sSerNum, sTelvinoID, sCompany, iRights))
            Assert.Equal("4303", sSerNum)
            Assert.Equal("GX4303", sTelvinoID)
            Assert.Equal("Evlafen Trials", sCompany)
            Assert.Equal(CShort(162 And RightsAsInt("U")), iRights)
            ' A matching client gives back its serial number, and no match gives 0.
            Assert.Equal(4303, FindThisClientInLicenseFiles(c))
            ' The same name with a wrong password gives code 2, while the correct one gave 0.
            Assert.Equal(2S, SignInFromLicenceFiles("Jane Smith", "wrong", sSerNum, sTelvinoID, sCompany, iRights))
        Next
    End Sub

    <Fact>
    Public Sub AnInstalledLicenceMatchesOnlyItsOwnClient()
        ' Each copy below differs from the installed client in one field only (rights, company or
        ' password), and each one must find no match.
        WriteARMLicense(Client())
        InstallA7l()
        Dim c As ClientInfoType = Client()
        c.Rights = "R"
        Assert.Equal(0, FindThisClientInLicenseFiles(c))
        c = Client()
        c.Company = "Another Company"
        Assert.Equal(0, FindThisClientInLicenseFiles(c))
        c = Client()
        c.PassWord = "changed"
        Assert.Equal(0, FindThisClientInLicenseFiles(c))
    End Sub

    <Fact>
    Public Sub StLicencesAreWrittenFoundAndDeleted()
        Dim c As ClientInfoType = Client()
        ' Nothing has been written yet, so the ST search fails.
        Assert.False(FindThisClientInSTLicenseFiles(c))
        WriteSTLicense(c)
        ' ST_a7l keeps the path of the ST licence just written, and its name ends with the version
        ' and serial number.
        Assert.EndsWith("A10S4303.a7l", ST_a7l)
        InstallA7l()
        Assert.True(File.Exists(Path.Combine(Settings(), "A10S4303.a7l")))
        Assert.True(FindThisClientInSTLicenseFiles(c))
        DeleteSTLicenses(c)
        Assert.False(FindThisClientInSTLicenseFiles(c))

        ' The registry version is set to 9 and the version and folders are read again before the
        ' version-9 client's ST licence is written, whose name is expected to end A8S4303.
        lSetRegistryString(HKEY_LOCAL_MACHINE, ArmEnvironment.ArmKey, "ARMversion", "9")
        SetARMVersion()
        SetProgDirs(1)
        WriteSTLicense(Client(9))
        Assert.EndsWith("A8S4303.a7l", ST_a7l)
    End Sub

    <Fact>
    Public Sub LicenceStepInstallsOnceThenReportsUpToDateAndLeavesOneFile()
        ' A stale licence of the same serial number, written for another company.
        Dim stale As ClientInfoType = Client(9)
        ' Same serial number but another company, so it must not count as the current client's
        ' licence.
        stale.Company = "Old Company"
        WriteARMLicense(stale)
        InstallA7l()

        ' RunUpdater's step 2, twice: the first pass installs, the second finds both licences current.
        Dim c As ClientInfoType = Client()
        ' The remembered paths are cleared on each pass, so only the files on disk decide whether
        ' each licence is current.
        For iPass As Integer = 1 To 2
            ARM_a7l = ""
            ST_a7l = ""
            ' On the first pass only the stale licence exists, so no match is found. On the second
            ' pass the licence written on the first pass matches.
            Assert.Equal(iPass = 2, FindThisClientInLicenseFiles(c) <> 0)
            If FindThisClientInLicenseFiles(c) = False Then
                WriteARMLicense(c)
                InstallA7l()
            End If
            Assert.Equal(iPass = 2, FindThisClientInSTLicenseFiles(c))
            If FindThisClientInSTLicenseFiles(c) = False Then
                WriteSTLicense(c)
                InstallA7l()
            End If
            ' Exactly two files remain at the end: the stale version-9 file is gone, and the
            ' second pass added no duplicate.
            DeleteSerNumFromLicenseFiles(c)
        Next
        Assert.Equal({"A10S4303.a7l", "ARM10-4303.a7l"},
                     Directory.GetFiles(Settings(), "*.a7l").Select(Function(s) Path.GetFileName(s)).OrderBy(Function(s) s).ToArray())
    End Sub
End Class
