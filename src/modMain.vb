Option Explicit On

Imports System.IO

''' <summary>
''' Runs an update checker for an installed desktop application. It parses the command line, reads
''' install paths, proxy and version settings from the registry, confirms the user's serial number
''' and builds a table of updatable components. Components live in the shared ComponentInfo array.
''' The array is seeded from client and registry data, filled in by ReadUpdateInfoFromRegistry and
''' ReadUpdateInfoFromWebIni, classified by SetStatus, then shown by BuildFormTable or refreshed by
''' UpdateFormTable on a SelectUpdatesForm. RunUpdater sequences these calls, then writes or removes
''' license files, and ends every path, including its error handler, in EndTheProgram, which stops
''' the process. State is module-level, so InitializeParams must run first because later steps read
''' the ARMversion, sProgDirs, DownloadFolder and run-mode flags it sets.
''' </summary>
Module modMain
    'For check updates
    Public sProgDirs() As String
    ''' <summary>
    ''' Installed major version from SetARMVersion; the registry value "A" is stored as 10 and a
    ''' missing value leaves 0, which makes SetProgDirs skip the install-path lookup and makes Step
    ''' 2 of RunUpdater skip all license work.
    ''' </summary>
    Public ARMversion As Integer
    Public MultiUser As Integer
    ''' <summary>
    ''' Serial number of the signed-in user: 0 until validation or the login form sets it, 9999 for
    ''' the DEMO/DEMO credentials; RunUpdater only looks for updates when it is neither 0 nor 9999,
    ''' and only does license work when it is positive and not 9999.
    ''' </summary>
    Public SN As Integer
    ''' <summary>
    ''' Read here to skip expiry marking for companies 6 and 7, to choose announcement handling in
    ''' CompanyHasFixedARMversion and to pick the SQLite prompts in CheckSqlite.
    ''' </summary>
    Public UserCompanyID As Integer
    ''' <summary>
    ''' Column indexes passed to SelectUpdatesForm.AddCheckBox and AddLabel, in left-to-right order:
    ''' checkbox, maintenance end date, status, installed version, available version, comment.
    ''' </summary>
    Public kSelectedCol As Integer = 0
    Public kMaintEndDateCol As Integer = 1
    Public kStatusCol As Integer = 2
    Public kCurrentVerCol As Integer = 3
    Public kUpdateVerCol As Integer = 4
    Public kCommentCol As Integer = 5
    Public ARM_a7l As String
    Public ST_a7l As String
    ''' <summary>
    ''' Set outside this module; DisplayUserSpecificMessages uses it to choose between the
    ''' update-your-install prompt and the obsolete-version links.
    ''' </summary>
    Public bHasARM10 As Boolean
    Public DbDateStamp As Date
    'For proxy/firewall info
    Public DownloadFolder As Integer
    ''' <summary>
    ''' Proxy fields loaded by ReadProxySettings and written back by SetProxySettings under the same
    ''' registry key.
    ''' </summary>
    Public UseProxyServer As Boolean
    Public ProxyServerAddress As String
    Public ProxyServerPort As Integer
    Public ProxyUsername As String
    Public ProxyPassword As String
    ''' <summary>
    ''' 2017 when ARMversion is 9 or higher, else 0, per SetACITVersion; with CompanyIsUnderACIT it
    ''' decides whether RunUpdater deletes ST licenses instead of checking the add-in bit.
    ''' </summary>
    Public ACITver As Integer
    ''' <summary>
    ''' Set outside this module; any nonzero value makes RunUpdater run UpdateARMexe and, once user
    ''' info is loaded, switches to the license-only InstallLicense path.
    ''' </summary>
    Public IsRalsarex As Integer

    ''' <summary>
    ''' Size of the space-filled buffer handed to SHGetFolderPath in sApiGetFolderPath.
    ''' </summary>
    Private Const MAX_PATH As Short = 260
    Public Const CSIDL_APPDATA = &H1A   ' \Application Data
    Public Const CSIDL_COMMON_APPDATA = &H23   ' \All Users\Application Data
    ''' <summary>
    ''' ORed into a CSIDL value so SHGetFolderPath creates the folder when it does not exist yet.
    ''' </summary>
    Public Const CSIDL_FLAG_CREATE = &H8000     ' force folder creation in SHGetFolderPath()
    Public Const SHGFP_TYPE_CURRENT As Short = &H0
    Public Const S_OK As Short = &H0
    ''' <summary>
    ''' Progress window used by InitializeParams and nearly every step; it is not created in this
    ''' module, so it must be assigned before RunUpdater starts.
    ''' </summary>
    Public frmMsg As MsgForm
    Public frmListener As ListenerForm
    ''' <summary>
    ''' Holds the modal form currently shown (login or update selection) and is Nothing between
    ''' them.
    ''' </summary>
    Public frmActive As System.Windows.Forms.Form
    Public RunType As eRunType
    ''' <summary>
    ''' NoPrompt makes RunUpdater show the selection form without waiting and run the preselected
    ''' updates at once; the second command-line field is parsed straight into it.
    ''' </summary>
    Private ForceUpdate As eForceUpdate
    ''' <summary>
    ''' -1 when the command line asked for run type 4; SetStatus then marks every entry except index
    ''' 0 as available, and the RunUpdater loop stops after one pass.
    ''' </summary>
    Public ForceDefUpdate As Integer
    ''' <summary>
    ''' -1 for run type 8, so the RunUpdater loop stops after its first pass.
    ''' </summary>
    Public AutoCloseUpdater As Integer
    ''' <summary>
    ''' -1 when the fifth command-line field is negative, else 0.
    ''' </summary>
    Public DoNotCloseARM As Integer
    ''' <summary>
    ''' Loops over ComponentInfo cover indexes 0 to NumProgramKeys + NumKeys - 1; the append
    ''' routines increment NumKeys and write at that index without resizing, so the array must
    ''' already have room before they run.
    ''' </summary>
    Public NumProgramKeys As Integer
    Public NumKeys As Integer
    Public ComponentInfo() As ComponentInfoType
    ''' <summary>
    ''' Once-per-process guards so the AWS and Azure prerequisite checks run only before the first
    ''' descriptor of that type.
    ''' </summary>
    Public CheckedForAWS As Boolean
    Public CheckedForAzure As Boolean
    ''' <summary>
    ''' 0 when SQLite is usable, 1 when prerequisites are missing (SetStatus then blocks indexes 0
    ''' to 2), 2 when the registry says "Never"; set by CheckSqlite.
    ''' </summary>
    Public SQLiteMode As Integer
    ''' <summary>
    ''' Values arrive as the first command-line field; InitializeParams turns 4 and 8 into
    ''' CheckForUpdate plus flags, so code after it never sees those two values as the run type.
    ''' </summary>
    Public Enum eRunType
        DetectAndRepair = 0
        CheckForUpdate = 1
        ForceDefUpdate = 4
        UpdateACIT = 5
        InstallLicense = 6
        SetStatusInReg = 7
        UpdateAndClose = 8
    End Enum
    ''' <summary>
    ''' NoPrompt is -1, the integer form of True, so a command-line value of -1 skips the dialog and
    ''' 0 keeps it.
    ''' </summary>
    Public Enum eForceUpdate
        Prompt = 0
        NoPrompt = -1
    End Enum
    ''' <summary>
    ''' One row of the update table. CurrentVersion fields come from the registry, INI_* fields say
    ''' where and how to fetch the component's descriptor, Updt_* fields are parsed from that
    ''' descriptor, and the checkbox and label references are created by BuildFormTable and reused
    ''' by UpdateFormTable.
    ''' </summary>
    Public Structure ComponentInfoType
        Public Key As String
        Public KeyLocation As String
        Public CurrentVersion As String
        Public CurrentVersionDesc As String
        Public CurrentStatus As eStatusType
        Public SelectedCheckBox As CheckBox
        Public MaintEndDateLabel As Label
        Public StatusLabel As Label
        Public InstalledVersionLabel As Label
        Public INI_URL As String
        Public INI_UserName As String
        Public INI_Password As String
        Public INI_TYPE As String
        Public INI_betaSuffix As String
        Public INI As String
        Public Updt_Description As String
        Public Updt_Version As String
        Public Updt_VersionDesc As String
        Public Updt_Path As String
        Public Updt_Exe As String
        Public Updt_CommandLine As String
        Public Updt_Username As String
        Public Updt_Password As String
        Public Updt_Comment As String
        Public Updt_ExpectedSize As Integer
        ''' <summary>
        ''' OLE Automation serial day number of the maintenance end; 0 means no date and no column
        ''' entry, and eMaintEnd.Expired is a sentinel checked before any date comparison.
        ''' </summary>
        Public MaintEndDate As Integer
        Public AgreementText As String
        Public RequiredARMversion As String
        Public BackupFile As String
    End Structure
    ''' <summary>
    ''' DecodeStatus turns these into display text, with UpToDate shown as "Current Version"; only
    ''' UpdateAvailable makes SetStatus write NeedsUpdate "1".
    ''' </summary>
    Public Enum eStatusType
        UpToDate = 0
        UpdateAvailable = 1
        Updated = 2
        UpdateCannotBeAccessed = 3
        Upgraded = 4
        Expired = 5
    End Enum

    ''' <summary>
    ''' Main sequence: read parameters, check rights and the license database, find the serial,
    ''' collect components, loop over the selection dialog, then install or refresh license files
    ''' and end the process.
    ''' </summary>
    Public Sub RunUpdater()
        Dim bProceed As Boolean
        Dim ThisClient As ClientInfoType
        Dim sUserName As String = ""
        Dim sPassword As String = ""
        Dim InternetConnectionOK As Boolean
        Dim ATD_NumOpenQuotes As Integer
        Dim sSnippet As String
        ' Cleared before anything is shown so no stale form is taken as active.
        frmActive = Nothing
        Try
            bProceed = True
            InternetConnectionOK = True
            ' Must come first: it sets RunType, ForceUpdate, ARMversion, sProgDirs and the
            ' download folder that every later step reads, and it is what shows frmMsg.
            Call InitializeParams(sUserName, sPassword)
            frmMsg.UpdateMessage("Verifying internet connection...")
            If bProceed = True Then
                frmMsg.UpdateMessage("Verifying installation permissions...")
                ' A nonzero result means insufficient rights; the detail text returned in sSnippet
                ' is placed in the message, and the check and dialog steps are then skipped.
                If PermissionsCheck(sSnippet) <> 0 Then
                    MsgBoxWithLog("You do not have sufficient rights to install." & vbNewLine & vbNewLine & sSnippet & vbNewLine & vbNewLine & "Please re-run the Check for Updates with administrator rights.")
                    bProceed = False
                End If
            End If
            If bProceed Then
                Dim Connection_Ok As Boolean
                ' A return of 0 counts as connected; any other value blocks the update and license
                ' steps below.
                Connection_Ok = ConnectToARMClientsDB() = 0
                If Connection_Ok = False Then
                    MsgBoxWithLog("Unable to connect to the License Database.")
                    bProceed = False
                End If
            End If
            ' Runs whether or not the earlier checks passed, so a stale main executable can be
            ' replaced even when the rest is skipped.
            If IsRalsarex <> 0 Then UpdateARMexe()
            ' UpdateACIT runs only the step above; EndTheProgram stops the process and never
            ' returns here.
            If RunType = eRunType.UpdateACIT Then EndTheProgram()
            If bProceed Then
                ' CInt of a True comparison is -1, so OP is 0 for every run type except
                ' InstallLicense, and only OP = 0 tries the passed or temporary credentials before
                ' falling back to the login form.
                Call InitializeUserInfo(CInt(RunType = eRunType.InstallLicense), sUserName, sPassword)
                ' After user info is loaded, the license-only path is forced: no registry keys are
                ' appended and no dialog is shown.
                If IsRalsarex <> 0 Then RunType = eRunType.InstallLicense
                'Step 1: check for user with ARM full version and/or ARM-BCS version
                If SN <> 0 And SN <> 9999 Then
                    frmMsg.UpdateMessage("Checking for SN " & SN.ToString & " updates...")
                    ' The two Append calls that follow add entries after the current NumKeys, so
                    ' they must run after this step; the license path skips them.
                    Call SetUpdateKeysFromARMclientInfo(ThisClient)
                    If RunType <> eRunType.InstallLicense Then
                        frmMsg.UpdateMessage("Checking for registry updates...")
                        ' Configuration entries are appended before registry update keys; only
                        ' AppendUpdateKeysFromRegistry trims the array afterwards, so that order
                        ' keeps the added configuration entries inside the trimmed bound.
                        Call AppendConfigurationKeysFromRegistry(ThisClient)
                        Call AppendUpdateKeysFromRegistry(ThisClient)

                        ' Blanking the key hides row 2, since every later loop skips empty keys;
                        ' the bound test keeps index 2 from being read on an array with fewer than
                        ' three entries.
                        If ComponentInfo.GetUpperBound(0) > 1 Then
                            If ComponentInfo(2).Key = "HIDE" Then ComponentInfo(2).Key = ""
                        End If
                    End If
                Else
                    Call EndTheProgram()
                End If

                If RunType <> eRunType.InstallLicense Then
                    Dim SelectUpdatesFormLaunch As SelectUpdatesForm

                    SelectUpdatesFormLaunch = New SelectUpdatesForm
                    Call SelectUpdatesFormLaunch.SetVersionCaptions()
                    frmActive = SelectUpdatesFormLaunch
                    ' Serial shown in the title only for positive numbers.
                    If SN > 0 Then SelectUpdatesFormLaunch.Text = SelectUpdatesFormLaunch.Text & " (Serial Number = " & SN.ToString & ")"
                    ' The user-specific messages appear when the client has a message index or the
                    ' installed version is below 10.
                    If ThisClient.MsgIdx > 0 Or ARMversion < 10 Then Call DisplayUserSpecificMessages(SelectUpdatesFormLaunch, ThisClient)
                    If CompanyHasFixedARMversion(ThisClient.CompanyID) = False Then Call DisplayGeneralMessages(SelectUpdatesFormLaunch, ThisClient)

                    ' First pass downloads descriptors and builds the table; later passes run with
                    ' InternetConnectionOK False, so they only re-read registry versions, rerun
                    ' SetStatus and refresh the existing labels. ATD_NumOpenQuotes collects
                    ' footnote bits from BuildFormTable for AddFootnotes.
                    Do
                        Call ReadUpdateInfoFromRegistry()
                        If InternetConnectionOK = True Then
                            Call ReadUpdateInfoFromWebIni(SelectUpdatesFormLaunch)
                            Call SetStatus()
                            Call BuildFormTable(SelectUpdatesFormLaunch, ATD_NumOpenQuotes)
                            frmMsg.Hide()
                        Else
                            Call SetStatus()
                            Call UpdateFormTable(SelectUpdatesFormLaunch)
                            SelectUpdatesFormLaunch.cmdCancel.Text = "Close"
                        End If
                        ' NoPrompt shows the form without blocking and starts the preselected
                        ' updates with argument 0; otherwise the dialog waits and updates start
                        ' with argument 1 only if the user chose them.
                        If ForceUpdate = eForceUpdate.NoPrompt Then
                            SelectUpdatesFormLaunch.Show()
                            SelectUpdatesFormLaunch.RunSelectedUpdates(0)
                        Else
                            SelectUpdatesFormLaunch.EnableOkButton()
                            ' Client name and password ride on the renew button's Tag as
                            ' "name|password" for its handler.
                            SelectUpdatesFormLaunch.cmdRenew.Tag = ThisClient.Name & "|" & ThisClient.PassWord
                            SelectUpdatesFormLaunch.AddFootnotes(ATD_NumOpenQuotes)
                            SelectUpdatesFormLaunch.ShowDialog()
                            'Start the updates if option selected
                            If Len(SelectUpdatesFormLaunch.cmdCancel.Tag) Then
                                SelectUpdatesFormLaunch.RunSelectedUpdates(1)
                                bProceed = False 'RunUpdater will restart and loop from there.
                            End If
                        End If
                        ' Later passes become plain prompted checks, so a forced or
                        ' DetectAndRepair run acts only once.
                        InternetConnectionOK = False
                        RunType = eRunType.CheckForUpdate
                        ForceUpdate = eForceUpdate.Prompt
                        ' The loop repeats only while bProceed stays True, which needs a prompted
                        ' run, no update started and neither auto-close flag set.
                        If ForceDefUpdate Then 'N.B., for ForceDefUpdate The user will not be directly asked about any updates
                            bProceed = False 'Note that ARM will restart and first check for other updates
                        Else
                            If AutoCloseUpdater Then
                                bProceed = False
                            End If
                        End If
                    Loop Until bProceed = False
                End If
                ' Records the check date for both the dialog path and the license-only path.
                Call SetCheckForUpdatesDate()
            End If

            'Step 2: check for user with ARM MEK license
            If SN > 0 And SN <> 9999 And ARMversion > 0 Then
                ' When the installed major version is below the client's licensed Version, no
                ' license files are touched.
                If ARMversion < ThisClient.Version Then
                Else
                    Dim UpdtMsg As String = ""
                    ' License files are written only when this client is not already found in
                    ' them, and InstallA7l follows each write.
                    If FindThisClientInLicenseFiles(ThisClient) = False Then
                        frmMsg.UpdateMessage("Updating ARM License " & ThisClient.SerNum.ToString)
                        Call Pause(50)
                        Call WriteARMLicense(ThisClient)
                        UpdtMsg = "ARM Licence " & ThisClient.SerNum.ToString & " installed."
                        InstallA7l()
                    Else
                        UpdtMsg = "ARM license " & ThisClient.SerNum.ToString & " is up to date."
                    End If
                    ' For ACITver 2017 and a company under ACIT, ST licenses are removed;
                    ' otherwise the STbasicMask add-in bit decides between writing and deleting
                    ' them.
                    If ACITver = 2017 AndAlso CompanyIsUnderACIT(ThisClient.CompanyID) Then
                        Call DeleteSTLicenses(ThisClient)
                    Else
                        If ThisClient.AddIns And eAddIns.STbasicMask Then
                            If FindThisClientInSTLicenseFiles(ThisClient) = False Then
                                frmMsg.UpdateMessage("Updating ST License " & ThisClient.SerNum.ToString)
                                Call Pause(50)
                                Call WriteSTLicense(ThisClient)
                                UpdtMsg = UpdtMsg & System.Environment.NewLine & "ARM ST installed."
                                InstallA7l()
                            Else
                                UpdtMsg = UpdtMsg & System.Environment.NewLine & "ARM ST license is up to date."
                            End If
                        Else
                            Call DeleteSTLicenses(ThisClient)
                        End If
                        ' The summary is shown only on an InstallLicense run, so background checks
                        ' stay silent.
                        If RunType = eRunType.InstallLicense Then Call MsgBoxWithLog(UpdtMsg)
                        'Investigate deleting any license files that do not correspond to the ThisClient.SerNum
                        If ThisClient.CompanyID <> 1 Then
                            If ThisClient.SerNum <> 1021 Then
                                Call DeleteSerNumFromLicenseFiles(ThisClient) 'If a user has this special license, keep these files.
                            End If
                        End If
                    End If
                End If
            End If
            Call EndTheProgram()
        Catch
            Dim sErr As String
            sErr = "Error in RunUpdater due to " & Err.Number.ToString & vbNewLine & Err.Description
            Call MsgBoxWithLog(sErr)
            Call EndTheProgram()
        End Try
    End Sub

    ''' <summary>
    ''' OP = 0 tries credentials first; any other OP goes straight to the login form when SN is 0.
    ''' sUserName and sPassword are ByVal, so clearing them here does not affect the caller.
    ''' </summary>
    Public Sub InitializeUserInfo(ByVal OP As Integer, ByVal sUserName As String, ByVal sPassword As String)
        Dim i As Integer
        Dim ARMrunning As Integer
        Dim ValidationResult As Short
        Dim iDaysToEX As Short
        '------------------------------------------------------------
        'MODIFICATIONS FOR MULTIPLE VERSIONS of ARM RUNNING SIMUL-
        'TANEOUSLY REPLACED THE CODE BELOW WITH NEW CODE WHICH
        'DETERMINES THE ARM VERSION TO MATCH TO 'ARMsn.LIC TEMP FILE
        '------------------------------------------------------------
        If OP = 0 Then
            Try
                ' Both passes always run: pass 1 uses the credentials from the command line, pass
                ' 2 drops them and, only when the main application is running, reads credentials
                ' through TempLicFileMgr(2, ...). A valid pass 2 overwrites the SN set by pass 1.
                For i = 1 To 2
                    If i = 2 Then
                        sUserName = ""
                        sPassword = ""
                        ARMrunning = ARMisRunning()
                        If ARMrunning > 0 Then
                            Call TempLicFileMgr(2, sUserName, sPassword)
                        End If
                    End If
                    If Len(sUserName) > 0 And Len(sPassword) > 0 Then
                        ' DEMO/DEMO in any case sets SN 9999 and returns before the backup-path
                        ' setup; RunUpdater then ends the process.
                        If Trim(sUserName.ToUpper) = "DEMO" And Trim(sPassword.ToUpper) = "DEMO" Then
                            SN = 9999
                            Exit Sub
                        End If
                        Dim sStartDate As String = ""
                        Dim sSerNum As String = ""
                        Dim sCoName As String = ""
                        Dim sCatLevel As String = ""
                        Dim sMaintEnd As String = ""
                        Dim sExpirDate As String = ""
                        Dim iAtrLocal As Short = 0
                        ' A result of 0 means valid; the serial text goes through Val, so "1234"
                        ' gives 1234 and non-numeric text gives 0, which leads to the login form.
                        ValidationResult = iIsValidARMUserEX(sUserName, sPassword, Nothing, sStartDate, sSerNum, sCoName, sCatLevel, sMaintEnd, sExpirDate, iDaysToEX, iAtrLocal, 0)
                        If ValidationResult = 0 Then SN = Val(sSerNum)
                    End If
                Next
            Catch
                Dim sErr As String
                sErr = "Error in LoginSetSN due to " & Err.Number.ToString & vbNewLine & Err.Description
                Call MsgBoxWithLog(sErr)
                ' On error SN returns to 0, so the login form is shown next.
                SN = 0
            End Try
        End If
        ' The login form is modal; its result is read only through SN afterwards.
        If SN = 0 Then
            Dim frmLoginLaunch As New frmLogin
            frmActive = frmLoginLaunch
            frmLoginLaunch.ShowDialog()
            frmLoginLaunch.Dispose()
            frmActive = Nothing
        End If
        If SN > 0 Then
            Dim IniFile As String
            ' Per-serial settings file in the user folder sProgDirs(10), e.g. SN 1234 gives
            ' "ARM1234.ini", whose "Backup Path" becomes sProgDirs(14).
            IniFile = sProgDirs(10) & "ARM" & SN.ToString & ".ini"
            If My.Computer.FileSystem.FileExists(IniFile) = True Then
                sProgDirs(14) = sIniSetting(IniFile, "Path Settings", "Backup Path")
            End If
        End If
        ' Fallback backup folder "ARMBackup\" under the install folder sProgDirs(1) when no
        ' setting was found.
        If IsNullString(sProgDirs(14)) Then sProgDirs(14) = sProgDirs(1) & "ARMBackup\"
    End Sub
    ''' <summary>
    ''' Parses "RunType|ForceUpdate|user|password|DoNotClose" plus optional folder switches, shows
    ''' frmMsg, then loads proxy, version and path settings in the order the later steps need.
    ''' </summary>
    Public Sub InitializeParams(ByRef sUserName As String, ByRef sPassword As String)
        Dim RecordAppTitle As String
        Dim sParams As String
        Dim sParamArray() As String
        Dim Param_Separator As String
        Dim ParamCharArray() As Char
        Try
            ' The registry setting is read first so /UseTemp or /UseDefRoot on the command line
            ' can override it.
            Call ReadDownloadFolderSetting()
            sParams = Command()
            If Len(sParams) = 0 Then
                ' No arguments gives "1|0": a prompted CheckForUpdate.
                sParams = CStr(eRunType.CheckForUpdate) & "|" & CStr(eForceUpdate.Prompt)
            Else
                'TELVINO Support Interface passes the temp folder to be used, otherwise will use the ARM root folder
                If InStr(sParams, "/UseTemp") Then
                    DownloadFolder = 0
                    sParams = Trim(Replace(sParams, "/UseTemp", ""))
                Else
                    If InStr(sParams, "/UseDefRoot") Then
                        DownloadFolder = 1
                        sParams = Trim(Replace(sParams, "/UseDefRoot", ""))
                    End If
                End If
            End If
            Param_Separator = "|"
            ParamCharArray = Param_Separator.ToCharArray
            sParamArray = Nothing
            ' A limit of 5 means any further "|" stays inside the fifth field; e.g.
            ' "1|-1|user|pw|-1" gives CheckForUpdate, NoPrompt, the credentials, and DoNotCloseARM
            ' -1.
            sParamArray = sParams.Split(ParamCharArray, 5)

            ' Every field is optional and missing ones keep their current values; Val turns
            ' non-numeric text into 0, which is DetectAndRepair for the first field.
            If Not sParamArray.GetUpperBound(0) < 0 Then RunType = Val(sParamArray(0))
            If Not sParamArray.GetUpperBound(0) < 1 Then ForceUpdate = Val(sParamArray(1))
            If Not sParamArray.GetUpperBound(0) < 2 Then sUserName = sParamArray(2)
            If Not sParamArray.GetUpperBound(0) < 3 Then sPassword = sParamArray(3)
            ' CInt of True is -1, so any negative fifth field sets -1 and anything else 0.
            If Not sParamArray.GetUpperBound(0) < 4 Then DoNotCloseARM = CInt(Val(sParamArray(4)) < 0)
            ' Run type 4 becomes a CheckForUpdate with no prompt and the ForceDefUpdate flag set.
            If RunType = eRunType.ForceDefUpdate Then
                ForceUpdate = eForceUpdate.NoPrompt
                ForceDefUpdate = -1
                RunType = eRunType.CheckForUpdate
            End If
            ' Run type 8 becomes a CheckForUpdate with no prompt and AutoCloseUpdater set, so only
            ' one pass runs.
            If RunType = eRunType.UpdateAndClose Then 'Skip screen "click update and close" added for RSO
                ForceUpdate = eForceUpdate.NoPrompt
                RunType = eRunType.CheckForUpdate
                AutoCloseUpdater = -1
            End If

            If RunType = eRunType.DetectAndRepair Then
                RecordAppTitle = "ARM Detect and Repair"
            Else
                RecordAppTitle = "ARM Check for Updates"
            End If
            ' The window is shown before the registry reads so progress messages are visible from
            ' here on.
            frmMsg.Text = RecordAppTitle & " (" & My.Application.Info.Description & " version)"
            frmMsg.Show()
            ' Proxy settings load before any download; SetARMVersion must come before
            ' SetACITVersion and SetProgDirs, which both read ARMversion.
            Call ReadProxySettings()
            Call SetARMVersion()

            Call SetACITVersion()
            Call SetProgDirs(0)
            DeleteExpiredATD()
            ' Versions below 10, including 0 when nothing is installed, get the prerequisite
            ' installer.
            If ARMversion < 10 Then Call ARMupdtPre()
        Catch
            Dim sErr As String
            sErr = "Error in InitializeParams due to " & Err.Number.ToString & vbNewLine & Err.Description
            Call MsgBoxWithLog(sErr)
        End Try
    End Sub
    ''' <summary>
    ''' Reads the ARMversion registry value: "A" maps to 10 and other text goes through Val, e.g.
    ''' "9" gives 9; a failed lookup leaves the previous value.
    ''' </summary>
    Public Sub SetARMVersion()
        Dim sPath As String
        Dim sEntry As String
        Dim sBuf As String = ""
        Dim lRet As Integer
        '-----------------------------------------------------------
        'GET VERSION OF ARM
        '-----------------------------------------------------------
        sPath = "Software\Garredex Data Management\ARM"
        sEntry = "ARMversion"
        lRet = lGetRegistryString(HKEY_LOCAL_MACHINE, sPath, sEntry, sBuf)
        If lRet = 0 Then
            If sBuf = "A" Then
                ARMversion = 10
            Else
                ARMversion = Val(sBuf)
            End If
        End If
    End Sub

    ''' <summary>
    ''' OP = 0 resets the array to indexes 0 to 18 and resolves the definition root (18 and 17); any
    ''' OP then refreshes the install folder (1) and user settings folder (10) when ARMversion is
    ''' nonzero.
    ''' </summary>
    Public Sub SetProgDirs(ByVal OP As Integer)
        Dim sPath As String
        Dim sBuf As String = ""
        Dim sEntry As String
        If OP = 0 Then
            ReDim sProgDirs(18)
            sProgDirs(1) = ""
            sProgDirs(10) = ""
            sProgDirs(6) = ""
            sProgDirs(14) = ""
            sProgDirs(18) = ""
            sProgDirs(17) = ""
            sPath = "Software\Garredex Data Management\ARM"
            sEntry = "Definition Root Path"
            ' Definition root from the registry, normalized through sTrailingBackslash(1, ...);
            ' sGetTempPath appends "Temp\" directly to it.
            Call lGetRegistryString(HKEY_LOCAL_MACHINE, sPath, sEntry, sProgDirs(18))
            If Not IsNullString(sProgDirs(18)) Then
                sProgDirs(18) = sTrailingBackslash(1, sProgDirs(18).Trim)
            End If
            If IsNullString(sProgDirs(18)) Then
                ' Fallback is the common application data folder, created if needed, plus
                ' "\ARMdef\"; when the API fails the root stays empty.
                sProgDirs(18) = sApiGetFolderPath(0, CSIDL_COMMON_APPDATA Or CSIDL_FLAG_CREATE)
                If Len(sProgDirs(18)) Then
                    sProgDirs(18) = sProgDirs(18) & "\ARMdef\"
                End If
            End If
            ' Index 17 is index 18 passed through sTrailingBackslash with 0; callers join it with
            ' paths that begin with "\", such as "\ARM_Install\".
            sProgDirs(17) = sTrailingBackslash(0, sProgDirs(18).Trim)
        End If
        If ARMversion Then
            ' The version subkey comes from sARMversionPath, e.g. ARMversion 10 reads the "A"
            ' subkey.
            sPath = "Software\Garredex Data Management\ARM\" & sARMversionPath()
            sEntry = "Install Path"
            Call lGetRegistryString(HKEY_LOCAL_MACHINE, sPath, sEntry, sProgDirs(1))
            If Len(sProgDirs(1)) Then
                sProgDirs(1) = sTrailingBackslash(1, sProgDirs(1))
                sBuf = sApiGetFolderPath(0, CSIDL_APPDATA Or CSIDL_FLAG_CREATE)
                If Len(sBuf) Then
                    ' User settings folder under roaming application data, ending in the version
                    ' segment plus ".0\", e.g. "A.0\" for 10 and "9.0\" for 9; it is only set when
                    ' an install path was found.
                    sProgDirs(10) = sBuf & "\" & "Garredex Data Management\ARM\" & sARMversionPath() & ".0\"
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Replaces any previous copy in the temp folder, downloads the prerequisite installer and runs
    ''' it with a fixed argument, then deletes it; On Error Resume Next plus the existence check
    ''' mean a failed download simply skips the run.
    ''' </summary>
    Public Sub ARMupdtPre()
        On Error Resume Next
        Dim sTempFolder As String
        Dim sPreExe As String
        sTempFolder = sTrailingBackslash(1, System.IO.Path.GetTempPath)
        sPreExe = sTempFolder & "ARMupdtPre.exe"
        Call iDeleteFile(sPreExe)
        HttpDownload("https://files.vendor.example/ARMupdt/ARMupdtPre.exe", "", "", sPreExe, 0, "Installing ARM Prerequisite")
        If My.Computer.FileSystem.FileExists(sPreExe) = True Then
            Call ExecuteProcess(ProcessWindowStyle.Normal, sPreExe, "55000", True, True)
            Call iDeleteFile(sPreExe)
        End If
    End Sub

    ''' <summary>
    ''' Inverse of the mapping in SetARMVersion: 10 gives "A", any other value its decimal text,
    ''' e.g. 9 gives "9".
    ''' </summary>
    Public Function sARMversionPath() As String
        'NOTE: This code handles when version is 10, add special case if we switch to higher versions
        Dim sWork As String = ""
        If ARMversion = 10 Then
            sWork = "A"
        Else
            sWork = ARMversion.ToString
        End If
        sARMversionPath = sWork
    End Function

    ''' <summary>
    ''' Recomputed from ARMversion, so it must run after SetARMVersion.
    ''' </summary>
    Public Sub SetACITVersion()
        ACITver = 0
        If ARMversion >= 9 Then ACITver = 2017
    End Sub

    ''' <summary>
    ''' Returns 2 when the APN subkey has a Version, 1 when only the plain subkey has one, and 0
    ''' otherwise; APN is checked first, so both present gives 2.
    ''' </summary>
    Public Function IsBASFdef_or_APN() As Integer
        Dim sValue As String = ""
        Dim lRet As Integer
        IsBASFdef_or_APN = False
        lRet = lGetRegistryString(HKEY_LOCAL_MACHINE, "Software\Garredex Data Management\ARM\WebUpdt\RALLETEC_APN", "Version", sValue)
        If IsNullString(sValue) = False Then
            IsBASFdef_or_APN = 2
        Else
            lRet = lGetRegistryString(HKEY_LOCAL_MACHINE, "Software\Garredex Data Management\ARM\WebUpdt\RALLETEC", "Version", sValue)
            If IsNullString(sValue) = False Then
                IsBASFdef_or_APN = 1
            End If
        End If
    End Function

    ''' <summary>
    ''' Appends registry-listed update components not already in ComponentInfo, removes two
    ''' component entries for clients without the ScoutBCS add-in, then trims the array to NumKeys.
    ''' </summary>
    Public Sub AppendUpdateKeysFromRegistry(ByRef ThisClient As ClientInfoType)
        Try
            Dim i As Integer
            Dim j As Integer
            Dim NumKeysRegistered As Integer
            Dim sValue As String = ""
            Dim sPath As String
            Dim NumUpdates As Integer

            ' Snapshot of the count before this call; the duplicate search below looks only at
            ' entries that existed then.
            NumKeysRegistered = NumKeys
            sPath = "Software\Garredex Data Management\ARM\WebUpdt"
            Call lGetRegistryString(HKEY_LOCAL_MACHINE, sPath, "NumUpdates", sValue)
            ' A missing NumUpdates gives Val of "" = 0, so the loop does not run.
            NumUpdates = Val(sValue)
            For i = 1 To NumUpdates
                frmMsg.UpdateMessage("Checking for updates (" & Format(i, "") & ")...")
                ' Values are named Update1 to UpdateN; a lookup result of 0 means the value was
                ' read.
                If lGetRegistryString(HKEY_LOCAL_MACHINE, sPath, "Update" & Format(i, ""), sValue) = 0 Then
                    ' Every name in this chain is recognized and never appended; only the two
                    ' BCScoop names act, by removing their registry entries when the client lacks
                    ' the ScoutBCS bit.
                    If String.Compare(sValue, "DASoasis", True) = 0 Then
                        'The SOASIS module and dictionaries update as one set and are obsolete
                    ElseIf String.Compare(sValue, "DASoasisDict", True) = 0 Then
                    ElseIf String.Compare(sValue, "BCScoop", True) = 0 Then
                        If (ThisClient.AddIns And eAddIns.ScoutBCS) = 0 Then
                            ' Both the UpdateN value and the component's own subkey are removed,
                            ' so later runs no longer list it.
                            Call DeleteHKLMRegistryString(sPath, "Update" & Format(i, ""))
                            Call DeleteHKLMRegistryKey(sPath & "\" & sValue)
                        End If
                    ElseIf String.Compare(sValue, "BCScoopDict", True) = 0 Then
                        If (ThisClient.AddIns And eAddIns.ScoutBCS) = 0 Then
                            Call DeleteHKLMRegistryString(sPath, "Update" & Format(i, ""))
                            Call DeleteHKLMRegistryKey(sPath & "\" & sValue)
                        End If
                    ElseIf String.Compare(sValue, "SCCcoop", True) = 0 Then
                    ElseIf String.Compare(sValue, "SCCcoopDict", True) = 0 Then
                    ElseIf String.Compare(sValue, "FISdef", True) = 0 Then
                    ElseIf String.Compare(sValue, "RALLETEC", True) = 0 Then
                    ElseIf String.Compare(sValue, "RALLETEC_APN", True) = 0 Then

                    ElseIf String.Compare(sValue, "ATD_FEM", True) = 0 Then
                    ElseIf String.Compare(sValue, "ATD_SC", True) = 0 Then
                    Else
                        ' Case-insensitive match; when nothing matches, the For loop leaves j at
                        ' NumKeysRegistered + 1, which is what the test below relies on.
                        For j = 1 To NumKeysRegistered
                            If String.Compare(ComponentInfo(j).Key, sValue, True) = 0 Then
                                Exit For
                            End If
                        Next
                        If j > NumKeysRegistered Then
                            NumKeys = NumKeys + 1
                            ' New entries go at index NumKeys after the increment, with
                            ' KeyLocation set to the WebUpdt path so later reads find their
                            ' subkey.
                            ComponentInfo(NumKeys).Key = sValue
                            ComponentInfo(NumKeys).KeyLocation = sPath
                        End If
                    End If
                End If
            Next
            ' Shrinks or grows the array so its upper bound is exactly NumKeys, keeping existing
            ' entries.
            ReDim Preserve ComponentInfo(NumKeys)
        Catch
            Dim sErr As String
            sErr = "Error in AppendUpdateKeysFromRegistry due to " & Err.Number.ToString & vbNewLine & Err.Description
            Call MsgBoxWithLog(sErr)
        End Try
    End Sub
    ''' <summary>
    ''' OP of -1 processes every entry; any other value processes only that index.
    ''' </summary>
    Public Sub ReadUpdateInfoFromRegistry(Optional ByVal OP As Integer = -1)
        Dim i As Integer
        Dim FirstItem As Integer
        Dim LastItem As Integer
        If OP > -1 Then
            FirstItem = OP
            LastItem = OP
        Else
            FirstItem = 0
            LastItem = NumProgramKeys + NumKeys - 1
        End If
        Try
            For i = FirstItem To LastItem
                If Not IsNullString(ComponentInfo(i).Key) Then
                    frmMsg.UpdateMessage("Processing updates (" & ComponentInfo(i).Key & ")...")
                    ' Each component's data sits in a subkey named after it, e.g.
                    ' "...\WebUpdt\DictC6".
                    Dim nkey As String = ComponentInfo(i).KeyLocation & "\" & ComponentInfo(i).Key
                    Call lGetRegistryString(HKEY_LOCAL_MACHINE, nkey, "Version", ComponentInfo(i).CurrentVersion)
                    Call lGetRegistryString(HKEY_LOCAL_MACHINE, nkey, "VersionDesc", ComponentInfo(i).CurrentVersionDesc)
                    ' When there is no description, the raw version text is shown instead.
                    If IsNullString(ComponentInfo(i).CurrentVersionDesc) Then ComponentInfo(i).CurrentVersionDesc = ComponentInfo(i).CurrentVersion
                    ' Entries that already carry a descriptor URL, such as those from
                    ' AppendConfigurationKeysFromRegistry, keep their URL and credentials.
                    If IsNullString(ComponentInfo(i).INI_URL) Then
                        Call lGetRegistryString(HKEY_LOCAL_MACHINE, nkey, "SettingsURL", ComponentInfo(i).INI_URL)
                        Call lGetRegistryString(HKEY_LOCAL_MACHINE, nkey, "UserName", ComponentInfo(i).INI_UserName)
                        Call lGetRegistryString(HKEY_LOCAL_MACHINE, nkey, "Password", ComponentInfo(i).INI_Password)
                    End If
                    ' The stored password goes through VerifyPassword on every pass, so marker
                    ' values become real credentials before any download.
                    ComponentInfo(i).INI_Password = VerifyPassword(ComponentInfo(i).INI_UserName, ComponentInfo(i).INI_Password)
                End If
            Next 'i
        Catch
            Dim sErr As String
            sErr = "Error in ReadUpdateInfoFromRegistry due to " & Err.Number.ToString & vbNewLine & Err.Description
            Call MsgBoxWithLog(sErr)
        End Try
    End Sub
    ''' <summary>
    ''' For companies 1, 5 and above 13, adds background configuration entries (DictC6, and
    ''' BaseC4coop with DictC4) with their download locations preset, and sets UseMDB when any are
    ''' added.
    ''' </summary>
    Public Sub AppendConfigurationKeysFromRegistry(ByRef ThisClient As ClientInfoType)
        'New update capabilities added Dec 2023, including dictionaries and background configuration for TELVINO Support
        Dim sWork As String
        Try
            Dim sPath As String
            Dim iValue As Integer
            'N.B: None of the other addins will need updates by ARM itself
            sPath = "Software\Garredex Data Management\ARM\WebUpdt"
            'Note that none of these items will be listed in a dialog, but will be updated in the background

            'DICTIONARY
            If ThisClient.CompanyID = 1 Or ThisClient.CompanyID = 5 Or ThisClient.CompanyID > 13 Then
                ' A nonzero Config6 enables the dictionary; 0 or missing falls back to looking for
                ' C6_* files in sProgDirs(10), where CInt of True gives -1.
                Call lGetRegistryString(HKEY_LOCAL_MACHINE, sPath, "Config6", sWork)
                iValue = Val(sWork)
                If iValue = 0 Then 'Need to update based on existing files
                    Dim sDictFolder As String = sProgDirs(10)
                    Dim DictFolderInfo As New System.IO.DirectoryInfo(sDictFolder)
                    iValue = CInt(DictFolderInfo.GetFiles("C6_*.*").Length > 0)
                End If
                If iValue Then
                    NumKeys = NumKeys + 1
                    ' The entry is prefilled with version "0", the descriptor URL, Updt_Path and
                    ' Updt_Exe, so ReadUpdateInfoFromRegistry keeps the URL and
                    ' ReadUpdateInfoFromWebIni keeps the path fields; INI_TYPE "INI" selects the
                    ' plain HTTP branch.
                    ComponentInfo(NumKeys).Key = "DictC6"
                    ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
                    ComponentInfo(NumKeys).CurrentVersion = "0"
                    ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
                    ComponentInfo(NumKeys).INI_URL = "https://files.vendor.example/pp/C6/coop_dict/DictC6.txt"
                    ComponentInfo(NumKeys).Updt_Path = "https://files.vendor.example/pp/C6/coop_dict"
                    ComponentInfo(NumKeys).Updt_Exe = "ARMCodesC6.cab"
                    ComponentInfo(NumKeys).INI_TYPE = "INI"
                    Call lSetRegistryString(HKEY_LOCAL_MACHINE, "Software\Garredex Data Management\ARM", "UseMDB", "TRUE")
                End If
                '-------------------

                '-------------------
                'Checklists C4
                Call lGetRegistryString(HKEY_LOCAL_MACHINE, sPath, "Config4", sWork)
                ' Config4 has no file fallback; only a nonzero registry value adds its two
                ' entries.
                iValue = Val(sWork)
                If iValue Then
                    NumKeys = NumKeys + 1
                    ComponentInfo(NumKeys).Key = "BaseC4coop"
                    ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
                    ComponentInfo(NumKeys).CurrentVersion = "0"
                    ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
                    ComponentInfo(NumKeys).INI_URL = "https://files.vendor.example/pp/C4/ConfigUpdt/BaseC4coop.txt"
                    ComponentInfo(NumKeys).Updt_Path = "https://files.vendor.example/pp/C4/ConfigUpdt"
                    ComponentInfo(NumKeys).Updt_Exe = "BaseC4coop.cab"
                    ComponentInfo(NumKeys).INI_TYPE = "INI"

                    NumKeys = NumKeys + 1
                    ComponentInfo(NumKeys).Key = "DictC4"
                    ComponentInfo(NumKeys).KeyLocation = "Software\Garredex Data Management\ARM\WebUpdt"
                    ComponentInfo(NumKeys).CurrentVersion = "0"
                    ComponentInfo(NumKeys).CurrentVersionDesc = "Not installed"
                    ComponentInfo(NumKeys).INI_URL = "https://files.vendor.example/pp/C4/dictC4/ARMcodesC4.txt"
                    ComponentInfo(NumKeys).Updt_Path = "https://files.vendor.example/pp/C4/dictC4"
                    ComponentInfo(NumKeys).Updt_Exe = "ARMcodesC4.cab"
                    ComponentInfo(NumKeys).INI_TYPE = "INI"
                    Call lSetRegistryString(HKEY_LOCAL_MACHINE, "Software\Garredex Data Management\ARM", "UseMDB", "TRUE")
                End If
            End If
        Catch
            Dim sError As String
            sError = "Error in AppendConfigurationKeysFromRegistry due to " & Err.Number.ToString & vbNewLine & Err.Description
            Call WriteToDebugLog(sError)
        End Try
    End Sub

    ''' <summary>
    ''' For every non-empty entry, fetches its descriptor by INI_TYPE, then reads the update
    ''' version, path, credentials, comment, required version, backup file and size from the section
    ''' named after the key; failures mark the entry UpdateCannotBeAccessed with blank fields.
    ''' </summary>
    Public Sub ReadUpdateInfoFromWebIni(ByVal frmSelectUpdates As SelectUpdatesForm)
        Dim sTempFileName As String
        Dim j As Integer
        Dim nKeys As Integer = NumProgramKeys + NumKeys - 1
        'Step through keys and update from INI files
        For j = 0 To nKeys
            ' INI is cleared on each pass and set again only when a descriptor file was obtained.
            ComponentInfo(j).INI = ""
            If Not IsNullString(ComponentInfo(j).Key) Then
                frmMsg.UpdateMessage("Accessing updates (" & ComponentInfo(j).Key & ")...")
                If ComponentInfo(j).INI_TYPE = "AWS" Then
                    ' Remote name is Key plus the optional beta suffix plus ".ini", e.g. "ARMfull"
                    ' with "_beta" gives "ARMfull_beta.ini", saved locally as "ARMfull.ini" in
                    ' sGetTempPath.
                    sTempFileName = sGetTempPath() & ComponentInfo(j).Key.Trim & ".ini"
                    ' The SDK assemblies are fetched before the first AWScloud is created so they
                    ' are present when it loads.
                    If CheckedForAWS = False Then
                        Call CheckAWSprerequisites()
                        CheckedForAWS = True
                    End If
                    Dim AWS As AWScloud
                    AWS = New AWScloud(ComponentInfo(j).INI_UserName, ComponentInfo(j).INI_Password)
                    Dim remoteFile As String
                    remoteFile = ComponentInfo(j).Key.Trim
                    If Not IsNullString(ComponentInfo(j).INI_betaSuffix) Then
                        remoteFile = remoteFile & ComponentInfo(j).INI_betaSuffix.Trim
                    End If
                    remoteFile = remoteFile & ".ini"
                    Dim FileExists As Boolean
                    FileExists = AWS.DownloadFile(ComponentInfo(j).INI_URL, remoteFile, sTempFileName)
                    If FileExists = False OrElse My.Computer.FileSystem.FileExists(sTempFileName) = False Then
                        ComponentInfo(j).CurrentStatus = eStatusType.UpdateCannotBeAccessed
                    Else
                        ComponentInfo(j).INI = sTempFileName
                        ' For the ARMfull entry at index 0, a second descriptor "armupdtA.ini" is
                        ' also saved to the temp folder; its result is not checked here.
                        If j = 0 Then
                            If ComponentInfo(j).Key.Trim = "ARMfull" Then
                                remoteFile = "armupdtA.ini"
                                Dim sPatchIniFile As String = sGetTempPath() & "armupdtA.ini"
                                FileExists = AWS.DownloadFile(ComponentInfo(j).INI_URL, remoteFile, sPatchIniFile)
                            End If
                        End If
                    End If
                ElseIf ComponentInfo(j).INI_TYPE = "Azure_INI" Then
                    ' Azure downloads go through an external ARMazure.exe given
                    ' "url|remoteName|localPath"; success is judged only by whether the file
                    ' exists afterwards.
                    If CheckedForAzure = False Then
                        Call CheckAzurePrerequisites()
                        CheckedForAzure = True
                    End If
                    Dim remoteFileA As String
                    remoteFileA = ComponentInfo(j).Key.Trim
                    If Not IsNullString(ComponentInfo(j).INI_betaSuffix) Then
                        remoteFileA = remoteFileA & ComponentInfo(j).INI_betaSuffix.Trim
                    End If
                    remoteFileA = remoteFileA & ".txt"
                    Dim sFolder As String = sProgDirs(17) & "\ARM_Install\background\" & ComponentInfo(j).Key
                    If My.Computer.FileSystem.DirectoryExists(sFolder) = False Then
                        My.Computer.FileSystem.CreateDirectory(sFolder)
                    End If
                    sTempFileName = sFolder & "\" & remoteFileA
                    ' Removing the old file keeps a leftover copy from being mistaken for a fresh
                    ' download.
                    Call iDeleteFile(sTempFileName) 'Remove old temp file
                    Call ExecuteProcess(ProcessWindowStyle.Normal, sProgDirs(17) & "\ARM_Install\Azure\ARMazure.exe", ComponentInfo(j).INI_URL & "|" & remoteFileA & "|" & sTempFileName, True, False)
                    Call WriteToDebugLog("Downloaded from Azure?: " & sTempFileName)
                    If My.Computer.FileSystem.FileExists(sTempFileName) = False Then
                        ComponentInfo(j).CurrentStatus = eStatusType.UpdateCannotBeAccessed
                    Else
                        ComponentInfo(j).INI = sTempFileName
                    End If
                ElseIf ComponentInfo(j).INI_TYPE = "INI" Then
                    sTempFileName = sGetTempPath() & ComponentInfo(j).Key.Trim & ".ini"
                    ' Either a False download result or a missing file marks the entry
                    ' unavailable.
                    If CBool(HttpDownload(ComponentInfo(j).INI_URL, ComponentInfo(j).INI_UserName, ComponentInfo(j).INI_Password, sTempFileName, ComponentInfo(j).Updt_ExpectedSize, "")) = False OrElse My.Computer.FileSystem.FileExists(sTempFileName) = False Then
                        ComponentInfo(j).CurrentStatus = eStatusType.UpdateCannotBeAccessed
                    Else
                        ComponentInfo(j).INI = sTempFileName
                    End If
                ElseIf ComponentInfo(j).INI_TYPE = "L_INI" Then
                    ' L_INI treats INI_URL as a local file path and uses it in place.
                    sTempFileName = ComponentInfo(j).INI_URL
                    If My.Computer.FileSystem.FileExists(sTempFileName) = False Then
                        ComponentInfo(j).CurrentStatus = eStatusType.UpdateCannotBeAccessed
                    Else
                        ComponentInfo(j).INI = sTempFileName
                    End If
                Else
                    'HTTP type download
                    sTempFileName = System.IO.Path.GetTempFileName
                    Call iDeleteFile(sTempFileName)
                    If Not IsNullString(ComponentInfo(j).INI_URL) Then
                        Call HttpDownload(ComponentInfo(j).INI_URL, ComponentInfo(j).INI_UserName, ComponentInfo(j).INI_Password, sTempFileName, ComponentInfo(j).Updt_ExpectedSize, "")
                    End If
                    If My.Computer.FileSystem.FileExists(sTempFileName) = False Then ComponentInfo(j).CurrentStatus = eStatusType.UpdateCannotBeAccessed
                End If

                If ComponentInfo(j).CurrentStatus <> eStatusType.UpdateCannotBeAccessed Then
                    ' A descriptor counts as valid only if the section named after the key has a
                    ' Component value; an empty one marks the entry unavailable.
                    ComponentInfo(j).Updt_Description = sIniSetting(sTempFileName, ComponentInfo(j).Key, "Component")
                    If IsNullString(ComponentInfo(j).Updt_Description) Then ComponentInfo(j).CurrentStatus = eStatusType.UpdateCannotBeAccessed
                End If

                If ComponentInfo(j).CurrentStatus = eStatusType.UpdateCannotBeAccessed Then
                    'Add a blank component info for display purposes.
                    ComponentInfo(j).Updt_Description = ComponentInfo(j).Key
                    ComponentInfo(j).Updt_Version = ""
                    ComponentInfo(j).Updt_VersionDesc = ""
                    ComponentInfo(j).Updt_Path = ""
                    ComponentInfo(j).Updt_Exe = ""
                    ComponentInfo(j).Updt_CommandLine = ""
                    ComponentInfo(j).Updt_Username = ""
                    ComponentInfo(j).Updt_Password = ""
                    ComponentInfo(j).Updt_Comment = ""
                    ComponentInfo(j).RequiredARMversion = ""
                Else
                    Dim k_Key As String
                    k_Key = ComponentInfo(j).Key
                    ' For index 0, when the section named after the installed version has HasPatch
                    ' set, that section supplies version and path instead, and clearing Updt_Path
                    ' forces the path fields below to be read from it; e.g. installed "105.2"
                    ' reads section [105.2].
                    If j = 0 Then
                        If IsTrueOrYes(sIniSetting(sTempFileName, ComponentInfo(0).CurrentVersion, "HasPatch").Trim) Then
                            k_Key = ComponentInfo(0).CurrentVersion
                            ComponentInfo(j).Updt_Path = "" 'Reset load path for base versions
                        End If
                    End If
                    ComponentInfo(j).Updt_Version = sIniSetting(sTempFileName, k_Key, "Version").Trim
                    ComponentInfo(j).Updt_VersionDesc = sIniSetting(sTempFileName, k_Key, "VersionDescription").Trim
                    ' Path, exe, command line and credentials are read only when Updt_Path is
                    ' still empty, so preset entries keep theirs.
                    If IsNullString(ComponentInfo(j).Updt_Path) Then
                        ComponentInfo(j).Updt_Path = sIniSetting(sTempFileName, k_Key, "Path")
                        ComponentInfo(j).Updt_Exe = sIniSetting(sTempFileName, k_Key, "Exe")
                        ComponentInfo(j).Updt_CommandLine = sIniSetting(sTempFileName, k_Key, "CommandLine")
                        ComponentInfo(j).Updt_Username = sIniSetting(sTempFileName, k_Key, "UserName")
                        ComponentInfo(j).Updt_Password = sIniSetting(sTempFileName, k_Key, "Password")
                    End If
                    ComponentInfo(j).Updt_Comment = ""
                    ComponentInfo(j).Updt_Comment = sIniSetting(sTempFileName, k_Key, "Comment")
                    ComponentInfo(j).RequiredARMversion = sIniSetting(sTempFileName, k_Key, "ReqARMver")
                    ComponentInfo(j).BackupFile = sIniSetting(sTempFileName, k_Key, "BackupFile")
                    ' The download password from the descriptor also goes through VerifyPassword.
                    ComponentInfo(j).Updt_Password = VerifyPassword(ComponentInfo(j).Updt_Username, ComponentInfo(j).Updt_Password)
                    ' A missing Size gives 0, which is passed as the expected size to
                    ' HttpDownload.
                    ComponentInfo(j).Updt_ExpectedSize = Val(sIniSetting(sTempFileName, k_Key, "Size").Trim)
                End If
            End If
        Next j
    End Sub
    ''' <summary>
    ''' Adds one row per non-empty key, numbering rows without gaps, and stores the created controls
    ''' in ComponentInfo; ExpirationFootnotes is ORed with eATDfootnotes bits for the caller's
    ''' AddFootnotes.
    ''' </summary>
    Public Sub BuildFormTable(ByVal f As SelectUpdatesForm, ByRef ExpirationFootnotes As Integer)
        Try
            ' The header stays blank unless at least one entry has a maintenance date.
            f.lblhdgMaintEnd.Text = ""
            Dim IsStatusUpdateAvailable As Boolean
            Dim ShowDefault As Boolean
            Dim UpdtAllowed As Boolean

            Dim iRow As Integer
            Dim i As Integer
            Dim myLabel As Label
            Dim StatusStr As String
            Dim InstalledVersion As String
            iRow = 0
            For i = 0 To NumProgramKeys + NumKeys - 1
                If Not IsNullString(ComponentInfo(i).Key) Then
                    iRow = iRow + 1
                    IsStatusUpdateAvailable = ComponentInfo(i).CurrentStatus = eStatusType.UpdateAvailable
                    ' When row 1 is ARM8updt and index 0 is ARM9updt, row 1 is never bold or
                    ' preselected even if an update exists.
                    If i = 1 Then
                        If String.Compare(ComponentInfo(1).Key, "ARM8updt", True) = 0 Then
                            If String.Compare(ComponentInfo(0).Key, "ARM9updt", True) = 0 Then
                                IsStatusUpdateAvailable = False
                            End If
                        End If
                    End If
                    ' Unavailable and Upgraded entries pass False as the last argument of each
                    ' AddCheckBox and AddLabel call for the row.
                    UpdtAllowed = Not (ComponentInfo(i).CurrentStatus = eStatusType.UpdateCannotBeAccessed) And Not (ComponentInfo(i).CurrentStatus = eStatusType.Upgraded)

                    Dim sMaintEndCol As String = ""
                    Dim Bold As Integer
                    Dim Italic As Integer
                    ' CInt of True is -1, so Bold and Italic hold -1 or 0 and are turned back into
                    ' Booleans with CBool.
                    Bold = CInt(IsStatusUpdateAvailable)
                    Italic = 0
                    Dim NowSerialDate As Integer
                    If ComponentInfo(i).MaintEndDate <> 0 Then
                        ' Today as an integer serial day number, the unit used by MaintEndDate.
                        NowSerialDate = CInt(Today().ToOADate)
                        f.lblhdgMaintEnd.Text = "Expires On"
                        ' Index 0 shows its date; for companies other than 6 and 7, a date within
                        ' two months makes the row bold italic, and a date already past adds "
                        ' *Expired" and disallows the update, e.g. today's serial minus 1 is
                        ' expired and plus 30 is expiring.
                        If i = 0 Then
                            sMaintEndCol = Format(System.DateTime.FromOADate(ComponentInfo(i).MaintEndDate), "MMM d, yyyy")
                            If UserCompanyID <> 6 And UserCompanyID <> 7 Then
                                If ComponentInfo(i).MaintEndDate < DateAdd(DateInterval.Month, 2, Now).ToOADate Then
                                    Bold = -1
                                    Italic = -1
                                    If ComponentInfo(i).MaintEndDate < NowSerialDate Then
                                        ExpirationFootnotes = ExpirationFootnotes Or eATDfootnotes.ARM9expired
                                        sMaintEndCol = sMaintEndCol & " *Expired"
                                        UpdtAllowed = False
                                    Else
                                        ExpirationFootnotes = ExpirationFootnotes Or eATDfootnotes.ARM9expiration
                                        sMaintEndCol = sMaintEndCol & " *Expiring"
                                    End If
                                End If
                            End If
                        Else
                            If UserCompanyID <> 6 And UserCompanyID <> 7 Then
                                ' Other entries use the Expired sentinel for "**Expired" and
                                ' otherwise show the date, adding " **Expiring" within three
                                ' months; both set the Dictionaryexpired footnote bit.
                                If ComponentInfo(i).MaintEndDate = eMaintEnd.Expired Then
                                    sMaintEndCol = "**Expired"
                                    ExpirationFootnotes = ExpirationFootnotes Or eATDfootnotes.Dictionaryexpired
                                    Bold = -1
                                    Italic = -1
                                    UpdtAllowed = False
                                Else
                                    sMaintEndCol = Format(System.DateTime.FromOADate(ComponentInfo(i).MaintEndDate), "MMM d, yyyy")
                                    If ComponentInfo(i).MaintEndDate < DateAdd(DateInterval.Month, 3, Now).ToOADate Then
                                        sMaintEndCol = sMaintEndCol & " **Expiring"
                                        ExpirationFootnotes = ExpirationFootnotes Or eATDfootnotes.Dictionaryexpired
                                        Bold = -1
                                        Italic = -1
                                    End If
                                End If
                            End If
                        End If
                        ' The date label exists only for entries with a nonzero MaintEndDate.
                        ComponentInfo(i).MaintEndDateLabel = f.AddLabel(sMaintEndCol, kMaintEndDateCol, iRow, CBool(Bold), CBool(Italic), True)
                    End If

                    ShowDefault = IsStatusUpdateAvailable
                    ' A BCScoop row with an update available is not preselected when
                    ' IsSCOUTInstalled is True, and its comment is replaced with a warning.
                    If InStr(ComponentInfo(i).Key, "BCScoop", CompareMethod.Text) Then
                        If ComponentInfo(i).CurrentStatus = eStatusType.UpdateAvailable Then
                            If IsSCOUTInstalled() Then
                                ShowDefault = False
                                ComponentInfo(i).Updt_Comment = "Not recommended when SCOUT is installed.  Uninstall SCOUT before installing BCS ARM."
                            End If
                        End If
                    End If
                    ' The checkbox starts checked only when an update is available and nothing
                    ' above cleared ShowDefault.
                    ComponentInfo(i).SelectedCheckBox = f.AddCheckBox(ComponentInfo(i).Updt_Description.Trim(), CBool(ShowDefault), kSelectedCol, iRow, IsStatusUpdateAvailable, False, UpdtAllowed)
                    myLabel = f.AddLabel(ComponentInfo(i).Updt_Comment.Trim(), kCommentCol, iRow, IsStatusUpdateAvailable, False, UpdtAllowed)
                    StatusStr = DecodeStatus(ComponentInfo(i).CurrentStatus)
                    ComponentInfo(i).StatusLabel = f.AddLabel(StatusStr, kStatusCol, iRow, IsStatusUpdateAvailable, IsStatusUpdateAvailable, UpdtAllowed)
                    ' For index 0, a version longer than two characters whose first two form 10 is
                    ' shown without them, e.g. "105.2" shows "5.2"; "10" alone is shown as is.
                    If i = 0 Then
                        If ComponentInfo(i).CurrentVersion.Trim.Length > 2 Then
                            If Val(Mid(ComponentInfo(i).CurrentVersion.Trim, 1, 2)) = 10 Then
                                InstalledVersion = Mid(ComponentInfo(i).CurrentVersion.Trim, 3)
                            Else
                                InstalledVersion = ComponentInfo(i).CurrentVersion.Trim
                            End If
                        Else
                            InstalledVersion = ComponentInfo(i).CurrentVersion.Trim
                        End If

                    Else
                        InstalledVersion = ComponentInfo(i).CurrentVersion.Trim
                    End If
                    ' Status and version labels are kept in ComponentInfo so UpdateFormTable can
                    ' change their text in place.
                    ComponentInfo(i).InstalledVersionLabel = f.AddLabel(InstalledVersion, kCurrentVerCol, iRow, IsStatusUpdateAvailable, False, UpdtAllowed)

                    Call f.AddLabel(ComponentInfo(i).Updt_VersionDesc.Trim(), kUpdateVerCol, iRow, IsStatusUpdateAvailable, False, UpdtAllowed)
                End If
            Next i
            'Clear last row
            iRow = iRow + 1
            ' An extra blank label after the last row, followed by SetRowStyle for the whole
            ' table.
            Call f.AddLabel(" ", kCommentCol, iRow, False, False, True)
            f.SetRowStyle()
        Catch
            Dim sError As String
            sError = "Error in BuildFormTable due to " & Err.Number.ToString & vbNewLine & Err.Description
            Call MsgBoxWithLog(sError)
        End Try
    End Sub
    ''' <summary>
    ''' Refreshes status, installed version and checkbox state of the rows made by BuildFormTable,
    ''' so it needs that method to have run for the same entries first.
    ''' </summary>
    Public Sub UpdateFormTable(ByVal f As SelectUpdatesForm)
        Dim i As Integer
        Dim InstalledVersionStr As String
        Dim yUpdtStatus As Boolean
        Try
            For i = 0 To NumProgramKeys + NumKeys - 1
                If Not IsNullString(ComponentInfo(i).Key) Then
                    yUpdtStatus = False
                    ComponentInfo(i).StatusLabel.Text = DecodeStatus(ComponentInfo(i).CurrentStatus)
                    If i = 0 Then
                        If ComponentInfo(i).CurrentVersion.Trim.Length > 2 Then
                            If Val(Mid(ComponentInfo(i).CurrentVersion.Trim, 1, 2)) = 10 Then
                                InstalledVersionStr = Mid(ComponentInfo(i).CurrentVersion.Trim, 3)
                            Else
                                InstalledVersionStr = ComponentInfo(i).CurrentVersion.Trim
                            End If
                        Else
                            InstalledVersionStr = ComponentInfo(i).CurrentVersion.Trim
                        End If
                    Else
                        InstalledVersionStr = ComponentInfo(i).CurrentVersion.Trim
                    End If
                    ComponentInfo(i).InstalledVersionLabel.Text = InstalledVersionStr
                    ' Same rule as BuildFormTable: row 1 ARM8updt is left unchecked when index 0
                    ' is ARM9updt; otherwise a row is checked only when an update is available.
                    If i = 1 Then
                        If String.Compare(ComponentInfo(1).Key, "ARM8updt", True) = 0 Then
                            If String.Compare(ComponentInfo(0).Key, "ARM9updt", True) = 0 Then
                                yUpdtStatus = False
                            Else
                                yUpdtStatus = ComponentInfo(i).CurrentStatus = eStatusType.UpdateAvailable
                            End If
                        Else
                            yUpdtStatus = ComponentInfo(i).CurrentStatus = eStatusType.UpdateAvailable
                        End If
                    Else
                        yUpdtStatus = ComponentInfo(i).CurrentStatus = eStatusType.UpdateAvailable
                    End If

                    ComponentInfo(i).SelectedCheckBox.Checked = yUpdtStatus
                End If
            Next i
        Catch
            Dim sError As String
            sError = "Error in UpdateFormTable due to " & Err.Number.ToString & vbNewLine & Err.Description
            Call MsgBoxWithLog(sError)
        End Try
    End Sub
    ''' <summary>
    ''' Classifies each entry by comparing registry and descriptor versions, then writes NeedsUpdate
    ''' "1" or "0" under the entry's subkey; OP picks one index or, at -1, all of them.
    ''' </summary>
    Public Sub SetStatus(Optional ByVal OP As Integer = -1)
        Dim i As Integer
        Dim FirstItem As Integer
        Dim LastItem As Integer
        If OP > -1 Then
            FirstItem = OP
            LastItem = OP
        Else
            FirstItem = 0
            LastItem = NumProgramKeys + NumKeys - 1
        End If
        Dim NeedsUpdate As String
        For i = FirstItem To LastItem
            ' While SQLite prerequisites are missing, indexes 0 to 2 are marked unavailable with
            ' an explanatory comment and jump straight to the registry write.
            If i < 3 Then
                If SQLiteMode = 1 Then
                    ComponentInfo(i).CurrentStatus = eStatusType.UpdateCannotBeAccessed
                    ComponentInfo(i).Updt_Comment = "Unable to install ARM 2020 until SQLite Prerequisites are installed"
                    GoTo UpdateNeedsUpdate
                End If

            End If
            ' The Expired sentinel takes precedence over every version comparison.
            If ComponentInfo(i).MaintEndDate = eMaintEnd.Expired Then
                ComponentInfo(i).CurrentStatus = eStatusType.Expired
            Else
                ' With ForceDefUpdate, every entry except index 0 is marked available without
                ' comparing versions; index 0 keeps its current status.
                If ForceDefUpdate Then
                    If i Then
                        ComponentInfo(i).CurrentStatus = eStatusType.UpdateAvailable
                    End If
                Else
                    ' Unavailable entries keep that status and only get their NeedsUpdate written.
                    If ComponentInfo(i).CurrentStatus = eStatusType.UpdateCannotBeAccessed Then GoTo UpdateNeedsUpdate
                    ' Entries with an empty key or Upgraded status are left unchanged.
                    If Not IsNullString(ComponentInfo(i).Key) And ComponentInfo(i).CurrentStatus <> eStatusType.Upgraded Then
                        ' No installed version, Nothing or empty, means the component is offered.
                        If ComponentInfo(i).CurrentVersion Is Nothing Then
                            ComponentInfo(i).CurrentStatus = eStatusType.UpdateAvailable
                        Else
                            If IsNullString(ComponentInfo(i).CurrentVersion) Then
                                ComponentInfo(i).CurrentStatus = eStatusType.UpdateAvailable
                            Else
                                ' When only recording status, versions containing "Beta" are never
                                ' flagged as needed.
                                If RunType = eRunType.SetStatusInReg Then
                                    If InStr(ComponentInfo(i).Updt_Version, "Beta", CompareMethod.Text) Then
                                        GoTo UpdateNeedsUpdate
                                    End If
                                End If
                                ' Same leading character and an update version that sorts after
                                ' the installed one by String.Compare gives UpdateAvailable, e.g.
                                ' "2020.3" against "2020.1".
                                If String.Compare(Mid(ComponentInfo(i).Updt_Version, 1, 1), Mid(ComponentInfo(i).CurrentVersion.Trim, 1, 1)) = 0 AndAlso String.Compare(ComponentInfo(i).Updt_Version, ComponentInfo(i).CurrentVersion.Trim) = 1 Then
                                    ComponentInfo(i).CurrentStatus = eStatusType.UpdateAvailable
                                ElseIf String.Compare(Mid(ComponentInfo(i).Updt_Version, 1, 1), CStr(Not (Mid(ComponentInfo(i).CurrentVersion.Trim, 1, 1) = 0))) <> 0 AndAlso Val(ComponentInfo(i).Updt_Version) > Val(ComponentInfo(i).CurrentVersion.Trim) Then
                                    ComponentInfo(i).CurrentStatus = eStatusType.UpdateAvailable
                                ElseIf ComponentInfo(i).CurrentStatus = eStatusType.UpdateAvailable Then
                                    ComponentInfo(i).CurrentStatus = eStatusType.Updated
                                End If
                            End If
                        End If
                    End If
                End If
            End If
' Every path ends here; only UpdateAvailable writes "1".
UpdateNeedsUpdate:
            If ComponentInfo(i).CurrentStatus = eStatusType.UpdateAvailable Then
                NeedsUpdate = "1"
            Else
                NeedsUpdate = "0"
            End If
            Call lSetRegistryString(HKEY_LOCAL_MACHINE, ComponentInfo(i).KeyLocation & "\" & ComponentInfo(i).Key, "NeedsUpdate", NeedsUpdate)
        Next
        ' DetectAndRepair forces the main component to reinstall without a prompt; SetStatusInReg
        ' ends the process once the flags are written.
        If RunType = eRunType.DetectAndRepair Then
            ComponentInfo(0).CurrentStatus = eStatusType.UpdateAvailable
            ForceUpdate = eForceUpdate.NoPrompt
        ElseIf RunType = eRunType.SetStatusInReg Then
            Call EndTheProgram()
        End If
    End Sub
    ''' <summary>
    ''' A password of "encrypted", in any case, is replaced by a stored value picked by the
    ''' lower-cased user name, and unknown names keep the marker; other passwords are passed through
    ''' except one alias that is also replaced.
    ''' </summary>
    Public Function VerifyPassword(ByVal sUsername As String, ByVal sPassword As String) As String
        If String.Compare(sPassword, "encrypted", True) = 0 Then
            Select Case LCase(sUsername)
                Case "gdmnorritor" : sPassword = "PASSWORD_PLACEHOLDER"
                Case "gdmbayer" : sPassword = "PASSWORD_PLACEHOLDER"
                Case "gdmdow" : sPassword = "PASSWORD_PLACEHOLDER"
                Case "gdmlanvolix" : sPassword = "PASSWORD_PLACEHOLDER"
                Case "gdmbasf" : sPassword = "PASSWORD_PLACEHOLDER"
                Case "gdmscc" : sPassword = "PASSWORD_PLACEHOLDER"
                Case "gdmftp" : sPassword = "PASSWORD_PLACEHOLDER"
                Case "gdmhttp" : sPassword = "PASSWORD_PLACEHOLDER"
                Case "gdmquarenex" : sPassword = "PASSWORD_PLACEHOLDER"
                Case "armdistrib" : sPassword = "PASSWORD_PLACEHOLDER"
            End Select
        Else
            Select Case sPassword
                Case "norritorAWS" : sPassword = "AWS_SECRET_KEY_PLACEHOLDER"
            End Select
        End If
        Return sPassword
    End Function
    ''' <summary>
    ''' Replaces one alias user name with a stored value; every other name is returned unchanged.
    ''' </summary>
    Public Function VerifyUserName(ByVal sUsername As String) As String
        Select Case sUsername
            Case "norritorAWS" : sUsername = "AWS_ACCESS_KEY_ID_PLACEHOLDER"
        End Select
        Return sUsername
    End Function

    ''' <summary>
    ''' True when any "ARM9-*.lic" file sits in the 8.0 settings folder under roaming application
    ''' data; Dir returns "" when none match, leaving the default False.
    ''' </summary>
    Public Function bHasARM8withARM9License() As Boolean
        Dim FolderName As String
        Dim LicFileEntry As String
        FolderName = sApiGetFolderPath(0, CSIDL_APPDATA Or CSIDL_FLAG_CREATE)
        If Len(FolderName) Then
            FolderName = FolderName & "\" & "Garredex Data Management\ARM\8.0"
            LicFileEntry = Dir(FolderName & "\" & "ARM9-*.lic")
            If Len(LicFileEntry) <> 0 Then
                bHasARM8withARM9License = True
            End If
        End If

    End Function
    ''' <summary>
    ''' Fills a MAX_PATH space buffer through SHGetFolderPath and, on S_OK, returns the text before
    ''' the first null character; any other result returns "".
    ''' </summary>
    Public Function sApiGetFolderPath(ByVal hwndOwner As Integer, ByVal CSIDL As Integer) As String
        Dim ret As Integer
        Dim sWork As String = ""
        Dim sPath As String
        sPath = Space$(MAX_PATH)
        ret = SHGetFolderPath(hwndOwner, CSIDL, 0, 0, sPath)
        If ret = S_OK Then
            sWork = Left(sPath, InStr(sPath, vbNullChar) - 1)
        End If
        sApiGetFolderPath = sWork
    End Function
    ''' <summary>
    ''' For app names ARM8updt, ARM9updt and ARMupdtA (registry segments "8", "9" and "A"), stores a
    ''' date number under UpdateInfo\LastUpdate through SaveSetting, which writes to the current
    ''' user's VB and VBA Program Settings registry area.
    ''' </summary>
    Public Sub SetCheckForUpdatesDate()
        Dim i As Integer
        Dim sAppName As String
        Dim sSection As String
        Dim sEntry As String
        Dim sBuf As String
        Dim lRet As Integer

        For i = 8 To 10
            If i < 10 Then
                sBuf = i.ToString
                sAppName = "ARM" & sBuf & "updt"
            Else
                sBuf = "A"
                sAppName = "ARMupdt" & sBuf
            End If
#If distrib <> 1 Then
            sSection = "Software\Garredex Data Management\ARM\" & sBuf & "\" & "WebUpdt"
            lRet = lGetRegistryString(HKEY_LOCAL_MACHINE, sSection, "Update0", sBuf)
            ' Unless distrib is 1 at compile time, only versions whose WebUpdt key has an Update0
            ' value are stamped, plus version 9 when ARMversion is 10.
            If lRet = 0 Or (i = 9 And ARMversion = 10) Then
#End If
            ' Stored value is today's serial day number minus 20000, written as text without
            ' leading spaces.
            Dim CheckForUpdatesDate As Integer = CInt(Int(Now.ToOADate) - 20000)
            sSection = "UpdateInfo"
            sEntry = "LastUpdate"
            SaveSetting(sAppName, sSection, sEntry, LTrim(Str(CheckForUpdatesDate)))
#If distrib <> 1 Then
            End If
#End If
        Next
    End Sub

    ''' <summary>
    ''' Closes the database connection if it is open, then ends the process; no code after a call to
    ''' this method in any caller runs.
    ''' </summary>
    Public Sub EndTheProgram()
        On Error Resume Next
        ' A nonzero State is treated as open; On Error Resume Next keeps a failing Close from
        ' stopping the exit.
        If ado_Conn Is Nothing = False Then
            If ado_Conn.State Then
                ado_Conn.Close()
            End If
        End If
        End
    End Sub

    ''' <summary>
    ''' Adds the client's own message when MsgIdx is nonzero, then either an update prompt for
    ''' version 9 installs when the license has the version 10 key, or the obsolete-version notice
    ''' and price-list links.
    ''' </summary>
    Public Sub DisplayUserSpecificMessages(ByVal frmSelectUpdates As SelectUpdatesForm, ByVal UserInfo As ClientInfoType)
        If UserInfo.MsgIdx Then
            Call frmSelectUpdates.AddAnnouncementLabel(4, sGetUserSpecificMessage(UserInfo), 5)
        End If
        If bHasARM10 Then ' User License has ARM 10 Key
            If ARMversion = 9 Then
                Call frmSelectUpdates.AddAnnouncementLabel(4, "Please update your ARM 9 installation today to use the current supported version.", 5)
            End If
        Else
            ' The obsolete-version links are shown for clients licensed below version 10 unless
            ' their message index is NoOCRforMEK.
            If UserInfo.Version < 10 And UserInfo.MsgIdx <> eMsgIdx.NoOCRforMEK Then
                Call frmSelectUpdates.AddAnnouncementLink(0, "ARM 9 and ST 8 are obsolete and unsupported after 31 December 2016. Upgrade now to receive support.", "https://www.vendor.example/ARM", 0)
                Call frmSelectUpdates.AddAnnouncementLink(0, "'Write to Us' to request price list.", "https://vendor.example/Support/Write%20to%20Us/#request", 5)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Downloads an announcement file, reads its Announcements section and adds a label or link for
    ''' each LABEL= or LINK= entry; other types are ignored. PositionAnnouncements runs even when
    ''' the download failed, so messages added earlier are still laid out.
    ''' </summary>
    Public Sub DisplayGeneralMessages(ByVal frmSelectUpdates As SelectUpdatesForm, ByVal UserInfo As ClientInfoType)
        Dim wd As String = sGetTempPath()
        Dim sFile As String = wd & "News.txt"
        Dim j As Short
        Dim sSplit() As String
        Dim iPosY As Integer
        Dim lRetCode As Short
        Dim Announcement(10) As String
        Dim iniAnnounce As String
        ' The old copy is removed so its existence after HttpDownload means a fresh download.
        Call iDeleteFile(sFile)
        Call HttpDownload("https://files.vendor.example/ARMupdt/News.txt", "", "", sFile, 0, "")
        If My.Computer.FileSystem.FileExists(sFile) Then 'Download successful
            iniAnnounce = "Announcements"
            lRetCode = iReadIniSection(iniAnnounce, Announcement, sFile)
            sSplit = Nothing
            For j = 1 To lRetCode
                ' Split at the first "=" only, so the value may contain further "=" characters;
                ' entries 1 to the returned count are used.
                sSplit = Announcement(j).Split({"="c}, 2)
                ' The vertical position is the Val of what sParseLine with 59 returns from the
                ' value; LINK entries call it again for the description and pass sSplit(1) as the
                ' link target.
                iPosY = Val(sParseLine(sSplit(1), 59))
                Select Case sSplit(0).Trim.ToUpper
                    Case "LABEL"
                        Call frmSelectUpdates.AddAnnouncementLabel(iPosY, sSplit(1), 5)
                    Case "LINK"
                        Dim Description As String
                        Description = sParseLine(sSplit(1), 59)
                        Call frmSelectUpdates.AddAnnouncementLink(iPosY, Description, sSplit(1), 5)
                End Select
            Next
        End If
        Call frmSelectUpdates.PositionAnnouncements()
    End Sub
    Public Function IsSCOUTInstalled() As Boolean
        Dim FilePath As String
        Dim lRet As Integer
        ' Reads the "fts" value of the Windows App Paths entry for scoutpde.exe and checks for
        ' ftsappl\scoutpde.exe under that folder.
        lRet = lGetRegistryString(HKEY_LOCAL_MACHINE, "Software\Microsoft\Windows\CurrentVersion\App Paths\scoutpde.exe", "fts", FilePath)
        If My.Computer.FileSystem.FileExists(sTrailingBackslash(1, FilePath.Trim) & "ftsappl\scoutpde.exe") = True Then
            IsSCOUTInstalled = True
        End If
    End Function
    ''' <summary>
    ''' Returns the 9.0 settings folder under roaming application data (the same CSIDL values as
    ''' CSIDL_APPDATA Or CSIDL_FLAG_CREATE), creating it when missing; "" when the base folder is
    ''' unknown or creation throws.
    ''' </summary>
    Public Function ARM9SettingsFolder() As String
        Dim sWork As String = ""
        Dim sSettingsFolder As String = sApiGetFolderPath(0, &H1A Or &H8000)
        If Len(sSettingsFolder) Then
            sSettingsFolder = sSettingsFolder & "\" & "Garredex Data Management\ARM\9.0"
            Try
                If My.Computer.FileSystem.DirectoryExists(sSettingsFolder) = True Then
                    sWork = sSettingsFolder
                Else
                    My.Computer.FileSystem.CreateDirectory(sSettingsFolder)
                    sWork = sSettingsFolder
                End If
            Catch ex As Exception

            End Try
        End If
        ARM9SettingsFolder = sWork
    End Function
    ''' <summary>
    ''' DownloadFolder 1 with a definition root gives "&lt;root&gt;Temp\", created on demand;
    ''' anything else gives the system temp folder with a trailing backslash. It reads
    ''' sProgDirs(18), so SetProgDirs must have run.
    ''' </summary>
    Public Function sGetTempPath() As String
        Dim sTempFolder As String
        If (DownloadFolder = 1) And Not (IsNullString(sProgDirs(18))) Then
            sTempFolder = sProgDirs(18) & "Temp\"
            If My.Computer.FileSystem.DirectoryExists(sTempFolder) = 0 Then
                My.Computer.FileSystem.CreateDirectory(sTempFolder)
            End If
        Else
            sTempFolder = sTrailingBackslash(1, System.IO.Path.GetTempPath)
        End If
        sGetTempPath = sTempFolder
    End Function
    ''' <summary>
    ''' Loads the proxy fields; when a proxy is enabled but its address is empty, the proxy is
    ''' switched off, the cleared settings are written back through SetProxySettings, and port and
    ''' credentials are not read.
    ''' </summary>
    Public Sub ReadProxySettings()
        Dim lRetcode As Integer
        Dim sBuf As String
        Dim sPath As String
        Dim sEntry As String
        sPath = "Software\Garredex Data Management\ARM"
        sEntry = "Use Proxy"
        lRetcode = lGetRegistryString(HKEY_LOCAL_MACHINE, sPath, sEntry, sBuf)
        ' Any nonzero numeric text enables the proxy; empty or non-numeric text gives 0 and
        ' disables it.
        UseProxyServer = Not (Val(sBuf) = 0)
        sEntry = "Proxy Address"
        lRetcode = lGetRegistryString(HKEY_LOCAL_MACHINE, sPath, sEntry, sBuf)
        ProxyServerAddress = sBuf.Trim
        If UseProxyServer Then
            If IsNullString(ProxyServerAddress) Then
                UseProxyServer = False
                ProxyServerPort = 0
                ProxyUsername = ""
                ProxyPassword = ""
                Call SetProxySettings()
                Exit Sub
            End If
        End If

        sEntry = "Proxy Port"
        lRetcode = lGetRegistryString(HKEY_LOCAL_MACHINE, sPath, sEntry, sBuf)
        ProxyServerPort = Val(sBuf.Trim)

        sEntry = "Proxy User"
        lRetcode = lGetRegistryString(HKEY_LOCAL_MACHINE, sPath, sEntry, sBuf)
        ProxyUsername = sBuf.Trim

        sEntry = "Proxy Pass"
        lRetcode = lGetRegistryString(HKEY_LOCAL_MACHINE, sPath, sEntry, sBuf)
        ProxyPassword = sBuf.Trim
    End Sub
    ''' <summary>
    ''' Writes the five proxy values to the same key and names that ReadProxySettings reads.
    ''' </summary>
    Public Sub SetProxySettings()
        Dim sPath As String
        Dim sEntry As String
        sPath = "Software\Garredex Data Management\ARM"
        sEntry = "Use Proxy"
        Call lSetRegistryString(HKEY_LOCAL_MACHINE, sPath, sEntry, Val(UseProxyServer).ToString)
        sEntry = "Proxy Address"
        Call lSetRegistryString(HKEY_LOCAL_MACHINE, sPath, sEntry, ProxyServerAddress)
        sEntry = "Proxy Port"
        Call lSetRegistryString(HKEY_LOCAL_MACHINE, sPath, sEntry, CStr(ProxyServerPort))
        sEntry = "Proxy User"
        Call lSetRegistryString(HKEY_LOCAL_MACHINE, sPath, sEntry, ProxyUsername)
        sEntry = "Proxy Pass"
        Call lSetRegistryString(HKEY_LOCAL_MACHINE, sPath, sEntry, ProxyPassword)
    End Sub
    ''' <summary>
    ''' Only a stored value equal to eFolders.ARMDef is taken; any other value leaves DownloadFolder
    ''' unchanged. Runs before the command-line switches, which can still override it.
    ''' </summary>
    Public Sub ReadDownloadFolderSetting()
        Dim lRetcode As Integer
        Dim sBuf As String = ""
        Dim sPath As String
        Dim sEntry As String
        sPath = "Software\Garredex Data Management\ARM"
        sEntry = "DownloadFolder"
        lRetcode = lGetRegistryString(HKEY_LOCAL_MACHINE, sPath, sEntry, sBuf)
        If Val(sBuf) = eFolders.ARMDef Then DownloadFolder = CInt(Val(sBuf))
    End Sub
    ''' <summary>
    ''' Writes the setting only when DownloadFolder equals eFolders.ARMDef; for any other value
    ''' nothing is written.
    ''' </summary>
    Public Sub SetDownloadFolderSetting()
        If DownloadFolder = eFolders.ARMDef Then
            Dim sPath As String
            Dim sEntry As String
            sPath = "Software\Garredex Data Management\ARM"
            sEntry = "DownloadFolder"
            Call lSetRegistryString(HKEY_LOCAL_MACHINE, sPath, sEntry, CStr(DownloadFolder))
        End If
    End Sub

    ''' <summary>
    ''' Shows the message only for serial number 2121.
    ''' </summary>
    Public Sub DisplayMessageForMEK(ByVal sMSg As String)
        If SN = 2121 Then 'MEK
            MsgBox(sMSg)
        End If
    End Sub
    ''' <summary>
    ''' Maps a status to its table text; UpToDate and any value without a case give "Current
    ''' Version".
    ''' </summary>
    Public Function DecodeStatus(ByVal Status As eStatusType) As String
        Select Case Status
            Case eStatusType.Updated : DecodeStatus = "Updated"
            Case eStatusType.UpdateAvailable : DecodeStatus = "Update Available"
            Case eStatusType.UpdateCannotBeAccessed : DecodeStatus = "Update is unavailable"
            Case eStatusType.Upgraded : DecodeStatus = "Upgraded to ARM 9"
            Case eStatusType.Expired : DecodeStatus = "Expired"
            Case Else : DecodeStatus = "Current Version"
        End Select
    End Function
    ''' <summary>
    ''' False for companies 2, 3, 8, 9 and 13, True for every other ID; RunUpdater uses it with
    ''' ACITver 2017 to remove ST licenses.
    ''' </summary>
    Private Function CompanyIsUnderACIT(ByVal CompanyID As Integer) As Boolean
        'Return false for special companies using an earlier ARM version
        CompanyIsUnderACIT = False
        Select Case CompanyID
            Case 2, 3, 8, 9, 13
            Case Else : CompanyIsUnderACIT = True
        End Select
    End Function
    ''' <summary>
    ''' True only when UserCompanyID is 2 or 3, in which case RunUpdater skips the general
    ''' announcements.
    ''' </summary>
    Private Function CompanyHasFixedARMversion(ByVal CompanyID As Integer) As Boolean
        'Return true for special companies using a prior ARM version
        CompanyHasFixedARMversion = False
        Select Case UserCompanyID
            Case 2, 3 : CompanyHasFixedARMversion = True
            Case Else
        End Select
    End Function
    ''' <summary>
    ''' For ARMversion 10 with a specific registry version stamp, replaces the main executable from
    ''' a downloaded cab when its last write is more than 270 days old, e.g. written on day D and
    ''' checked on D + 271 it is replaced, on D + 270 it is not.
    ''' </summary>
    Public Sub UpdateARMexe()
        Dim ARMver As String
        Dim ARMreg As Integer
        Dim ARMDate As Integer
        Dim TodayNum As Integer
        Dim ErrStr As String
        Try
            If ARMversion = 10 Then
                ARMreg = lGetRegistryString(HKEY_LOCAL_MACHINE, "Software\Garredex Data Management\ARM\A\WebUpdt\armupdtA", "Version", ARMver)
                If ARMreg = 0 Then
                    ' The first eight characters of the registered version must equal this exact
                    ' number; non-numeric text makes CInt throw and the Catch shows the error.
                    If CInt(Left(ARMver, 8)) = 13202206 Then 'newer version of key WebUpdt based. Replaces lookups based on file length.
                        ARMDate = ARMexeOADate()
                        TodayNum = CInt(Today.ToOADate)
                        If (TodayNum > ARMDate + 270) Then
                            'arm.exe is very old.
                            Call CloseRunningARMsessions()
                            Dim fn As String
                            fn = sTrailingBackslash(1, System.IO.Path.GetTempPath) & "ARM.cab"
                            Call iDeleteFile(fn)
                            Call HttpDownload("https://files.vendor.example/apatchA/ARM.cab", "", "", fn, 0, "")
                            If Not IsNullString(sProgDirs(1)) Then
                                Dim exitcode As Integer
                                Dim cmd_arg As String
                                ' expand.exe gets the quoted cab path and the quoted target
                                ' executable path in the install folder; nothing runs when the
                                ' install folder is unknown.
                                cmd_arg = Chr(34) & fn & Chr(34) & " " & Chr(34) & sProgDirs(1) & "ARM.exe" & Chr(34)
                                Call ExecCmd(exitcode, "expand.exe", cmd_arg)
                            End If
                        End If
                    End If
                End If
            End If
        Catch
            ErrStr = "Error in UpdateARMexe due to " & Err.Number.ToString & vbNewLine & Err.Description
            MsgBox(ErrStr)
        End Try
    End Sub
    ''' <summary>
    ''' Last write time of the main executable as an integer serial day number; On Error Resume Next
    ''' leaves 0 when it cannot be read.
    ''' </summary>
    Public Function ARMexeOADate() As Integer
        On Error Resume Next
        ARMexeOADate = CInt(File.GetLastWriteTime(sProgDirs(1) & "ARM.exe").ToOADate)
    End Function
    ''' <summary>
    ''' Downloads the two AWS SDK assemblies next to this program's executable when missing; called
    ''' before the first AWScloud so they can be loaded.
    ''' </summary>
    Public Sub CheckAWSprerequisites()
        Dim sLocalFileLocation As String
        sLocalFileLocation = sTrailingBackslash(1, Application.StartupPath) & "AWSSDK.Core.dll"
        If My.Computer.FileSystem.FileExists(sLocalFileLocation) = 0 Then
            HttpDownload("https://files.vendor.example/ARMupdt/AWSSDK.Core.dll", "", "", sLocalFileLocation, 0, "")
        End If
        sLocalFileLocation = sTrailingBackslash(1, Application.StartupPath) & "AWSSDK.S3.dll"
        If My.Computer.FileSystem.FileExists(sLocalFileLocation) = 0 Then
            HttpDownload("https://files.vendor.example/ARMupdt/AWSSDK.S3.dll", "", "", sLocalFileLocation, 0, "")
        End If
    End Sub
    ''' <summary>
    ''' When ARMAzure.exe is missing from the Azure folder under sProgDirs(17), downloads the
    ''' dependency installer and runs it with " /s"; the result is not checked, and the later
    ''' file-existence test decides success.
    ''' </summary>
    Public Sub CheckAzurePrerequisites()
        Dim AzureConsolefolder As String = sProgDirs(17) & "\ARM_Install\Azure\"
        If My.Computer.FileSystem.DirectoryExists(AzureConsolefolder) = False Then
            My.Computer.FileSystem.CreateDirectory(AzureConsolefolder)
        End If
        Dim sExe As String = AzureConsolefolder & "ARMAzure.exe"
        If My.Computer.FileSystem.FileExists(sExe) = 0 Then
            Call WriteToDebugLog("CheckAzurePrerequisites: File not found")
            Call HttpDownload("https://files.vendor.example/ARMupdt/ARMAzureDep.EXE", "", "", AzureConsolefolder & "ARMAzureDep.EXE", 0, "")
            Call WriteToDebugLog("CheckAzurePrerequisites: Download to " & AzureConsolefolder)
            Call ExecCmd(0, AzureConsolefolder & "ARMAzureDep.EXE", " /s")
            Call WriteToDebugLog("CheckAzurePrerequisites: Execute " & AzureConsolefolder & "ARMAzureDep.EXE")
        End If
    End Sub
    ''' <summary>
    ''' Sets SQLiteMode from the UseSQLite registry value: true or yes gives 0, "Never" gives 2, and
    ''' anything else probes and optionally installs the prerequisites, stores the outcome and sets
    ''' 1 on failure. In mode 0, an old local GDMovrVw.accdb is deleted.
    ''' </summary>
    Public Sub CheckSqlite(ByRef ThisClient As ClientInfoType)
        Dim sPath As String
        Dim sEntry As String
        Dim sBuf As String = ""
        Dim lRet As Integer
        SQLiteMode = 0
        sPath = "Software\Garredex Data Management\ARM"
        sEntry = "UseSQLite"
        lRet = lGetRegistryString(HKEY_LOCAL_MACHINE, sPath, sEntry, sBuf)
        If IsTrueOrYes(sBuf) Then
            SQLiteMode = 0 'ARM2015.0 or above is specified
        ElseIf String.Compare(sBuf, "Never", True) = 0 Then
            SQLiteMode = 2
        Else
            ' Company 4 with a matching company name, and companies 3 and 13, never try the
            ' automatic install and get their own message on failure; all others try it.
            Dim jaldetoSQLite As Boolean = (UserCompanyID = 4) AndAlso (InStr(ThisClient.Company, "Jaldeto", CompareMethod.Text) <> 0)
            Dim TryToInstall As Boolean = Not jaldetoSQLite AndAlso UserCompanyID <> 3 AndAlso UserCompanyID <> 13
            If IsSQLiteInstalled(TryToInstall) Then
                sBuf = "True"
            Else
                sBuf = "FALSE"
                If jaldetoSQLite Then
                    MsgBox("You cannot update to the newest ARM version because you do not have the new pre-requisites installed on your computer (requires admin rights).  Please contact the ARM lead in your company for direction to get the new pre-requisites.")
                Else
                    If (UserCompanyID = 3) Or (UserCompanyID = 13) Then
                        MsgBox("You cannot update to the latest ARM version because you do not have the prerequisites installed on your computer." & vbNewLine & vbNewLine & _
                            "ACTION REQUIRED: Please order and install the 207469.1 SQLite package via MyLink.", MsgBoxStyle.OkOnly, "Check for Updates")
                    End If
                End If
                SQLiteMode = 1
            End If
            ' "True" makes the next run take the fast path; "FALSE" matches neither true nor
            ' "Never", so the next run probes again.
            Call lSetRegistryString(HKEY_LOCAL_MACHINE, "Software\Garredex Data Management\ARM", "UseSQLite", sBuf)
        End If

        'New code ARM2020.2. Delete the local name changed gdmovrvw.accdb file
        If SQLiteMode = 0 Then
            If My.Computer.FileSystem.FileExists(sProgDirs(1) & "GDMovrVw.accdb") Then
                Call iDeleteFile(sProgDirs(1) & "GDMovrVw.accdb")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns True only when the SQLite ODBC driver DLL and the VC++ 11.0 runtime are both found,
    ''' installing each when missing and TryToInstall is set; ret is an Integer, so found values are
    ''' -1.
    ''' </summary>
    Public Function IsSQLiteInstalled(ByVal TryToInstall As Boolean) As Boolean
        Dim ret As Integer
        Dim VCRuntimeRet As Boolean
        Dim sSysDir As String
        Dim i As Integer
        Dim sRuntimeKey As String
        Dim sTempFolder As String
        Dim sVCRedistExe As String
        Dim sSQLiteExe As String
        Dim sURL As String
        Dim lRet As Integer
        Dim sRes As String
        VCRuntimeRet = False
        sSysDir = Environment.SystemDirectory
        ' On 64-bit Windows the 32-bit driver is looked for in SysWow64.
        If Environment.Is64BitOperatingSystem Then
            sSysDir = sSysDir & "\..\SysWow64"
        End If
        ret = My.Computer.FileSystem.FileExists(sSysDir & "\" & "sqlite3odbc" & ".dll")
        If ret = 0 Then
            If TryToInstall Then
                On Error Resume Next
                sTempFolder = sTrailingBackslash(1, System.IO.Path.GetTempPath)
                sURL = "https://files.vendor.example/SQLite/SQLite3ODBC.exe"
                ' Windows version 6.1 gets a different installer download.
                If Environment.OSVersion.Version.Major = 6 Then
                    If Environment.OSVersion.Version.Minor = 1 Then
                        sURL = "https://files.vendor.example/SQLite/sqliteodbc_full.exe"
                    End If
                End If
                sSQLiteExe = sTempFolder & "SQLite3ODBC.exe"
                Call iDeleteFile(sSQLiteExe)
                Call HttpDownload(sURL, "", "", sSQLiteExe, 0, "Installing ARM Prerequisite:SQLite")
                If My.Computer.FileSystem.FileExists(sSQLiteExe) Then
                    Dim sSrq As String = "Check for Updates - Security Confirmation"
                    Dim MsgTxt As String = "Updating to ARM 2020.1 or newer requires the installation of SQLite System Files. This may require elevated privileges to complete.  If prompted by the Windows UAC, please allow the process to continue."
                    MsgBox(MsgTxt, vbOKOnly + vbInformation, sSrq)
                    ' Marks that the UAC notice was already shown, so the runtime step below skips
                    ' its own notice.
                    VCRuntimeRet = True
                    Call ExecuteProcess(ProcessWindowStyle.Normal, sSQLiteExe, "/s", True, True)
                    Call iDeleteFile(sSQLiteExe)
                End If
                ret = My.Computer.FileSystem.FileExists(sSysDir & "\" & "sqlite3odbc" & ".dll")
            End If
        End If
        If ret <> 0 Then
            ret = 0
            ' Only version 11 is checked: the runtime counts as present when Install under its
            ' RuntimeMinimum key equals 1.
            For i = 11 To 11
                sRuntimeKey = "SOFTWARE\Microsoft\DevDiv\vc\Servicing\" & i.ToString & ".0" & "\RuntimeMinimum"
                lRet = lGetRegistryString(HKEY_LOCAL_MACHINE, sRuntimeKey, "Install", sRes)
                If lRet = 0 Then
                    ' A True comparison stored in an Integer is -1, the value tested by the final
                    ' Return.
                    ret = Val(sRes) = 1
                    If ret Then
                        Exit For
                    End If
                End If
            Next
            If ret = 0 And TryToInstall Then
                On Error Resume Next
                If VCRuntimeRet = False Then
                    Dim sSrq As String = "Check for Updates - Security Confirmation"
                    Dim MsgTxt As String = "Updating to ARM 2020.1 or newer requires the installation of SQLite Dependency System Files. This may require elevated privileges to complete.  If prompted by the Windows UAC, please allow the process to continue."
                    MsgBox(MsgTxt, vbOKOnly + vbInformation, sSrq)
                End If

                sTempFolder = sTrailingBackslash(1, System.IO.Path.GetTempPath)
                sVCRedistExe = sTempFolder & "vcredist_2012(4)_x86.exe"
                Call iDeleteFile(sVCRedistExe)
                Call HttpDownload("https://files.vendor.example/SQLite/vcredist_2012(4)_x86.exe", "", "", sVCRedistExe, 0, "Installing ARM Prerequisite:VC++")
                If My.Computer.FileSystem.FileExists(sVCRedistExe) Then
                    Call ExecuteProcess(ProcessWindowStyle.Normal, sVCRedistExe, "", True, True)
                    Call iDeleteFile(sVCRedistExe)
                    sRuntimeKey = "SOFTWARE\Microsoft\DevDiv\vc\Servicing\11.0\RuntimeMinimum"
                    lRet = lGetRegistryString(HKEY_LOCAL_MACHINE, sRuntimeKey, "Install", sRes)
                    If lRet = 0 Then
                        ret = Val(sRes) = 1
                    End If
                End If
            End If
        End If
        ' True only when ret is -1, i.e. the driver was found and the runtime check passed.
        Return ret = -1
    End Function
    ''' <summary>
    ''' File length in bytes, or -1 when the file does not exist.
    ''' </summary>
    Public Function GetFileSize(ByVal FileName As String) As Long
        On Error Resume Next
        If My.Computer.FileSystem.FileExists(FileName) Then
            Dim fs As IO.FileInfo = New IO.FileInfo(FileName)
            GetFileSize = fs.Length
        Else
            GetFileSize = -1
        End If
    End Function
    Public Sub DeleteExpiredATD()

    End Sub
End Module
