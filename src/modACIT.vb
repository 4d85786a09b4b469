Imports ADODB
Imports System.IO

''' <summary>
''' Keeps the client-database source chosen by ACITdb in three module fields, downloads that
''' database and its workgroup file, opens them through ADO, and fills the shared ComponentInfo
''' array that lists what the updater checks for this serial number. Every Recordset in the module
''' opens on ado_Conn, so the connection must be open before any query here runs.
''' </summary>
Module modACIT

  ''' <summary>
  ''' File name of the client database. Empty means ACITdb has not chosen a source yet. Each branch
  ''' of ACITdb sets it together with m_ACITurl and m_ACITurlMDW, so once it is non-empty all three
  ''' describe the same source and later calls reuse them.
  ''' </summary>
  Dim m_ACITdb As String = ""
  ''' <summary>
  ''' Download URL of the CAB that holds the client database. DownloadARMclientsMdb reads it after
  ''' its own call to ACITdb has filled it.
  ''' </summary>
  Dim m_ACITurl As String = ""
  ''' <summary>
  ''' Download URL of the CAB that holds the workgroup (.mdw) file. DownloadARMclientsMdw reads it
  ''' without calling ACITdb, so ACITdb must have run first. ConnectToARMClientsDB ensures this by
  ''' running the MDB download before the MDW download.
  ''' </summary>
  Dim m_ACITurlMDW As String = ""

  ''' <summary>
  ''' Returns the database file name, choosing the source once per process from three options in
  ''' order. First comes a registry ACITpath containing ACIT_c2, then a registry ARMUpdaterPath
  ''' containing the host fragment tested below, then the built-in defaults. The result is never
  ''' empty, because the last branch runs whenever the first two left the name unset.
  ''' </summary>
  Function ACITdb() As String
    ' Cache check. Later calls skip the registry reads entirely and return the stored name.
    If m_ACITdb.Length = 0 Then
      Dim sPath As String = ""
      ' A zero return from lGetRegistryString is the only case treated as a successful read. Any
      ' other return leaves sPath unused for this branch.
      If lGetRegistryString(HKEY_LOCAL_MACHINE,
                        "Software\Garredex Data Management\ARM", "ACITpath", sPath) = 0 Then
        ' CompareMethod.Text makes the match case-insensitive. This branch also sets the shared
        ' IsRalsarex flag as a side effect, and it takes the registry value itself as the database
        ' download URL.
        If InStr(sPath, "ACIT_c2", CompareMethod.Text) <> 0 Then
          IsRalsarex = True
          m_ACITdb = "ACIT_c2.mdb"
          m_ACITurl = sPath
          ' The MDW URL is derived from the MDB URL by a case-sensitive substring replace. For
          ' example, a path ending in ACIT_c2mdb.cab becomes one ending in ACITmdw.cab in the same
          ' folder.
          m_ACITurlMDW = Replace(m_ACITurl, "ACIT_c2mdb", "ACITmdw", 1, -1, CompareMethod.Binary)
        End If
      End If
      ' The second source is tried only when the first did not set a name. sPath is reused as the
      ' output buffer for the new registry value.
      If m_ACITdb.Length = 0 Then
        If lGetRegistryString(HKEY_LOCAL_MACHINE,
                        "Software\Garredex Data Management\ARM", "ARMUpdaterPath", sPath) = 0 Then
          ' Case-insensitive test for the host fragment in the configured updater path. Any other
          ' path falls through to the defaults.
          If InStr(sPath, ".ralletec.", CompareMethod.Text) <> 0 Then
            m_ACITdb = "ACIT_c3.mdb"
            ' Adds the slash so the relative CAB names join correctly. For example, a path ending
            ' in updt gives updt/LicenseDB/ACIT_c3mdb.cab and updt/LicenseDB/ACITmdw.cab.
            If Not sPath.EndsWith("/") Then
              sPath = sPath & "/"
            End If
            m_ACITurl = sPath & "LicenseDB/ACIT_c3mdb.cab"
            m_ACITurlMDW = sPath & "LicenseDB/ACITmdw.cab"
          End If
        End If
      End If
      ' Fallback source, used whenever neither registry value matched, including when both reads
      ' failed.
      If m_ACITdb.Length = 0 Then
        m_ACITdb = "ACIT2017.mdb"
        m_ACITurl = "https://files.gdmdata.example/ARMupdt/ACIT2017mdb.cab"
        m_ACITurlMDW = "https://files.gdmdata.example/ARMupdt/ACITmdw.cab"
      End If
    End If
    Return m_ACITdb
  End Function

  Public Function DownloadARMclientsMdb() As String
    ' The CAB name is the database name with its dots removed plus .cab. For example, ACIT2017.mdb
    ' gives ACIT2017mdb.cab in the temp folder, which matches the remote file name. Evaluating
    ' ACITdb here also fills m_ACITurl before the download below reads it.
    Dim sARMcabFile As String = sTrailingBackslash(1, System.IO.Path.GetTempPath) & Replace(ACITdb, ".", "") & ".cab"
    Dim sARMmdbFile As String = sTrailingBackslash(1, System.IO.Path.GetTempPath) & ACITdb

    Try
      ' Both earlier results are removed first. Otherwise a failed download could leave an old
      ' database behind that would still pass the file-existence check in ConnectToARMClientsDB.
      iDeleteFile(sARMcabFile)    ' Delete resulting CAB file from previous run (if it exists)
      iDeleteFile(sARMmdbFile)    ' Delete resulting MDB file from previous run (if it exists)
      ' The CAB is written to the temp path built above. Later steps look only at that file, not
      ' at any result of HttpDownload.
      HttpDownload(m_ACITurl, "", "", sARMcabFile, 0, "")
      ' The size decides whether expansion runs. A zero size skips both expand calls, so no MDB
      ' exists in temp and the caller reports the files as missing.
      Dim iFileSize As Integer = GetFileSize(sARMcabFile)
      WriteToDebugLog("ACIT cab file size: " & iFileSize.ToString)
      If iFileSize > 0 Then
        ' expand.exe unpacks the CAB to the named target file. Both paths are wrapped in Chr(34)
        ' quotes so folders containing spaces stay one argument each.
        ExecCmd(0, "expand.exe", Chr(34) & sARMcabFile & Chr(34) & " " & Chr(34) & sARMmdbFile & Chr(34))
        WriteToDebugLog("ACIT CAB Expanded (temp): " & sARMmdbFile)
        WriteToDebugLog("ACIT (temp) file size: " & GetFileSize(sARMmdbFile))
        ' A second copy goes to the program folder when sProgDirs(1) is set. That path is joined
        ' to the file name without a separator, so sProgDirs(1) is expected to end with one.
        If Not IsNullString(sProgDirs(1)) Then
          ExecCmd(0, "expand.exe", Chr(34) & sARMcabFile & Chr(34) & " " & Chr(34) & sProgDirs(1) & ACITdb & Chr(34))
          WriteToDebugLog("ACIT CAB Expanded (prog): " & sProgDirs(1) & ACITdb)
          WriteToDebugLog("ACIT (prog) file size: " & GetFileSize(sProgDirs(1) & ACITdb))
        End If
      End If
    Catch ex As Exception
      ' Errors are reported through the legacy Err object and not rethrown. The temp path is
      ' returned either way, so callers must check that the file exists before using it.
      MsgBoxWithLog("Error in DownloadARMclientsMdb due to " & Err.Number.ToString & vbNewLine & Err.Description)
    End Try
    Return sARMmdbFile
  End Function

  ''' <summary>
  ''' Downloads the workgroup CAB named by m_ACITurlMDW and expands it to ACIT.mdw in temp. When
  ''' sProgDirs(1) is set, it also expands a copy into the program folder. Returns the temp path
  ''' even after an error.
  ''' </summary>
  Public Function DownloadARMclientsMdw() As String
    Dim sARMcabFile As String = sTrailingBackslash(1, System.IO.Path.GetTempPath) & "ACITmdw.cab"
    Dim sARMmdwFile As String = sTrailingBackslash(1, System.IO.Path.GetTempPath) & "ACIT.mdw"

    Try
      ' Unlike DownloadARMclientsMdb, this method deletes nothing first and checks no file size.
      ' expand therefore runs on whatever file the download left at the CAB path.
      HttpDownload(m_ACITurlMDW, "", "", sARMcabFile, 0, "")
      ExecCmd(0, "expand.exe", Chr(34) & sARMcabFile & Chr(34) & " " & Chr(34) & sARMmdwFile & Chr(34))
      If Not IsNullString(sProgDirs(1)) Then
        ExecCmd(0, "expand.exe", Chr(34) & sARMcabFile & Chr(34) & " " & Chr(34) & sProgDirs(1) & "ACIT.mdw" & Chr(34))
      End If
    Catch ex As Exception
      MsgBoxWithLog("Error in DownloadARMclientsmdw due to " & Err.Number.ToString & vbNewLine & Err.Description)
    End Try

    Return sARMmdwFile
  End Function

  ''' <summary>
  ''' Result of the last ConnectToARMClientsDB call: 0 on success, -1 after a missing file or a
  ''' caught exception. It is module-wide, so it can be read after the function returns.
  ''' </summary>
  Public iErrorFlag As Integer
  ''' <summary>
  ''' Shared ADO connection that every query in this module passes to Recordset.Open. It must be
  ''' open before any of those queries run.
  ''' </summary>
  Public ado_Conn As Connection
  ''' <summary>
  ''' Downloads the database and workgroup files, opens them with the Jet OLE DB provider, and reads
  ''' the database date stamp. Returns iErrorFlag.
  ''' </summary>
  Public Function ConnectToARMClientsDB() As Integer
    ' Reset on every call, so a -1 from an earlier attempt does not outlive a later success.
    iErrorFlag = 0
    Try
      ' connect to ARMClients database
      Dim sDBfile As String = DownloadARMclientsMdb()
      ' Must follow the MDB download, because m_ACITurlMDW is set only by ACITdb, which the MDB
      ' download calls.
      Dim sDBsecFile As String = DownloadARMclientsMdw()

      ' Both files must exist. The download methods return their temp paths even when nothing was
      ' produced, so this check is what detects a failed download or expand.
      If My.Computer.FileSystem.FileExists(sDBfile) AndAlso My.Computer.FileSystem.FileExists(sDBsecFile) Then
        ' The workgroup file is passed as the Jet system database, so the user ID and password in
        ' this string are checked against it.
        Dim connectionString As String = "data source=" & sDBfile & ";" & _
                                         "Provider=Microsoft.Jet.OLEDB.4.0;" & _
                                         "Jet OLEDB:System database=" & sDBsecFile & ";" & "User ID=dbuser;" & _
                                         "Password=<password>"

        ConnectToDatabaseViaADO(connectionString)
        ' Runs only after the connection call, because it queries DBInfo through ado_Conn.
        ReadACITdateStamp()
      Else
        MsgBoxWithLog("Unable to find Check for Updates database files")
        ' -1 here and in the catch below tells the caller that no database is available.
        iErrorFlag = -1
      End If
    Catch ex As Exception
      Dim sError As String = "Error in GetDbInfo due to " & Err.Number.ToString & vbNewLine & Err.Description
      MsgBoxWithLog(sError)
      iErrorFlag = -1
    End Try
    Return iErrorFlag
  End Function

  ''' <summary>
  ''' Rebuilds ComponentInfo for the client identified by the shared SN. It first writes base
  ''' program entries for Version 10, then appends entries for each AddIns bit set and for
  ''' particular company IDs, and finally overrides slots 0 to 2 depending on MsgIdx and company.
  ''' Every appended entry goes to ComponentInfo(NumKeys) after NumKeys is incremented, so the order
  ''' of the blocks below fixes the order of the list.
  ''' </summary>
  Public Sub SetUpdateKeysFromARMclientInfo(ByRef ThisClient As ClientInfoType)
    Dim Msg As String
    Dim InvalidDatabase As Boolean

    Try
      ' ReDim without Preserve discards entries from any earlier call. Slots run from 0 to 100, so
      ' at most 101 entries fit before an index error, which the catch below would report.
      ReDim ComponentInfo(100)

      ' Looks the serial up by SN and may reset SN to 0 when no row exists. In that case the block
      ' below is skipped, but the company-ID blocks after it still run on ThisClient as passed in.
      GetClientInfoFromDBforSN(ThisClient, InvalidDatabase)
      If SN <> 0 Then
        CheckSqlite(ThisClient)
        NumProgramKeys = 1
        ' Only Version 10 gets base entries. Any other version clears SN and AddIns, which turns
        ' off every AddIns block below. The company-ID checks inside this block still run, because
        ' the SN test has already passed.
        Select Case ThisClient.Version
          Case Is = 10
            ' Both End statements terminate the whole process at once, so nothing after them runs
            ' and the caller never regains control.
            If IsDemoSN(SN) Then
              If ARMversion = 9 Then
                MsgBox("You cannot install ARM demo on a computer with ARM 9." & vbNewLine & vbNewLine & "Uninstall ARM 9 or use a different computer.", MsgBoxStyle.OkOnly, "Check for Updates (SN=" & SN.ToString & ")")
                End
              ElseIf ARMversion = 8 Then
                Dim Answer As Integer
                Answer = MsgBox("This PC has ARM 8 installed.  Are you sure to want to install the ARM Demo?" & vbNewLine & vbNewLine & _
                                "Select 'Yes' to install ARM Demo.  ARM study files will be associated with ARM Demo" & vbNewLine & _
                                "Select 'No' to quit installation", MsgBoxStyle.YesNo, "Check for Updates (SN=" & SN.ToString & ")")
                If Answer = MsgBoxResult.No Then
                  End
                End If
              End If
            End If
            ' The three branches fill the same three slots with different keys and URLs depending
            ' on ARMversion: below 9, exactly 9, or above 9.
            If ARMversion < 9 Then
              ComponentInfo(0).Key = "ARMfull"
              ComponentInfo(0).KeyLocation = "Software\Garredex Data Management\ARM\A\WebUpdt"
              ComponentInfo(0).CurrentVersion = "0"
              ComponentInfo(0).CurrentVersionDesc = "Not installed"
              Dim sINI_URL As String = "https://files.gdmdata.example/apatchA"
              ComponentInfo(0).INI_URL = sINI_URL & "/armupdt.txt"
              ComponentInfo(0).Updt_Path = sINI_URL
              ComponentInfo(0).Updt_Exe = "Setup.exe"
              ComponentInfo(0).Updt_CommandLine = "/COMPANYID=:#CompanyID"
              ComponentInfo(0).MaintEndDate = ThisClient.MaintEnd
              ' This method does not reset NumKeys. The base entries write slots 0 and 1 directly
              ' but advance NumKeys twice before using it, so they assume NumKeys is 0 on entry.
              ' That puts the dictionary entry in slot 2, the slot the later overrides address
              ' directly.
              NumKeys = NumKeys + 1
              ComponentInfo(1).Key = "GDMdef"
              ComponentInfo(1).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
              ComponentInfo(1).CurrentVersion = "0"
              ComponentInfo(1).CurrentVersionDesc = "Not installed"
              ComponentInfo(1).INI_URL = sINI_URL & "/armupdt.txt"
              ComponentInfo(1).Updt_Path = sINI_URL
              ComponentInfo(1).Updt_Exe = "GDMdef.exe"
              ComponentInfo(1).Updt_CommandLine = "/COMPANYID=:#CompanyID"

              NumKeys = NumKeys + 1
              ComponentInfo(NumKeys).Key = "GDMdict"
              ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
              ComponentInfo(NumKeys).CurrentVersion = "0"
              ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
              sINI_URL = "https://files.gdmdata.example/pp/C1"
              ComponentInfo(NumKeys).INI_URL = sINI_URL & "/gdmcodes/gdmcodesdb.txt"
              ComponentInfo(NumKeys).Updt_Path = sINI_URL & "/gdmcodes"
              ComponentInfo(NumKeys).Updt_Exe = "GDMcodesDB.cab"
              ' Only the dictionary entry sets INI_TYPE here, so slots 0 and 1 leave it unset.
              ' Within the base entries, MaintEndDate is copied only into slot 0, from
              ' ThisClient.MaintEnd.
              ComponentInfo(NumKeys).INI_TYPE = "INI"
            ElseIf ARMversion = 9 Then
              ComponentInfo(0).Key = "ARM9Updt"
              ComponentInfo(0).KeyLocation = "Software\Garredex Data Management\ARM\9\WebUpdt"
              ComponentInfo(0).CurrentVersion = "0"
              ComponentInfo(0).CurrentVersionDesc = "Not installed"
              Dim sINI_URL As String = "https://files.gdmdata.example/apatchA"
              ComponentInfo(0).INI_URL = sINI_URL & "/armupdt.txt"
              ComponentInfo(0).Updt_Path = sINI_URL
              ' Unlike the other two branches, slot 0 here gets no Updt_CommandLine.
              ComponentInfo(0).Updt_Exe = "Update9to2015.exe"
              ComponentInfo(0).MaintEndDate = ThisClient.MaintEnd

              NumKeys = NumKeys + 1
              ComponentInfo(1).Key = "GDMdef"
              ComponentInfo(1).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
              ComponentInfo(1).CurrentVersion = "0"
              ComponentInfo(1).CurrentVersionDesc = "Not installed"
              ComponentInfo(1).INI_URL = sINI_URL & "/armupdt.txt"
              ComponentInfo(1).Updt_Path = sINI_URL
              ComponentInfo(1).Updt_Exe = "GDMdef.exe"
              ComponentInfo(1).Updt_CommandLine = "/COMPANYID=:#CompanyID"

              NumKeys = NumKeys + 1
              ComponentInfo(NumKeys).Key = "GDMdict"
              ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
              ComponentInfo(NumKeys).CurrentVersion = "0"
              ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
              sINI_URL = "https://files.gdmdata.example/pp/C1"
              ComponentInfo(NumKeys).INI_URL = sINI_URL & "/gdmcodes/gdmcodesdb.txt"
              ComponentInfo(NumKeys).Updt_Path = sINI_URL & "/gdmcodes"
              ComponentInfo(NumKeys).Updt_Exe = "GDMcodesDB.cab"
              ComponentInfo(NumKeys).INI_TYPE = "INI"
            Else
              ComponentInfo(0).Key = "armupdtA"
              ComponentInfo(0).KeyLocation = "Software\Garredex Data Management\ARM\A\WebUpdt"
              ComponentInfo(0).CurrentVersion = "0"
              ComponentInfo(0).CurrentVersionDesc = "Not installed"
              ' This base URL ends with a slash, so the file names below are appended without one.
              ' INI_URL comes out the same as in the other branches, while Updt_Path keeps the
              ' trailing slash.
              Dim sINI_URL As String = "https://files.gdmdata.example/apatchA/"
              ComponentInfo(0).INI_URL = sINI_URL & "armupdt.txt"
              ComponentInfo(0).Updt_Path = sINI_URL
              ComponentInfo(0).Updt_Exe = "Update.exe"
              ComponentInfo(0).Updt_CommandLine = "/COMPANYID=:#CompanyID"
              ComponentInfo(0).MaintEndDate = ThisClient.MaintEnd

              NumKeys = NumKeys + 1
              ComponentInfo(1).Key = "GDMdef"
              ComponentInfo(1).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
              ComponentInfo(1).CurrentVersion = "0"
              ComponentInfo(1).CurrentVersionDesc = "Not installed"
              ComponentInfo(1).INI_URL = sINI_URL & "armupdt.txt"
              ComponentInfo(1).Updt_Path = sINI_URL
              ComponentInfo(1).Updt_Exe = "GDMdef.exe"
              ComponentInfo(1).Updt_CommandLine = "/COMPANYID=:#CompanyID"

              NumKeys = NumKeys + 1
              ComponentInfo(NumKeys).Key = "GDMdict"
              ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
              ComponentInfo(NumKeys).CurrentVersion = "0"
              ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
              sINI_URL = "https://files.gdmdata.example/pp/C1"
              ComponentInfo(NumKeys).INI_URL = sINI_URL & "/gdmcodes/gdmcodesdb.txt"
              ComponentInfo(NumKeys).Updt_Path = sINI_URL & "/gdmcodes"
              ComponentInfo(NumKeys).Updt_Exe = "GDMcodesDB.cab"
              ComponentInfo(NumKeys).INI_TYPE = "INI"
            End If
          ' For any version other than 10, no base entries are written, so slots 0 to 2 stay empty
          ' unless a later override fills them.
          Case Else
            SN = 0
            ThisClient.AddIns = 0
        End Select

        ' AddIns is a bit mask tested with And, and any nonzero result counts as True. For
        ' example, with AddIns = 24 (8 + 16), both this block and the next one run and append four
        ' entries in total.
        If (ThisClient.AddIns And 8) Then
          NumKeys = NumKeys + 1
          ComponentInfo(NumKeys).Key = "BASFcont"
          ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
          ComponentInfo(NumKeys).CurrentVersion = "0"
          ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
          Dim sINI_URL As String = "https://files.gdmdata.example/pp/C3"
          ComponentInfo(NumKeys).INI_URL = sINI_URL & "/coop_updt/basfupdt.txt"
          ComponentInfo(NumKeys).Updt_Path = sINI_URL & "/coop_updt"
          ComponentInfo(NumKeys).Updt_Exe = "BASFcont.exe"
          ' CalcCustExpirationDate returns -1 when the customer bit is marked expired and 0 when
          ' no maintenance end applies or no date row exists. Otherwise it returns the OLE
          ' Automation day number of the next expiry.
          ComponentInfo(NumKeys).MaintEndDate = CalcCustExpirationDate(8, ThisClient.CustHasMaintEnd, ThisClient.CustExpiring, ThisClient.CustExpired)

          NumKeys = NumKeys + 1
          ComponentInfo(NumKeys).Key = "BASFcontDict"
          ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
          ComponentInfo(NumKeys).CurrentVersion = "0"
          ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
          ComponentInfo(NumKeys).INI_URL = sINI_URL & "/coop_dict/basfdict_cont.txt"
          ComponentInfo(NumKeys).Updt_Path = sINI_URL & "/coop_dict"
          ComponentInfo(NumKeys).Updt_Exe = "spead_cont.cab"
          ComponentInfo(NumKeys).INI_TYPE = "INI"
        End If

        If (ThisClient.AddIns And 16) Then
          NumKeys = NumKeys + 1
          ComponentInfo(NumKeys).Key = "BASFcoop"
          ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
          ComponentInfo(NumKeys).CurrentVersion = "0"
          ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
          Dim sINI_URL As String = "https://files.gdmdata.example/pp/C3"
          ComponentInfo(NumKeys).INI_URL = sINI_URL & "/coop_updt/basfupdt.txt"
          ComponentInfo(NumKeys).Updt_Path = sINI_URL & "/coop_updt"
          ComponentInfo(NumKeys).Updt_Exe = "BASFcoop.exe"
          ComponentInfo(NumKeys).MaintEndDate = CalcCustExpirationDate(16, ThisClient.CustHasMaintEnd, ThisClient.CustExpiring, ThisClient.CustExpired)

          NumKeys = NumKeys + 1
          ComponentInfo(NumKeys).Key = "BASFcoopDict"
          ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
          ComponentInfo(NumKeys).CurrentVersion = "0"
          ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
          ComponentInfo(NumKeys).INI_URL = sINI_URL & "/coop_dict/basfdict_coop.txt"
          ComponentInfo(NumKeys).Updt_Path = sINI_URL & "/coop_dict"
          ComponentInfo(NumKeys).Updt_Exe = "spead_coop.cab"
          ComponentInfo(NumKeys).INI_TYPE = "INI"
          ' The dictionary entry reuses the expiry just computed for its program entry at NumKeys
          ' - 1. The later program/dictionary pairs copy it the same way.
          ComponentInfo(NumKeys).MaintEndDate = ComponentInfo(NumKeys - 1).MaintEndDate
        End If

        ' Comparing with the bit value is equivalent to the nonzero tests used for the other bits.
        If (ThisClient.AddIns And 1024) = 1024 Then
          NumKeys = NumKeys + 1
          ComponentInfo(NumKeys).Key = "BCScoop"
          ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
          ComponentInfo(NumKeys).CurrentVersion = "0"
          ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
          Dim sINI_URL As String = "https://files.gdmdata.example/pp/C2"
          ' For this company ID the program INI comes from a fixed patch folder, while its
          ' dictionary entry below still uses the shared base URL.
          If ThisClient.CompanyID = 4397 Then
            ComponentInfo(NumKeys).INI_URL = "https://files.gdmdata.example/apatchA/2022.4/bcsupdt.txt"
            ComponentInfo(NumKeys).Updt_Path = "https://files.gdmdata.example/apatchA/2022.4"
          Else
            ComponentInfo(NumKeys).INI_URL = sINI_URL & "/coop_updt/bcsupdt.txt"
            ComponentInfo(NumKeys).Updt_Path = sINI_URL & "/coop_updt"
          End If
          ComponentInfo(NumKeys).Updt_Exe = "Ralsarex.exe"
          ComponentInfo(NumKeys).MaintEndDate = CalcCustExpirationDate(1024, ThisClient.CustHasMaintEnd, ThisClient.CustExpiring, ThisClient.CustExpired)

          NumKeys = NumKeys + 1
          ComponentInfo(NumKeys).Key = "BCScoopDict"
          ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
          ComponentInfo(NumKeys).CurrentVersion = "0"
          ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
          ComponentInfo(NumKeys).INI_URL = sINI_URL & "/coop_dict/bcs_dict.txt"
          ComponentInfo(NumKeys).Updt_Path = sINI_URL & "/coop_dict"
          ComponentInfo(NumKeys).Updt_Exe = "Scout.cab"
          ComponentInfo(NumKeys).INI_TYPE = "INI"
          ComponentInfo(NumKeys).MaintEndDate = ComponentInfo(NumKeys - 1).MaintEndDate
          ' For these three company IDs the dictionary entry is kept, but its INI_URL is replaced
          ' afterwards. This override must therefore stay after the assignment above.
          If ThisClient.CompanyID = 3618 Or ThisClient.CompanyID = 3619 Or ThisClient.CompanyID = 3620 Then
            ComponentInfo(NumKeys).INI_URL = "https://files.gdmdata.example/DoesNotExist/testconDISABLE.txt"  'Links to EEU-Quarenex -- disable updates
          End If
        End If

        ' An empty result from C7cloudLocation for the client's TelvinoID means no cloud
        ' configuration entries are added.
        Dim sC7cloudLoc As String = C7cloudLocation(ThisClient.TelvinoID)
        If Not IsNullString(sC7cloudLoc) Then
          NumKeys = NumKeys + 1
          ComponentInfo(NumKeys).Key = "BaseC7"
          ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
          ComponentInfo(NumKeys).CurrentVersion = "0"
          ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
          Dim sINI_URL As String = "https://files.gdmdata.example/pp/C7"
          ComponentInfo(NumKeys).INI_URL = sINI_URL & "/ConfigUpdt/BaseC7.txt"
          ComponentInfo(NumKeys).Updt_Path = sINI_URL & "/ConfigUpdt"
          ComponentInfo(NumKeys).Updt_Exe = "BaseC7.cab"
          ComponentInfo(NumKeys).INI_TYPE = "INI"
          ' For company ID 7, slots 0 and 1 are pointed at one shared armupdt.txt with no
          ' credentials and no Updt_Path, replacing what the Version 10 branch wrote. The company
          ' then gets three entries served from the cloud location.
          If ThisClient.CompanyID = 7 Then    'Lanvolix
            ComponentInfo(0).INI_URL = "https://files.gdmdata.example/apatchA/c7/armupdt.txt"
            ComponentInfo(0).INI_UserName = ""
            ComponentInfo(0).INI_Password = ""
            ComponentInfo(0).Updt_Path = ""
            ComponentInfo(1).INI_URL = ComponentInfo(0).INI_URL
            ComponentInfo(1).INI_UserName = ""
            ComponentInfo(1).INI_Password = ""
            ComponentInfo(1).Updt_Path = ""

            NumKeys = NumKeys + 1
            ComponentInfo(NumKeys).Key = "DictC7"
            ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
            ComponentInfo(NumKeys).CurrentVersion = "0"
            ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
            ' Azure_INI entries use the cloud location as both the INI and the download path. Only
            ' Key and Updt_Exe differ among the three.
            ComponentInfo(NumKeys).INI_URL = sC7cloudLoc
            ComponentInfo(NumKeys).Updt_Path = sC7cloudLoc
            ComponentInfo(NumKeys).Updt_Exe = "DictC7.cab"
            ComponentInfo(NumKeys).INI_TYPE = "Azure_INI"

            NumKeys = NumKeys + 1
            ComponentInfo(NumKeys).Key = "StudyRulesC7"
            ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
            ComponentInfo(NumKeys).CurrentVersion = "0"
            ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
            ComponentInfo(NumKeys).INI_URL = sC7cloudLoc
            ComponentInfo(NumKeys).Updt_Path = sC7cloudLoc
            ComponentInfo(NumKeys).Updt_Exe = "StudyRulesC7.cab"
            ComponentInfo(NumKeys).INI_TYPE = "Azure_INI"

            NumKeys = NumKeys + 1
            ComponentInfo(NumKeys).Key = "PrtTemplatesC7"
            ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
            ComponentInfo(NumKeys).CurrentVersion = "0"
            ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
            ComponentInfo(NumKeys).INI_URL = sC7cloudLoc
            ComponentInfo(NumKeys).Updt_Path = sC7cloudLoc
            ComponentInfo(NumKeys).Updt_Exe = "PrtTemplatesC7.cab"
            ComponentInfo(NumKeys).INI_TYPE = "Azure_INI"
          Else
            NumKeys = NumKeys + 1
            ComponentInfo(NumKeys).Key = "DictC7cro"
            ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
            ComponentInfo(NumKeys).CurrentVersion = "0"
            ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
            ComponentInfo(NumKeys).INI_URL = sC7cloudLoc
            ComponentInfo(NumKeys).Updt_Path = sC7cloudLoc
            ComponentInfo(NumKeys).Updt_Exe = "DictC7cro.cab"
            ComponentInfo(NumKeys).INI_TYPE = "Azure_INI"
          End If
        End If

        ' The add-on entry is added only when its registry subkey already holds a non-empty
        ' Version value.
        If ThisClient.CompanyID = 7 Then    'Lanvolix
          Dim sAddOnVersion As String = ""
          Call lGetRegistryString(HKEY_LOCAL_MACHINE, "Software\Garredex Data Management\ARM\WebUpdt\ATD_Lanvolix", "Version", sAddOnVersion)
          If Not IsNullString(sAddOnVersion) Then
            NumKeys = NumKeys + 1
            ComponentInfo(NumKeys).Key = "ATD_Lanvolix"
            ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
            ComponentInfo(NumKeys).CurrentVersion = "0"
            ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
            Dim sINI_URL As String = "https://files.gdmdata.example/pp/C7"
            ComponentInfo(NumKeys).INI_URL = sINI_URL & "/ConfigUpdt/ATDC7.txt"
            ComponentInfo(NumKeys).INI_UserName = ""
            ComponentInfo(NumKeys).INI_Password = ""
          End If
        End If

        ' Company ID 7 gets this pair even without bit 64 set.
        If (ThisClient.AddIns And 64) = 64 OrElse ThisClient.CompanyID = 7 Then 'DAS added to C7 lite
          NumKeys = NumKeys + 1
          ComponentInfo(NumKeys).Key = "DASoasis"
          ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
          ComponentInfo(NumKeys).CurrentVersion = "0"
          ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
          Dim sINI_URL As String = "https://files.gdmdata.example/pp/C7"
          ComponentInfo(NumKeys).INI_URL = sINI_URL & "/dowupdt/dowupdt.txt"
          ComponentInfo(NumKeys).Updt_Path = sINI_URL & "/dowupdt"
          ComponentInfo(NumKeys).Updt_Exe = "DASoasis.exe"
          ComponentInfo(NumKeys).Updt_CommandLine = "/COMPANYID=:#CompanyID"
          If Not (ThisClient.CompanyID = 7) Then            ' Lanvolix exemption is to avoid 'agree to terms' page in updater
            ComponentInfo(NumKeys).AgreementText = "DASoasis_Agree.rtf"
          End If
          ComponentInfo(NumKeys).MaintEndDate = CalcCustExpirationDate(64, ThisClient.CustHasMaintEnd, ThisClient.CustExpiring, ThisClient.CustExpired)

          NumKeys = NumKeys + 1
          ComponentInfo(NumKeys).Key = "DASoasisDict"
          ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
          ComponentInfo(NumKeys).CurrentVersion = "0"
          ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
          ComponentInfo(NumKeys).INI_URL = sINI_URL & "/dowdict/lanvolix.txt"
          ComponentInfo(NumKeys).Updt_Path = sINI_URL & "/dowdict"
          ComponentInfo(NumKeys).Updt_Exe = "DASoasis.cab"
          ComponentInfo(NumKeys).INI_TYPE = "INI"
          ComponentInfo(NumKeys).MaintEndDate = ComponentInfo(NumKeys - 1).MaintEndDate
        End If

        ' Both entries for company ID 8 read the same INI URL with the same login and differ only
        ' in Key.
        If ThisClient.CompanyID = 8 Then
          NumKeys = NumKeys + 1
          ComponentInfo(NumKeys).Key = "Quarenex"
          ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
          ComponentInfo(NumKeys).CurrentVersion = "0"
          ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
          ComponentInfo(NumKeys).INI_URL = "https://web.hosting.example/gdmquarenex/monupdt/monupdt.txt"
          ComponentInfo(NumKeys).INI_UserName = "gdmquarenex"
          ComponentInfo(NumKeys).INI_Password = "encrypted"

          NumKeys = NumKeys + 1
          ComponentInfo(NumKeys).Key = "Quarenex Dictionary"
          ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
          ComponentInfo(NumKeys).CurrentVersion = "0"
          ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
          ComponentInfo(NumKeys).INI_URL = "https://web.hosting.example/gdmquarenex/monupdt/monupdt.txt"
          ComponentInfo(NumKeys).INI_UserName = "gdmquarenex"
          ComponentInfo(NumKeys).INI_Password = "encrypted"
        End If
        ' This bit adds a single program entry with no dictionary partner, unlike the other bit
        ' blocks.
        If (ThisClient.AddIns And 128) Then
          NumKeys = NumKeys + 1
          ComponentInfo(NumKeys).Key = "MONcoop"
          ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
          ComponentInfo(NumKeys).CurrentVersion = "0"
          ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
          ComponentInfo(NumKeys).INI_URL = "https://web.hosting.example/gdmquarenex/monupdt/monupdt.txt"
          ComponentInfo(NumKeys).INI_UserName = "gdmquarenex"
          ComponentInfo(NumKeys).INI_Password = "encrypted"
          ComponentInfo(NumKeys).MaintEndDate = CalcCustExpirationDate(128, ThisClient.CustHasMaintEnd, ThisClient.CustExpiring, ThisClient.CustExpired)
        End If

        ' Two company IDs share this block. Every other company falls to the else branch, where
        ' bit 256 decides whether that pair is added.
        If ThisClient.CompanyID = 4 OrElse ThisClient.CompanyID = 1449 Then   'TELRIRIX/Quadelia
          NumKeys = NumKeys + 1
          ComponentInfo(NumKeys).Key = "SCCdef"
          ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
          ComponentInfo(NumKeys).CurrentVersion = "0"
          ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
          Dim sINI_URL As String = "https://files.gdmdata.example/pp/C4"
          ComponentInfo(NumKeys).INI_URL = sINI_URL & "/sccupdt/sccupdt.txt"
          ComponentInfo(NumKeys).Updt_Path = sINI_URL & "/sccupdt"
          ComponentInfo(NumKeys).Updt_Exe = "SCCgroup.exe"

          NumKeys = NumKeys + 1
          ComponentInfo(NumKeys).Key = "SCCdefDict"
          ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
          ComponentInfo(NumKeys).CurrentVersion = "0"
          ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
          ComponentInfo(NumKeys).INI_URL = sINI_URL & "/sccdict/sccdicts.txt"
          ComponentInfo(NumKeys).Updt_Path = sINI_URL & "/sccdict"
          ComponentInfo(NumKeys).Updt_Exe = "SCCDICTS.cab"
          ComponentInfo(NumKeys).INI_TYPE = "INI"
          ComponentInfo(NumKeys).MaintEndDate = ComponentInfo(NumKeys - 1).MaintEndDate

          ' The dictionary source is chosen from folders on this machine, and the first match
          ' wins. The order is IsPritelorCompany's folder list, then two single profile folders,
          ' then the web default. Each choice adds the same BaseC4 entry; only the DictC4 source
          ' differs.
          If IsPritelorCompany() Then
            NumKeys = NumKeys + 1
            ComponentInfo(NumKeys).Key = "BaseC4"
            ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
            ComponentInfo(NumKeys).CurrentVersion = "0"
            ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
            ComponentInfo(NumKeys).INI_URL = "https://files.gdmdata.example/pp/C4/ConfigUpdt/BaseC4.txt"
            ComponentInfo(NumKeys).Updt_Path = "https://files.gdmdata.example/pp/C4/ConfigUpdt"
            ComponentInfo(NumKeys).Updt_Exe = "BaseC4.cab"
            ComponentInfo(NumKeys).INI_TYPE = "INI"

            NumKeys = NumKeys + 1
            ComponentInfo(NumKeys).Key = "DictC4"
            ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
            ComponentInfo(NumKeys).CurrentVersion = "0"
            ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
            ComponentInfo(NumKeys).INI_URL = "\\fileserver1.example\public\Ceres\ARM_Dict\ARMcodesC4.txt"
            ' L_INI entries point at a file or network path rather than a URL, and they set no
            ' Updt_Path or Updt_Exe.
            ComponentInfo(NumKeys).INI_TYPE = "L_INI"
          ElseIf My.Computer.FileSystem.DirectoryExists("C:\Users\armuser08") Then
            NumKeys = NumKeys + 1
            ComponentInfo(NumKeys).Key = "BaseC4"
            ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
            ComponentInfo(NumKeys).CurrentVersion = "0"
            ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
            ComponentInfo(NumKeys).INI_URL = "https://files.gdmdata.example/pp/C4/ConfigUpdt/BaseC4.txt"
            ComponentInfo(NumKeys).Updt_Path = "https://files.gdmdata.example/pp/C4/ConfigUpdt"
            ComponentInfo(NumKeys).Updt_Exe = "BaseC4.cab"
            ComponentInfo(NumKeys).INI_TYPE = "INI"

            NumKeys = NumKeys + 1
            ComponentInfo(NumKeys).Key = "DictC4"
            ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
            ComponentInfo(NumKeys).CurrentVersion = "0"
            ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
            ComponentInfo(NumKeys).INI_URL = "I:\adm\ARM\CERES\ARM-Dict\ARMcodesC4.txt"
            ComponentInfo(NumKeys).INI_TYPE = "L_INI"
          ElseIf My.Computer.FileSystem.DirectoryExists("C:\Users\armuser09") Then
            NumKeys = NumKeys + 1
            ComponentInfo(NumKeys).Key = "BaseC4"
            ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
            ComponentInfo(NumKeys).CurrentVersion = "0"
            ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
            ComponentInfo(NumKeys).INI_URL = "https://files.gdmdata.example/pp/C4/ConfigUpdt/BaseC4.txt"
            ComponentInfo(NumKeys).Updt_Path = "https://files.gdmdata.example/pp/C4/ConfigUpdt"
            ComponentInfo(NumKeys).Updt_Exe = "BaseC4.cab"
            ComponentInfo(NumKeys).INI_TYPE = "INI"

            NumKeys = NumKeys + 1
            ComponentInfo(NumKeys).Key = "DictC4"
            ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
            ComponentInfo(NumKeys).CurrentVersion = "0"
            ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
            ComponentInfo(NumKeys).INI_URL = "C:\Box\TELRIRIX2_5080_Ceres\ARM_Dict\ARMcodesC4.txt"
            ComponentInfo(NumKeys).INI_TYPE = "L_INI"
          Else
            NumKeys = NumKeys + 1
            ComponentInfo(NumKeys).Key = "BaseC4"
            ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
            ComponentInfo(NumKeys).CurrentVersion = "0"
            ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
            ComponentInfo(NumKeys).INI_URL = "https://files.gdmdata.example/pp/C4/ConfigUpdt/BaseC4.txt"
            ComponentInfo(NumKeys).Updt_Path = "https://files.gdmdata.example/pp/C4/ConfigUpdt"
            ComponentInfo(NumKeys).Updt_Exe = "BaseC4.cab"
            ComponentInfo(NumKeys).INI_TYPE = "INI"

            NumKeys = NumKeys + 1
            ComponentInfo(NumKeys).Key = "DictC4"
            ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
            ComponentInfo(NumKeys).CurrentVersion = "0"
            ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
            ' sINI_URL here is the base declared at the start of this company block, so the web
            ' dictionary sits under that same folder.
            ComponentInfo(NumKeys).INI_URL = sINI_URL & "/dictC4/ARMcodesC4.txt"
            ComponentInfo(NumKeys).Updt_Path = sINI_URL & "/dictC4"
            ComponentInfo(NumKeys).Updt_Exe = "ARMcodesC4.cab"
            ComponentInfo(NumKeys).INI_TYPE = "INI"
          End If

          ' Added for both company IDs, whichever dictionary source was chosen.
          NumKeys = NumKeys + 1
          ComponentInfo(NumKeys).Key = "ATD_TELRIRIX"
          ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
          ComponentInfo(NumKeys).CurrentVersion = "0"
          ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
          ComponentInfo(NumKeys).INI_URL = "https://files.gdmdata.example/ATD/TELRIRIX/atdupdt.txt"
          ComponentInfo(NumKeys).INI_UserName = ""
          ComponentInfo(NumKeys).INI_Password = ""
        Else
          If (ThisClient.AddIns And 256) Then
            NumKeys = NumKeys + 1
            ComponentInfo(NumKeys).Key = "SCCcoop"
            ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
            ComponentInfo(NumKeys).CurrentVersion = "0"
            ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
            Dim sINI_URL As String = "https://files.gdmdata.example/pp/C4"
            ComponentInfo(NumKeys).INI_URL = sINI_URL & "/scccoop/sccupdt.txt"
            ComponentInfo(NumKeys).Updt_Path = sINI_URL & "/scccoop"
            ComponentInfo(NumKeys).Updt_Exe = "SCCcoop.exe"
            ComponentInfo(NumKeys).MaintEndDate = CalcCustExpirationDate(256, ThisClient.CustHasMaintEnd, ThisClient.CustExpiring, ThisClient.CustExpired)

            NumKeys = NumKeys + 1
            ComponentInfo(NumKeys).Key = "SCCcoopDict"
            ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
            ComponentInfo(NumKeys).CurrentVersion = "0"
            ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
            ComponentInfo(NumKeys).INI_URL = sINI_URL & "/sccdict/sccdictc.txt"
            ComponentInfo(NumKeys).Updt_Path = sINI_URL & "/sccdict"
            ComponentInfo(NumKeys).Updt_Exe = "SCCDICTC.cab"
            ComponentInfo(NumKeys).INI_TYPE = "INI"
            ComponentInfo(NumKeys).MaintEndDate = ComponentInfo(NumKeys - 1).MaintEndDate
          End If
        End If
        ' AWS entries carry a storage path instead of a URL. Their credentials come from
        ' VerifyUserName and VerifyPassword called with the same name argument.
        If ThisClient.CompanyID = 6 Then    'Norritor
          NumKeys = NumKeys + 1
          ComponentInfo(NumKeys).Key = "SynDict"
          ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
          ComponentInfo(NumKeys).CurrentVersion = "0"
          ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
          ComponentInfo(NumKeys).INI_TYPE = "AWS"
          ComponentInfo(NumKeys).INI_URL = "arm-dictionary/norritor"
          ComponentInfo(NumKeys).INI_UserName = VerifyUserName("norritorAWS")
          ComponentInfo(NumKeys).INI_Password = VerifyPassword(ComponentInfo(NumKeys).INI_UserName, "norritorAWS")
        End If

        ' Follows the same pairing as the other bit blocks: a program entry with its own expiry,
        ' then a dictionary entry that copies it.
        If (ThisClient.AddIns And 512) Then   'Norritor
          NumKeys = NumKeys + 1
          ComponentInfo(NumKeys).Key = "Norritor"
          ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
          ComponentInfo(NumKeys).CurrentVersion = "0"
          ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
          Dim sINI_URL As String = "https://files.gdmdata.example/pp/C6"
          ComponentInfo(NumKeys).INI_URL = sINI_URL & "/coop_updt/synupdt.txt"
          ComponentInfo(NumKeys).Updt_Path = sINI_URL & "/coop_updt"
          ComponentInfo(NumKeys).Updt_Exe = "Norritor.exe"
          ComponentInfo(NumKeys).MaintEndDate = CalcCustExpirationDate(512, ThisClient.CustHasMaintEnd, ThisClient.CustExpiring, ThisClient.CustExpired)

          NumKeys = NumKeys + 1
          ComponentInfo(NumKeys).Key = "SynCoopDict"
          ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
          ComponentInfo(NumKeys).CurrentVersion = "0"
          ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
          ComponentInfo(NumKeys).INI_URL = sINI_URL & "/coop_dict/testcon.txt"
          ComponentInfo(NumKeys).Updt_Path = sINI_URL & "/coop_dict"
          ComponentInfo(NumKeys).Updt_Exe = "SynDcUpd.exe"
          ComponentInfo(NumKeys).MaintEndDate = ComponentInfo(NumKeys - 1).MaintEndDate
        End If


      End If

      ' Every block from here to the MsgIdx test runs whether or not SN was found. Each one
      ' appends entries for a single company ID, or below, a single serial.
      If ThisClient.CompanyID = 3469 Then  'Belnoria
        NumKeys = NumKeys + 1
        ComponentInfo(NumKeys).Key = "ATD_AGB"
        ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
        ComponentInfo(NumKeys).CurrentVersion = "0"
        ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
        ComponentInfo(NumKeys).INI_URL = "https://files.gdmdata.example/ATD/AGB/atdupdt.txt"
        ComponentInfo(NumKeys).INI_UserName = ""
        ComponentInfo(NumKeys).INI_Password = ""
      End If

      If ThisClient.CompanyID = 1700 Then ' Selrobex
        ' Each regional marker file present under sProgDirs(18) adds its own entry. A machine
        ' holding two of the three files therefore gets two entries, in the order EU, US, IN.
        If My.Computer.FileSystem.FileExists(sProgDirs(18) & "GDMdef\Local_EU.ini") Then
          NumKeys = NumKeys + 1
          ComponentInfo(NumKeys).Key = "SELROBEX-EU"
          ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
          ComponentInfo(NumKeys).CurrentVersion = "0"
          ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
          ComponentInfo(NumKeys).INI_URL = "https://armcodesupdates.selrobex.example/ARMCodesUpdates/armupdt_EU.ini"
          ComponentInfo(NumKeys).INI_TYPE = "INI"
        End If

        If My.Computer.FileSystem.FileExists(sProgDirs(18) & "GDMdef\Local_US.ini") Then
          NumKeys = NumKeys + 1
          ComponentInfo(NumKeys).Key = "SELROBEX-US"
          ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
          ComponentInfo(NumKeys).CurrentVersion = "0"
          ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
          ComponentInfo(NumKeys).INI_URL = "https://armcodesupdates.selrobex.example/ARMCodesUpdates/armupdt_US.ini"
          ComponentInfo(NumKeys).INI_TYPE = "INI"
        End If

        If My.Computer.FileSystem.FileExists(sProgDirs(18) & "GDMdef\Local_IN.ini") Then
          NumKeys = NumKeys + 1
          ComponentInfo(NumKeys).Key = "SELROBEX-IN"
          ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
          ComponentInfo(NumKeys).CurrentVersion = "0"
          ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
          ComponentInfo(NumKeys).INI_URL = "https://armcodesupdates.selrobex.example/ARMCodesUpdates/armupdt_IN.ini"
          ComponentInfo(NumKeys).INI_TYPE = "INI"
        End If
      End If

      If ThisClient.CompanyID = 333 Then  'VALNOVIO
        NumKeys = NumKeys + 1
        ComponentInfo(NumKeys).Key = "ATD_AV"
        ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
        ComponentInfo(NumKeys).CurrentVersion = "0"
        ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
        ComponentInfo(NumKeys).INI_URL = "https://files.gdmdata.example/ATD/AV/atdupdt.txt"
        ComponentInfo(NumKeys).INI_UserName = ""
        ComponentInfo(NumKeys).INI_Password = ""
      End If

      If ThisClient.CompanyID = 594 Then
        NumKeys = NumKeys + 1
        ComponentInfo(NumKeys).Key = "ATD_BEL"
        ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
        ComponentInfo(NumKeys).CurrentVersion = "0"
        ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
        ComponentInfo(NumKeys).INI_URL = "https://files.gdmdata.example/ATD/BEL/atdupdt.txt"
        ComponentInfo(NumKeys).INI_UserName = ""
        ComponentInfo(NumKeys).INI_Password = ""
      End If

      If ThisClient.CompanyID = 3796 Then  'PELTERA
        NumKeys = NumKeys + 1
        ComponentInfo(NumKeys).Key = "ATD_PELTERA"
        ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
        ComponentInfo(NumKeys).CurrentVersion = "0"
        ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
        ComponentInfo(NumKeys).INI_URL = "https://files.gdmdata.example/ATD/PELTERA/atdupdt.txt"
        ComponentInfo(NumKeys).INI_UserName = ""
        ComponentInfo(NumKeys).INI_Password = ""
      End If

      If ThisClient.CompanyID = 3990 Then  'Ralletix
        NumKeys = NumKeys + 1
        ComponentInfo(NumKeys).Key = "ATD_Ralletix"
        ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
        ComponentInfo(NumKeys).CurrentVersion = "0"
        ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
        ComponentInfo(NumKeys).INI_URL = "https://files.gdmdata.example/ATD/Ralletix/atdupdt.txt"
        ComponentInfo(NumKeys).INI_UserName = ""
        ComponentInfo(NumKeys).INI_Password = ""
      End If

      ' This company gets a web add-on entry plus a second entry read from a mapped-drive path.
      If ThisClient.CompanyID = 4397 Then  'TorvaRel
        NumKeys = NumKeys + 1
        ComponentInfo(NumKeys).Key = "ATD_ES"
        ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
        ComponentInfo(NumKeys).CurrentVersion = "0"
        ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
        ComponentInfo(NumKeys).INI_URL = "https://files.gdmdata.example/ATD/ES/atdupdt.txt"
        ComponentInfo(NumKeys).INI_UserName = ""
        ComponentInfo(NumKeys).INI_Password = ""

        NumKeys = NumKeys + 1
        ComponentInfo(NumKeys).Key = "ES"
        ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
        ComponentInfo(NumKeys).CurrentVersion = "0"
        ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
        ComponentInfo(NumKeys).INI_URL = "Z:\ARMUpdate\armupdt.txt"
        ComponentInfo(NumKeys).INI_TYPE = "L_INI"
      End If


      If ThisClient.CompanyID = 9 Then  ' EVLAFEN NA
        NumKeys = NumKeys + 1
        ComponentInfo(NumKeys).Key = "EVLAFEN"
        ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
        ComponentInfo(NumKeys).CurrentVersion = "0"
        ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
        ComponentInfo(NumKeys).INI_URL = "\\fileserver2.example\EVLAFEN_ARM\Update\armupdt.ini"
        ComponentInfo(NumKeys).INI_TYPE = "L_INI"

        ' Uses the same registry gate as company ID 7: the add-on entry appears only when a
        ' Version value is already recorded.
        Dim sAddOnVersion As String = ""
        Call lGetRegistryString(HKEY_LOCAL_MACHINE, "Software\Garredex Data Management\ARM\WebUpdt\ATD_EVLAFEN", "Version", sAddOnVersion)
        If Not IsNullString(sAddOnVersion) Then
          NumKeys = NumKeys + 1
          ComponentInfo(NumKeys).Key = "ATD_EVLAFEN"
          ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
          ComponentInfo(NumKeys).CurrentVersion = "0"
          ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
          ComponentInfo(NumKeys).INI_URL = "https://files.gdmdata.example/ATD/EVLAFEN/atdupdt.txt"
          ComponentInfo(NumKeys).INI_UserName = ""
          ComponentInfo(NumKeys).INI_Password = ""
        End If
      End If

      If ThisClient.CompanyID = 3790 Then
        NumKeys = NumKeys + 1
        ComponentInfo(NumKeys).Key = "ATD_GLB"
        ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
        ComponentInfo(NumKeys).CurrentVersion = "0"
        ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
        ComponentInfo(NumKeys).INI_URL = "https://files.gdmdata.example/ATD/GLB/atdupdt.txt"
        ComponentInfo(NumKeys).INI_UserName = ""
        ComponentInfo(NumKeys).INI_Password = ""
      End If

      If ThisClient.CompanyID = 1385 Then  ' IHARABRAS
        NumKeys = NumKeys + 1
        ComponentInfo(NumKeys).Key = "ATD_EVVILIX"
        ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
        ComponentInfo(NumKeys).CurrentVersion = "0"
        ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
        ComponentInfo(NumKeys).INI_URL = "https://files.gdmdata.example/ATD/EVVILIX/atdupdt.txt"
        ComponentInfo(NumKeys).INI_UserName = ""
        ComponentInfo(NumKeys).INI_Password = ""
      End If

      If ThisClient.CompanyID = 3293 Then  ' Obterel
        NumKeys = NumKeys + 1
        ComponentInfo(NumKeys).Key = "ATD_IND"
        ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
        ComponentInfo(NumKeys).CurrentVersion = "0"
        ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
        ComponentInfo(NumKeys).INI_URL = "https://files.gdmdata.example/ATD/IND/atdupdt.txt"
        ComponentInfo(NumKeys).INI_UserName = ""
        ComponentInfo(NumKeys).INI_Password = ""
      End If

      If ThisClient.CompanyID = 4494 Then
        NumKeys = NumKeys + 1
        ComponentInfo(NumKeys).Key = "ATD_MP"
        ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
        ComponentInfo(NumKeys).CurrentVersion = "0"
        ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
        ComponentInfo(NumKeys).INI_URL = "https://files.gdmdata.example/ATD/MP/atdupdt.txt"
        ComponentInfo(NumKeys).INI_UserName = ""
        ComponentInfo(NumKeys).INI_Password = ""
      End If

      If ThisClient.CompanyID = 3419 Then  ' Solvabex
        NumKeys = NumKeys + 1
        ComponentInfo(NumKeys).Key = "ATD_NLS"
        ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
        ComponentInfo(NumKeys).CurrentVersion = "0"
        ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
        ComponentInfo(NumKeys).INI_URL = "https://files.gdmdata.example/ATD/NLS/atdupdt.txt"
        ComponentInfo(NumKeys).INI_UserName = ""
        ComponentInfo(NumKeys).INI_Password = ""
      End If

      If ThisClient.CompanyID = 1966 Then  ' Peltabex
        NumKeys = NumKeys + 1
        ComponentInfo(NumKeys).Key = "ATD_NOV"
        ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
        ComponentInfo(NumKeys).CurrentVersion = "0"
        ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
        ComponentInfo(NumKeys).INI_URL = "https://files.gdmdata.example/ATD/NOV/atdupdt.txt"
        ComponentInfo(NumKeys).INI_UserName = ""
        ComponentInfo(NumKeys).INI_Password = ""
      End If

      If ThisClient.CompanyID = 3782 Then  ' Norritra
        NumKeys = NumKeys + 1
        ComponentInfo(NumKeys).Key = "ATD_PB"
        ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
        ComponentInfo(NumKeys).CurrentVersion = "0"
        ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
        ComponentInfo(NumKeys).INI_URL = "https://files.gdmdata.example/ATD/PB/atdupdt.txt"
        ComponentInfo(NumKeys).INI_UserName = ""
        ComponentInfo(NumKeys).INI_Password = ""
      End If

      If ThisClient.CompanyID = 3510 Then
        NumKeys = NumKeys + 1
        ComponentInfo(NumKeys).Key = "ATD_PI"
        ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
        ComponentInfo(NumKeys).CurrentVersion = "0"
        ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
        ComponentInfo(NumKeys).INI_URL = "https://files.gdmdata.example/ATD/PI/atdupdt.txt"
        ComponentInfo(NumKeys).INI_UserName = ""
        ComponentInfo(NumKeys).INI_Password = ""
      End If

      If ThisClient.CompanyID = 3505 Then  ' has two companyID=3505 and 3504
        NumKeys = NumKeys + 1
        ComponentInfo(NumKeys).Key = "ATD_SBM"
        ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
        ComponentInfo(NumKeys).CurrentVersion = "0"
        ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
        ComponentInfo(NumKeys).INI_URL = "https://files.gdmdata.example/ATD/SBM/atdupdt.txt"
        ComponentInfo(NumKeys).INI_UserName = ""
        ComponentInfo(NumKeys).INI_Password = ""
      End If

      If ThisClient.CompanyID = 2544 Then  ' Syvivan
        NumKeys = NumKeys + 1
        ComponentInfo(NumKeys).Key = "ATD_Syvivan"
        ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
        ComponentInfo(NumKeys).CurrentVersion = "0"
        ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
        ComponentInfo(NumKeys).INI_URL = "https://files.gdmdata.example/ATD/Syvivan/atdupdt.txt"
        ComponentInfo(NumKeys).INI_UserName = ""
        ComponentInfo(NumKeys).INI_Password = ""
      End If

      ' Selected by serial number rather than by company ID.
      If ThisClient.SerNum = 12909 Then
        NumKeys = NumKeys + 1
        ComponentInfo(NumKeys).Key = "ATD_UI"
        ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
        ComponentInfo(NumKeys).CurrentVersion = "0"
        ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
        ComponentInfo(NumKeys).INI_URL = "https://files.gdmdata.example/ATD/UI/atdupdt.txt"
        ComponentInfo(NumKeys).INI_UserName = ""
        ComponentInfo(NumKeys).INI_Password = ""
      End If

      ' The INI URL here is a query to an external portal, but the entry is still typed INI.
      If ThisClient.CompanyID = 3278 Then
        NumKeys = NumKeys + 1
        ComponentInfo(NumKeys).Key = "UPL"
        ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
        ComponentInfo(NumKeys).CurrentVersion = "0"
        ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
        ComponentInfo(NumKeys).INI_URL = "https://portal.customer.example/armportal.api/api/downloadDocumentByName?mode=API&currentUser=&fileName=armupdt.ini"
        ComponentInfo(NumKeys).INI_TYPE = "INI"

        Dim sAddOnVersion As String = ""
        Call lGetRegistryString(HKEY_LOCAL_MACHINE, "Software\Garredex Data Management\ARM\WebUpdt\ATD_UPL", "Version", sAddOnVersion)
        If Not IsNullString(sAddOnVersion) Then
          NumKeys = NumKeys + 1
          ComponentInfo(NumKeys).Key = "ATD_UPL"
          ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
          ComponentInfo(NumKeys).CurrentVersion = "0"
          ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
          ComponentInfo(NumKeys).INI_URL = "https://files.gdmdata.example/ATD/UPL/atdupdt.txt"
          ComponentInfo(NumKeys).INI_UserName = ""
          ComponentInfo(NumKeys).INI_Password = ""
        End If
      End If

      If ThisClient.CompanyID = 3459 Then  ' Garsazo
        NumKeys = NumKeys + 1
        ComponentInfo(NumKeys).Key = "ATD_GARSAZO"
        ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
        ComponentInfo(NumKeys).CurrentVersion = "0"
        ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
        ComponentInfo(NumKeys).INI_URL = "https://files.gdmdata.example/ATD/Garsazo/atdupdt.txt"
        ComponentInfo(NumKeys).INI_UserName = ""
        ComponentInfo(NumKeys).INI_Password = ""
      End If

      ' MsgIdx above 20180 selects a specific patch folder; at or below it, company-specific
      ' sources apply. Either way these assignments overwrite slots 0 and 1, and for some
      ' companies slot 2, so they must stay after all the appends.
      If ThisClient.MsgIdx > 20180 Then
        If ThisClient.CompanyID = 6 Then    'Norritor
          ComponentInfo(0).INI_TYPE = "AWS"
          ComponentInfo(0).INI_URL = "arm-dictionary/norritor/Beta"
          ' The beta suffix is an underscore plus MsgIdx, so 20185 gives _20185.
          ComponentInfo(0).INI_betaSuffix = "_" & ThisClient.MsgIdx.ToString
          ComponentInfo(0).INI_UserName = VerifyUserName("norritorAWS")
          ComponentInfo(0).INI_Password = VerifyPassword(ComponentInfo(0).INI_UserName, "norritorAWS")
          ComponentInfo(0).Updt_Exe = ""    ' No Updt_Exe bypasses the normal ARM download updater.

          ComponentInfo(1).INI_TYPE = "AWS"
          ComponentInfo(1).INI_URL = "arm-dictionary/norritor/Beta"
          ComponentInfo(1).INI_betaSuffix = "_" & ThisClient.MsgIdx.ToString
          ComponentInfo(1).INI_UserName = VerifyUserName("norritorAWS")
          ComponentInfo(1).INI_Password = VerifyPassword(ComponentInfo(1).INI_UserName, "norritorAWS")
          ComponentInfo(1).Updt_Exe = ""    ' No Updt_Exe bypasses the normal ARM download updater.

          ' Slot 2 keeps the non-beta folder and gets no suffix.
          ComponentInfo(2).INI_TYPE = "AWS"
          ComponentInfo(2).INI_URL = "arm-dictionary/norritor"
          ComponentInfo(2).INI_UserName = VerifyUserName("norritorAWS")
          ComponentInfo(2).INI_Password = VerifyPassword(ComponentInfo(2).INI_UserName, "norritorAWS")
          ComponentInfo(2).Updt_Exe = ""    ' No Updt_Exe bypasses the normal ARM download updater.
        Else
          ' The folder name takes the first four characters and the last character of the
          ' formatted MsgIdx. If it formats as 20224, the INI URL ends in 2022.4/armupdt.txt, and
          ' slot 1 then copies the same URL.
          Dim sMsgIdx As String = Format(ThisClient.MsgIdx, "")
          ComponentInfo(0).INI_URL = "https://files.gdmdata.example/apatchA/" & Left(sMsgIdx, 4) & "." & Right(sMsgIdx, 1) & "/armupdt.txt"
          ComponentInfo(0).INI_UserName = ""
          ComponentInfo(0).INI_Password = ""
          ' As in the other overrides, this replaces the download folder set by the base entries
          ' with an empty value.
          ComponentInfo(0).Updt_Path = ""

          ComponentInfo(1).INI_URL = ComponentInfo(0).INI_URL
          ComponentInfo(1).INI_UserName = ""
          ComponentInfo(1).INI_Password = ""
          ComponentInfo(1).Updt_Path = ""
        End If
      Else
        If ThisClient.CompanyID = 6 Then    'Norritor
          ComponentInfo(0).INI_TYPE = "AWS"
          ComponentInfo(0).INI_URL = "arm-dictionary/norritor"
          ComponentInfo(0).INI_UserName = VerifyUserName("norritorAWS")
          ComponentInfo(0).INI_Password = VerifyPassword(ComponentInfo(0).INI_UserName, "norritorAWS")
          ComponentInfo(0).Updt_Exe = ""    ' No Updt_Exe bypasses the normal ARM download updater.

          ComponentInfo(1).INI_TYPE = "AWS"
          ComponentInfo(1).INI_URL = "arm-dictionary/norritor"
          ComponentInfo(1).INI_UserName = VerifyUserName("norritorAWS")
          ComponentInfo(1).INI_Password = VerifyPassword(ComponentInfo(1).INI_UserName, "norritorAWS")
          ComponentInfo(1).Updt_Exe = ""    ' No Updt_Exe bypasses the normal ARM download updater.

          ComponentInfo(2).INI_TYPE = "AWS"
          ComponentInfo(2).INI_URL = "arm-dictionary/norritor"
          ComponentInfo(2).INI_UserName = VerifyUserName("norritorAWS")
          ComponentInfo(2).INI_Password = VerifyPassword(ComponentInfo(2).INI_UserName, "norritorAWS")
          ComponentInfo(2).Updt_Exe = ""    ' No Updt_Exe bypasses the normal ARM download updater.
        ElseIf ThisClient.CompanyID = 2 Then                            ' Ralsarex
          ComponentInfo(0).INI_URL = "https://files.gdmdata.example/apatchA/Ralsarex/armupdt.txt"
          ComponentInfo(0).Updt_Path = ""
          ComponentInfo(1).INI_URL = ComponentInfo(0).INI_URL
          ComponentInfo(1).Updt_Path = ""
        ElseIf ThisClient.CompanyID = 7 Then                            ' Lanvolix
          ' The redirect applies only when c7config.ini is absent from the GDMdef folder. When the
          ' file is present, slots 0 and 1 keep the URLs set earlier.
          If Not My.Computer.FileSystem.FileExists(sProgDirs(18) & "GDMdef\c7config.ini") Then
            ComponentInfo(0).INI_URL = "https://files.gdmdata.example/apatchA/DAS/armupdt.txt"
            ComponentInfo(1).INI_URL = ComponentInfo(0).INI_URL
            ComponentInfo(0).Updt_Path = ""
            ComponentInfo(1).Updt_Path = ""
          End If
        ElseIf ThisClient.CompanyID = 4 Then                            ' TELRIRIX
          ComponentInfo(0).INI_URL = "https://files.gdmdata.example/apatchA/TELRIRIX/armupdt.txt"
          ComponentInfo(1).INI_URL = ComponentInfo(0).INI_URL
          ComponentInfo(0).Updt_Path = ""
          ComponentInfo(1).Updt_Path = ""
        ElseIf ThisClient.CompanyID = 3 OrElse ThisClient.CompanyID = 13 Then ' RALLETEC or RALLETEC HO
          ComponentInfo(0).INI_URL = "https://armupdate.ap.ralletec.example/update/armupdt.txt"
          Dim sConfiguredARMupdaterPath As String = ""
          Call lGetRegistryString(HKEY_LOCAL_MACHINE, _
                            "Software\Garredex Data Management\ARM", "ARMUpdaterPath", sConfiguredARMupdaterPath)
          ' When IsNullString on the configured path compares equal to 0, the trimmed path
          ' replaces the default. For example, a path ending in update becomes update/armupdt.txt.
          If IsNullString(sConfiguredARMupdaterPath) = 0 Then
            ComponentInfo(0).INI_URL = sConfiguredARMupdaterPath.Trim
            If Not ComponentInfo(0).INI_URL.EndsWith("/") Then
              ComponentInfo(0).INI_URL = ComponentInfo(0).INI_URL & "/"
            End If
            ComponentInfo(0).INI_URL = ComponentInfo(0).INI_URL & "armupdt.txt"
          End If
          ComponentInfo(0).INI_UserName = "distuser"
          ComponentInfo(0).INI_Password = "<password>"
          ComponentInfo(0).Updt_Path = ""

          ComponentInfo(1).INI_URL = ComponentInfo(0).INI_URL
          ComponentInfo(1).INI_UserName = "distuser"
          ComponentInfo(1).INI_Password = "<password>"
          ComponentInfo(1).Updt_Path = ""

          ComponentInfo(2).Key = "HIDE"     ' This key is not displayed to user, but it's presence makes ARM security check work

          ' The extra entry's Key depends on whether IsBASFdef_or_APN returns 1. Both variants
          ' share slot 0's final INI_URL.
          NumKeys = NumKeys + 1
          If IsBASFdef_or_APN() = 1 Then
            ComponentInfo(NumKeys).Key = "RALLETEC"
          Else
            ComponentInfo(NumKeys).Key = "RALLETEC_APN"
          End If
          ComponentInfo(NumKeys).Updt_Path = ""
          ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
          ComponentInfo(NumKeys).CurrentVersion = "0"
          ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
          ComponentInfo(NumKeys).INI_URL = ComponentInfo(0).INI_URL
          ComponentInfo(NumKeys).INI_UserName = "distuser"
          ComponentInfo(NumKeys).INI_Password = "<password>"
        End If
      End If

    Catch ex As Exception
      ' Any failure is shown and logged. Entries written before the failure remain in
      ' ComponentInfo, and NumKeys keeps its partial count.
      Msg = "Error in SetUpdateKeysFromARMclientInfo" & vbNewLine & ex.Message
      MsgBoxWithLog(Msg)
    End Try

  End Sub

  ''' <summary>
  ''' Reads the ClientInfo row for the shared SN into ThisClient and copies its CompanyID to
  ''' UserCompanyID. If no row is found, it shows a message and sets SN to 0, which tells
  ''' SetUpdateKeysFromARMclientInfo to skip its main block.
  ''' </summary>
  Sub GetClientInfoFromDBforSN(ByRef ThisClient As ClientInfoType, ByRef InvalidDatabase As Boolean)
    Dim sSQL As String

    sSQL = "Select * from ClientInfo where SN = " & SN.ToString
    Dim RecSet As New Recordset
    ' The static cursor is used only for reading; nothing is written back.
    RecSet.Open(sSQL, ado_Conn, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockBatchOptimistic, CommandTypeEnum.adCmdText)
    If (RecSet.EOF) Then
      MsgBoxWithLog("Unable to find SN " & SN.ToString & "in Check For Updates database")
      SN = 0
    Else
      ' Only the first row is read, even if several rows share the SN.
      RecSet.MoveFirst()
      ReadClientARMinfoFromDB(ThisClient, RecSet, InvalidDatabase)
      UserCompanyID = ThisClient.CompanyID
    End If
    ' Closes the record set on both the found and not-found paths.
    If Not RecSet Is Nothing Then
      RecSet.Close()
      RecSet = Nothing
    End If
  End Sub

  ''' <summary>
  ''' Reads the DBDS stamp from the first DBInfo row and stores it in DbDateStamp as a date.
  ''' </summary>
  Public Sub ReadACITdateStamp()
    Dim sSQL As String
    Dim RecSet As New Recordset
    Dim iTmp As Integer

    sSQL = "Select DBDS from DBInfo"
    RecSet.Open(sSQL, ado_Conn, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockBatchOptimistic, CommandTypeEnum.adCmdText)
    If Not RecSet.EOF Then
      RecSet.MoveFirst()
      ' DBDS holds a whole-day OLE Automation date number, the same day count that ToOADate
      ' produces.
      iTmp = GetdbInteger(RecSet, "DBDS")
      ' Zero is treated as missing, so DbDateStamp keeps its previous value. An empty DBInfo table
      ' has the same effect.
      If iTmp <> 0 Then
        DbDateStamp = Date.FromOADate(iTmp)
      End If
    End If
    If Not RecSet Is Nothing Then
      RecSet.Close()
      RecSet = Nothing
    End If
  End Sub

  ''' <summary>
  ''' Copies the ARM_a7l and ST_a7l files into a program folder when ARMversion is above 8,
  ''' replacing any copies already there.
  ''' </summary>
  Public Sub InstallA7l()
    SetARMVersion()
    SetProgDirs(1)

    If ARMversion > 8 Then
      Dim sTargetDir As String = sProgDirs(10)

      ' sProgDirs(10) is preferred. If it is empty or missing, sProgDirs(1) is used instead, and
      ' if that is also unusable, nothing is copied.
      If sTargetDir.Length = 0 OrElse Not My.Computer.FileSystem.DirectoryExists(sTargetDir) Then
        sTargetDir = sProgDirs(1)
      End If
      If sTargetDir.Length <> 0 AndAlso My.Computer.FileSystem.DirectoryExists(sTargetDir) Then
        ' Len returns the path length, and any nonzero length counts as True, so an empty path
        ' skips that file.
        If Len(ARM_a7l) Then
          Dim a7lFile As System.IO.FileInfo
          a7lFile = My.Computer.FileSystem.GetFileInfo(ARM_a7l)
          ' The old copy is deleted first because My.Computer.FileSystem.CopyFile without an
          ' overwrite argument fails when the target exists. The target folder is joined to the
          ' file name directly, so it must end with a separator.
          iDeleteFile(sTargetDir & a7lFile.Name)
          My.Computer.FileSystem.CopyFile(ARM_a7l, sTargetDir & a7lFile.Name)
        End If
        If Len(ST_a7l) Then
          Dim FI As System.IO.FileInfo
          FI = My.Computer.FileSystem.GetFileInfo(ST_a7l)
          iDeleteFile(sTargetDir & FI.Name)
          My.Computer.FileSystem.CopyFile(ST_a7l, sTargetDir & FI.Name)
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Returns the text for message index 1 or 2 after SubstituteReplaceableParams processes it with
  ''' UserInfo. Any other MsgIdx, including the large values used to pick patch folders, leaves the
  ''' message empty before that call.
  ''' </summary>
  Public Function sGetUserSpecificMessage(ByVal UserInfo As ClientInfoType) As String
    Dim sMessage As String = ""
    Select Case UserInfo.MsgIdx
      Case Is = 1 ' Expired
        sMessage = "Without payment, this ARM SN :#SN will stop working soon." & vbNewLine & _
                   "E-mail ARM.Support@gdmdata.example to request a copy of the invoice, then pay invoice by credit card on gdmdata.example."
      Case Is = 2 ' GDMORD with Due Date
        sMessage = "ARM Upgrade Status: TELVINO will send new license after receiving payment."
    End Select
    SubstituteReplaceableParams(sMessage, UserInfo)
    Return sMessage
  End Function

  ''' <summary>
  ''' Works out when a customer add-in's maintenance ends, as an OLE Automation day number. It
  ''' returns -1 if the expired mask has CustBit set, and 0 if the maintenance mask lacks CustBit or
  ''' CEDinfo has no row for it. Otherwise it returns the stored month and day moved into the
  ''' current or a later year.
  ''' </summary>
  Public Function CalcCustExpirationDate(ByVal CustBit As Integer, ByVal CustHasMaintenanceEnd As Integer, ByVal CustExpiring As Integer, ByVal CustExpired As Integer) As Integer

    Dim simpleDateCustExpire As Integer = 0

    ' All three masks use the same bit values as ClientInfoType.AddIns, so CustBit is both the
    ' mask bit and the CEDinfo key.
    If CustHasMaintenanceEnd And CustBit Then
      If CustExpired And CustBit Then
        simpleDateCustExpire = -1
      Else
        Dim sSQL As String
        Dim RecSet As New Recordset

        ' CEDinfo rows are keyed by the bit value itself; a CustBit of 64 queries C = 64.
        sSQL = "Select ED From CEDinfo where C = " & CustBit.ToString
        RecSet.Open(sSQL, ado_Conn, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockBatchOptimistic, CommandTypeEnum.adCmdText)
        ' Exit Function returns the function's default result, 0, which is also the value
        ' simpleDateCustExpire holds here.
        If RecSet.EOF Then Exit Function


        ' This code assumes companies that are not expiring now, will not have their license expire in the next 120 days. 
        ' CalcCustExpirationDate function assumes this.
        Dim dateCustExpire As Date = Date.FromOADate(RecSet.Fields("ED").Value)
        ' Date.Today is midnight, so its day number is whole and fits the Integer comparisons
        ' below.
        Dim today As Integer = Date.Today.ToOADate()
        Dim year As Integer = Date.Today.Year

        ' Only the month and day of the stored date are used; its year is ignored.
        simpleDateCustExpire = New Date(year, dateCustExpire.Month, dateCustExpire.Day).ToOADate
        ' If the stored month and day fall 10 days before today, this year's date is already past,
        ' so the result moves to the same day next year.
        If simpleDateCustExpire < today Then    ' if expiration already past, then expires next year
          year += 1
          simpleDateCustExpire = New Date(year, dateCustExpire.Month, dateCustExpire.Day).ToOADate
        End If
        ' A date 60 days ahead falls inside the 120-day window and moves one more year unless the
        ' expiring mask has CustBit set. So the result can fall within 120 days of today only when
        ' that bit is set.
        If simpleDateCustExpire < (today + 120) Then
          If (CustExpiring And CustBit) = 0 Then      ' if expires in less than 120 days, and not expiring now, then set expiration to next year
            year += 1
            simpleDateCustExpire = New Date(year, dateCustExpire.Month, dateCustExpire.Day).ToOADate
          End If
        End If
        RecSet.Close()
        RecSet = Nothing
      End If
    End If
    Return simpleDateCustExpire
  End Function

  ''' <summary>
  ''' Computes exactly as CalcCustExpirationDate does, with the same masks, CEDinfo lookup, year
  ''' roll-over and 120-day window. For the same arguments on the same day, both return the same
  ''' value.
  ''' </summary>
  Public Function CalcARM9ExpirationDate(ByVal CustBit As Integer, ByVal CustHasMaintenanceEnd As Integer, ByVal CustExpiring As Integer, ByVal CustExpired As Integer) As Integer

    Dim simpleDateCustExpire As Integer = 0

    If CustHasMaintenanceEnd And CustBit Then
      If CustExpired And CustBit Then
        simpleDateCustExpire = -1
      Else
        Dim sSQL As String
        Dim RecSet As New Recordset

        sSQL = "Select ED From CEDinfo where C = " & CustBit.ToString
        RecSet.Open(sSQL, ado_Conn, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockBatchOptimistic, CommandTypeEnum.adCmdText)
        ' As in CalcCustExpirationDate, a missing CEDinfo row returns 0.
        If RecSet.EOF Then Exit Function


        ' This code assumes companies that are not expiring now, will not have their license expire in the next 120 days. 
        ' CalcCustExpirationDate function assumes this.
        Dim dateCustExpire As Date = Date.FromOADate(RecSet.Fields("ED").Value)
        Dim today As Integer = Date.Today.ToOADate()
        Dim year As Integer = Date.Today.Year

        simpleDateCustExpire = New Date(year, dateCustExpire.Month, dateCustExpire.Day).ToOADate
        If simpleDateCustExpire < today Then    ' if expiration already past, then expires next year
          year += 1
          simpleDateCustExpire = New Date(year, dateCustExpire.Month, dateCustExpire.Day).ToOADate
        End If
        If simpleDateCustExpire < (today + 120) Then
          If (CustExpiring And CustBit) = 0 Then      ' if expires in less than 120 days, and not expiring now, then set expiration to next year
            year += 1
            simpleDateCustExpire = New Date(year, dateCustExpire.Month, dateCustExpire.Day).ToOADate
          End If
        End If
        RecSet.Close()
        RecSet = Nothing
      End If
    End If
    Return simpleDateCustExpire
  End Function

  ''' <summary>
  ''' Checks a user name and password against the rows returned by BuildQueryForInv_Name. It returns
  ''' the serial number when both match case-insensitively, and -1 when the query returns no rows.
  ''' When rows exist but none matches, it returns the negated serial of the last row with a nonzero
  ''' SerNum, or 0 if no row had one. A serial of 1 without a match also yields -1.
  ''' </summary>
  Public Function IsValidARMUserDB(ByVal username As String, _
                                    ByVal Password As String, _
                                    ByRef InvalidDatabase As Boolean) As Integer
    Dim sSQL As String
    Dim RecSet As Recordset
    Dim ThisClient As ClientInfoType

    Try
      sSQL = BuildQueryForInv_Name(username)
      RecSet = New Recordset
      RecSet.Open(sSQL, ado_Conn, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockBatchOptimistic, CommandTypeEnum.adCmdText)
      ' With no rows, the function sets -1 and closes the record set before leaving.
      If (RecSet.EOF = True) Then
        IsValidARMUserDB = -1
        If Not RecSet Is Nothing Then
          RecSet.Close()
          RecSet = Nothing
        End If
        Exit Function
      End If
      RecSet.MoveFirst()
      Do
        ' Each row is read into ThisClient before the checks below. A row with SerNum 0 changes
        ' nothing, and the loop moves on.
        ReadClientARMinfoFromDB(ThisClient, RecSet, InvalidDatabase)
        ' ReadClientARMinfoFromDB passes only ThisClient and the record set on, so InvalidDatabase
        ' keeps the value the caller supplied. If that value is True, the loop stops after the
        ' first row.
        If InvalidDatabase Then Exit Do
        ' IsRalsarex is set from every row with a serial, so it ends up reflecting the last such
        ' row read. When a match stops the loop, that is the matching row.
        If ThisClient.SerNum Then
          If ThisClient.CompanyID = 2 Then
            IsRalsarex = True
          Else
            IsRalsarex = False
          End If
          ' The negative serial marks a user who was found but whose password did not match. A
          ' later row can replace it.
          IsValidARMUserDB = -1 * ThisClient.SerNum

          If UCase(ThisClient.Name.Trim) = UCase(username.Trim) Then  ' db finds slightly different username than stored password
            ' Both comparisons trim and upper-case each side, so letter case and surrounding
            ' spaces do not matter.
            If UCase(ThisClient.PassWord.Trim) = UCase(Password.Trim) Then
              IsValidARMUserDB = ThisClient.SerNum
              Exit Do
            End If
          End If
        End If
        RecSet.MoveNext()
      Loop Until RecSet.EOF
    Catch ex As Exception
      ' Exceptions are reported without rethrowing. The function returns whatever value it held
      ' when the error occurred.
      MsgBoxWithLog("Error in IsValidARMUserDB due to " & Err.Number.ToString & vbNewLine & Err.Description)
    End Try
  End Function

  ''' <summary>
  ''' Forwards to ReadClientARMinfoFromDB_2017. InvalidDatabase is accepted but not passed on.
  ''' </summary>
  Public Sub ReadClientARMinfoFromDB(ByRef ThisClient As ClientInfoType, _
                                     ByVal ado_RS As Recordset, _
                               ByRef InvalidDatabase As Boolean)
    ReadClientARMinfoFromDB_2017(ThisClient, ado_RS)
  End Sub

  ''' <summary>
  ''' Forwards to BuildQueryForInv_Name_2017, so the query text depends entirely on that method.
  ''' </summary>
  Public Function BuildQueryForInv_Name(ByVal Username As String) As String
    Dim sSQL As String = ""
    sSQL = BuildQueryForInv_Name_2017(Username)
    Return sSQL
  End Function

  ''' <summary>
  ''' Looks up Flag2 for sKey in the Flags table and returns True when it equals CheckSum.
  ''' </summary>
  Function IsValidClientInfo(ByRef sKey As String, ByVal CheckSum As Integer) As Boolean
    Dim sSQL As String
    Dim RecSet As New Recordset

    ' Single quotes in sKey are doubled so the key stays inside the SQL string literal; a'b is
    ' sent as a''b.
    sSQL = "Select Flag2 from Flags where Flag1 = '" & Replace(sKey, "'", "''") & "'"
    RecSet.Open(sSQL, ado_Conn, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockBatchOptimistic, CommandTypeEnum.adCmdText)
    ' Reads Flag2 from the first matching row.
    Dim Flag2Value As Integer = RecSet.Fields("Flag2").Value
    RecSet.Close()
    Return (Flag2Value = CheckSum)
  End Function

  ''' <summary>
  ''' Returns True when any listed profile folder exists on this computer. The search stops at the
  ''' first existing folder, so list order does not affect the result.
  ''' </summary>
  Function IsPritelorCompany() As Boolean
    Dim sPritelorPaths As String() = {"C:\Users\armuser01", _
                                    "C:\Users\armuser02", _
                                    "C:\Users\armuser03", _
                                    "C:\Users\armuser04", _
                                    "C:\Users\armuser05", _
                                    "C:\Usuarios\armuser02", _
                                    "C:\Users\armuser06", _
                                    "C:\Usuarios\jdoe", _
                                    "C:\Usuários\jdoe", _
                                    "C:\Users\armuser07"}
    For Each sDir As String In sPritelorPaths
      If My.Computer.FileSystem.DirectoryExists(sDir) Then
        Return True
      End If
    Next
    Return False
  End Function

  ''' <summary>
  ''' One client record as read from the ClientInfo table. AddIns, CustHasMaintEnd, CustExpiring and
  ''' CustExpired are bit masks sharing one set of bit values (8, 16, 64, 128, 256, 512 and 1024
  ''' appear in this module). MsgIdx selects a user message (1 or 2) and, above 20180, a patch
  ''' folder.
  ''' </summary>
  Structure ClientInfoType
    ''' <summary>
    ''' Passed to C7cloudLocation to decide whether cloud configuration entries are added.
    ''' </summary>
    Dim TelvinoID As String
    ''' <summary>
    ''' A nonzero value marks a usable record in IsValidARMUserDB, which also returns it, positive
    ''' or negated, as its result.
    ''' </summary>
    Dim SerNum As Integer
    ''' <summary>
    ''' Only the value 10 makes SetUpdateKeysFromARMclientInfo write the base program entries.
    ''' </summary>
    Dim Version As Integer
    ''' <summary>
    ''' Drives most company-specific entries and overrides. GetClientInfoFromDBforSN copies it to
    ''' UserCompanyID.
    ''' </summary>
    Dim CompanyID As Integer
    Dim Company As String
    Dim PurchBy As String
    Dim Name As String
    ''' <summary>
    ''' Compared trimmed and case-insensitively in IsValidARMUserDB.
    ''' </summary>
    Dim PassWord As String
    Dim Rights As String
    Dim AddIns As Integer
    Dim MsgIdx As Integer
    ''' <summary>
    ''' Copied into slot 0's MaintEndDate by the Version 10 base entries.
    ''' </summary>
    Dim MaintEnd As Integer
    Dim SoloLicenseID As Integer
    Dim SupportEmailIdx As Integer
    Dim CustHasMaintEnd As Integer
    Dim CustExpiring As Integer
    Dim CustExpired As Integer
  End Structure

End Module
