' The shared state of the tests: the stand-in web server on a free loopback port serving a data
' folder, a licence database built from stubs/server/acit.sql (SQLite, packed with gcab) holding
' test clients whose Flags checksum does not match, and the registry values an installed ARM 10
' leaves. The tests share the program's module state and the registry, so they run one at a time.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports Microsoft.Win32
Imports Mono.Data.Sqlite

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

<CollectionDefinition("ARM")>
Public Class ArmCollection
    Implements ICollectionFixture(Of ArmEnvironment)
End Class

Public Class ArmEnvironment
    Implements IDisposable

    Public Const ArmKey As String = "Software\Garredex Data Management\ARM"
    Public Shared Root As String
    Public Shared Data As String
    Public Shared InstallDir As String
    Public Shared DefRoot As String
    Public Shared Port As Integer
    Public Shared DbFile As String

    Public Sub New()
        frmMsg = New MsgForm ' the first window, before any environment variable is changed
        Root = Path.Combine(Path.GetTempPath(), "armtests-" & Guid.NewGuid().ToString("N").Substring(0, 8))
        Data = Path.Combine(Root, "data")
        InstallDir = Path.Combine(Root, "ARM")
        DefRoot = Path.Combine(Root, "ARMdef")
        For Each sDir As String In {Data, InstallDir, DefRoot, Path.Combine(Root, "tmp")}
            Directory.CreateDirectory(sDir)
        Next
        ' What the program downloads to the temp folder is removed with the rest.
        Environment.SetEnvironmentVariable("TMPDIR", Path.Combine(Root, "tmp"))
        Dim sBin As String = AppDomain.CurrentDomain.BaseDirectory
        Run("chmod", "+x """ & Path.Combine(sBin, "expand.exe") & """")
        Environment.SetEnvironmentVariable("PATH", sBin & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
        Environment.SetEnvironmentVariable("ARM_STUB_DATA", Data)
        File.Copy(Path.Combine(sBin, "installer.exe"), Path.Combine(Data, "installer.exe"))
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Port = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        WebServerStub.WebServer.Start(Data, Port)
        BuildLicenceDatabase()
        SeedInstalledArm()
    End Sub

    Public Shared Function RepoFile(ByVal sRel As String) As String
        Dim sDir As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(sDir, sRel))
            sDir = Path.GetDirectoryName(sDir.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        Return Path.Combine(sDir, sRel)
    End Function

    Public Shared Sub Run(ByVal sExe As String, ByVal sArgs As String, Optional ByVal sDir As String = Nothing)
        Dim psi As New ProcessStartInfo(sExe, sArgs)
        psi.UseShellExecute = False
        If sDir IsNot Nothing Then psi.WorkingDirectory = sDir
        Using p As Process = Process.Start(psi)
            p.WaitForExit()
        End Using
    End Sub

    ''' <summary>The served licence database: the shipped schema and the test clients, packed as the vendor serves it.</summary>
    Private Shared Sub BuildLicenceDatabase()
        Dim sWork As String = Path.Combine(Root, "db")
        Directory.CreateDirectory(sWork)
        DbFile = Path.Combine(sWork, "ACIT2017.mdb")
        Using c As New SqliteConnection("Data Source=" & DbFile)
            c.Open()
            Using cmd As New SqliteCommand(File.ReadAllText(RepoFile("stubs/server/acit.sql")), c)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        File.WriteAllText(Path.Combine(sWork, "ACIT.mdw"), "system database")
        Dim sServed As String = Path.Combine(Data, "files.gdmdata.example", "ARMupdt")
        Directory.CreateDirectory(sServed)
        Run("gcab", "-c -n """ & Path.Combine(sServed, "ACITmdw.cab") & """ ACIT.mdw", sWork)
        RepackDatabase()
    End Sub

    Public Shared Sub RepackDatabase()
        Dim sServed As String = Path.Combine(Data, "files.gdmdata.example", "ARMupdt", "ACIT2017mdb.cab")
        If File.Exists(sServed) Then File.Delete(sServed)
        Run("gcab", "-c -n """ & sServed & """ ACIT2017.mdb", Path.GetDirectoryName(DbFile))
    End Sub

    Public Shared Sub Sql(ByVal sSQL As String, ParamArray ByVal values() As Object)
        Using c As New SqliteConnection("Data Source=" & DbFile)
            c.Open()
            Using cmd As New SqliteCommand(sSQL, c)
                For i As Integer = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, values(i))
                Next
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>The licence database's own encoding of a text field (UTF-16 bytes through the program's cipher).</summary>
    Public Shared Function Encoded(ByVal sText As String) As Byte()
        Dim y() As Byte = Text.Encoding.Unicode.GetBytes(sText)
        wCipher(0, New Byte() {0, 0, 0, 0, 0, 0, 0, 0}, New Byte() {0})
        wEncipher(y, 0)
        Return y
    End Function

    Public Shared Function EncodedHex(ByVal sText As String) As String
        Return Replace(sByteToHex(Encoded(sText)), " ", "Z")
    End Function

    ''' <summary>Adds a client record; its Flags checksum is 0, which never matches, so the licence check refuses it.</summary>
    Friend Shared Sub AddClient(ByVal c As ClientInfoType, Optional ByVal MaintEndField As Integer = 0)
        Sql("INSERT INTO ClientInfo VALUES (@p0,@p1,@p2,@p3,@p4,@p5,@p6,@p7,@p8,@p9,@p10,@p11,0,0,@p12,@p13,@p14)",
            EncodedHex(c.TelvinoID), c.SerNum, CStr(c.Version), c.CompanyID, c.CompanyID, c.CompanyID,
            EncodedHex(c.Name), Encoded(c.PassWord), c.Rights, CStr(c.AddIns), c.MsgIdx, MaintEndField,
            c.CustHasMaintEnd, c.CustExpiring, c.CustExpired)
        Sql("INSERT INTO CompInfo VALUES (@p0, @p1)", c.CompanyID, Encoded(c.Company))
        Sql("INSERT INTO Flags VALUES (@p0, 0)", EncodedHex(c.TelvinoID & c.SerNum.ToString))
    End Sub

    Public Shared Sub SeedInstalledArm()
        lSetRegistryString(HKEY_LOCAL_MACHINE, ArmKey, "ARMversion", "A")
        lSetRegistryString(HKEY_LOCAL_MACHINE, ArmKey, "ARMVersion", "A") ' the permission check's spelling
        lSetRegistryString(HKEY_LOCAL_MACHINE, ArmKey & "\A", "Install Path", InstallDir)
        lSetRegistryString(HKEY_LOCAL_MACHINE, ArmKey, "Definition Root Path", DefRoot)
        lSetRegistryString(HKEY_LOCAL_MACHINE, ArmKey, "UseSQLite", "True")
        lSetRegistryString(HKEY_LOCAL_MACHINE, ArmKey, "Use Proxy", "1")
        lSetRegistryString(HKEY_LOCAL_MACHINE, ArmKey, "Proxy Address", "127.0.0.1")
        lSetRegistryString(HKEY_LOCAL_MACHINE, ArmKey, "Proxy Port", Port.ToString)
        DownloadFolder = 0
        ReadProxySettings()
        SetARMVersion()
        SetACITVersion()
        SetProgDirs(0)
        Directory.CreateDirectory(sProgDirs(10).Replace("\", "/"))
    End Sub

    ''' <summary>Puts a file on the stand-in web server at http(s)://host/path.</summary>
    Public Shared Sub Serve(ByVal sHostAndPath As String, ByVal sContent As String)
        Dim sFile As String = Path.Combine(Data, sHostAndPath)
        Directory.CreateDirectory(Path.GetDirectoryName(sFile))
        File.WriteAllText(sFile, sContent)
    End Sub

    ''' <summary>Answers each window of type T (and title, when given) that opens, from inside its modal loop, until the timer is stopped.</summary>
    Public Shared Function WhenShown(Of T As Form)(ByVal answer As Action(Of T), Optional ByVal sTitle As String = Nothing) As Timer
        Dim tmr As New Timer With {.Interval = 100}
        AddHandler tmr.Tick, Sub()
                                 For Each f As Form In Application.OpenForms
                                     If TypeOf f Is T AndAlso f.Visible AndAlso f.Modal AndAlso (sTitle Is Nothing OrElse f.Text = sTitle) Then
                                         answer(CType(f, T))
                                         Exit For
                                     End If
                                 Next
                             End Sub
        tmr.Start()
        Return tmr
    End Function

    ''' <summary>A registry value under HKLM, or Nothing; the key is closed again so that Mono reads it afresh next time.</summary>
    Public Shared Function RegValue(ByVal sKey As String, ByVal sName As String) As String
        Using k As RegistryKey = Registry.LocalMachine.OpenSubKey(sKey)
            If k Is Nothing Then Return Nothing
            Return CStr(k.GetValue(sName))
        End Using
    End Function

    Public Shared Sub Catalogue(ByVal sLine As String)
        File.AppendAllText(Path.Combine(Data, "catalogue.ini"), sLine & vbLf)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        WebServerStub.WebServer.Stop()
        If ado_Conn IsNot Nothing Then ado_Conn.Close()
        Registry.LocalMachine.DeleteSubKeyTree("Software\Garredex Data Management", False)
        Directory.Delete(Root, True)
    End Sub
End Class
