Option Explicit On
''' <summary>
''' Checklist form that lists update components, runs the checked ones by downloading and executing
''' their installers, and shows footnotes and announcements.
''' </summary>
Public Class SelectUpdatesForm

    ''' <summary>
    ''' Y coordinate where the next announcement control goes inside fraAnnouncements. A value of 0
    ''' means nothing has been added yet, so the frame is still hidden and PositionAnnouncements
    ''' leaves the layout alone.
    ''' </summary>
    Dim AnnouncementPosition As Integer

    ''' <summary>
    ''' Puts a checkbox in the given cell of TableLayoutPanel1 and returns it. Any nonzero IsChecked
    ''' starts it checked, so VB True (-1) and 1 both work.
    ''' </summary>
    Function AddCheckBox(ByVal sText As String,
                      ByVal IsChecked As Integer,
                      ByVal Col As Integer,
                      ByVal Row As Integer,
                      ByVal IsBold As Boolean,
                      ByVal IsItalic As Boolean,
                      ByVal IsEnabled As Boolean) As CheckBox

        Dim c As New Windows.Forms.CheckBox

        c.Dock = DockStyle.Fill
        c.Checked = (IsChecked <> 0)
        c.Enabled = IsEnabled
        c.AutoSize = True
        c.Text = sText
        ' Italic also turns the text red. The style flags are added to the form's current font
        ' style rather than replacing it.
        If IsBold Or IsItalic Then
            Dim fs As FontStyle
            fs = Font.Style
            If IsBold Then
                fs = fs + FontStyle.Bold
            End If
            If IsItalic Then
                fs = fs + FontStyle.Italic
                c.ForeColor = Color.Red
            End If
            c.Font = New Font(Me.Font, fs)
        End If

        ' Each checkbox change re-evaluates whether cmdOK should be enabled, through
        ' EnableOkButton.
        AddHandler c.CheckedChanged, AddressOf CheckBoxCheckedChanged

        TableLayoutPanel1.Controls.Add(c, Col, Row)
        Return c
    End Function

    ''' <summary>
    ''' Puts an auto-sized label in the given cell, using the same bold and italic-red styling rules
    ''' as AddCheckBox. The padding gives 10 pixels on the right to separate it from the next
    ''' column.
    ''' </summary>
    Function AddLabel(ByVal sText As String,
                    ByVal Col As Integer,
                    ByVal Row As Integer,
                    ByVal IsBold As Boolean,
                    ByVal IsItalic As Boolean,
                    ByVal IsEnabled As Boolean) As Label

        Dim c As New Windows.Forms.Label

        c.AutoSize = True
        c.Padding = New Padding(5, 5, 10, 5)
        c.Text = sText
        c.Enabled = IsEnabled

        If IsBold Or IsItalic Then
            Dim fs As FontStyle
            fs = Font.Style
            If IsBold Then
                fs = fs + FontStyle.Bold
            End If
            If IsItalic Then
                fs = fs + FontStyle.Italic
                c.ForeColor = Color.Red
            End If
            c.Font = New Font(Me.Font, fs)
        End If

        TableLayoutPanel1.Controls.Add(c, Col, Row)

        Return c
    End Function


    ''' <summary>
    ''' Turns every row style that already exists in TableLayoutPanel1 to AutoSize, so rows grow to
    ''' fit their wrapped labels. Rows added after this call are not touched.
    ''' </summary>
    Sub SetRowStyle()

        For Each rs As System.Windows.Forms.RowStyle In TableLayoutPanel1.RowStyles
            rs.SizeType = SizeType.AutoSize
        Next

    End Sub



    ''' <summary>
    ''' OK passes op 0, which means the Selected column checkboxes decide which non-expired
    ''' components run.
    ''' </summary>
    Private Sub Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        RunSelectedUpdates(0)
    End Sub

    ''' <summary>
    ''' Walks the components in ComponentInfo order, deciding for each one whether to run it. It
    ''' then downloads and executes the installer, or installs from an INI, refreshes the status
    ''' from the registry, and updates that component's row. Rows are numbered from 1 and count only
    ''' entries with a non-empty Key, the same counting EnableOkButton uses. With a nonzero op, only
    ''' expired components are processed.
    ''' </summary>
    Sub RunSelectedUpdates(op As Int32)

        Dim cb As CheckBox
        Dim lblStatus As Label

        Dim RowNum As Int32
        Dim TempPath As String = sGetTempPath()
        Dim TempFile As String
        Dim UpdtFile As String

        Dim sInstallCommand As String = ""
        Dim DisplayDownloadPath As String
        Dim LastComponent As Int32
        Dim Ok As Boolean
        Dim DefaultDownloadFolder As Int32
        Dim SuccessfullyDownloaded As Boolean
        ' Used as an error code for the failure dialog rather than as a size: 1 means the file
        ' never arrived and 2 means it ran too briefly.
        Dim ExpectedFileSize As Int32
        Dim iARMversion As Integer
        Dim DoARMclientsMdb As Boolean

        ' Kept so the download folder can be restored after the retry loop or the failure message
        ' switches it. It is also compared at the end to decide whether to save the setting.
        DefaultDownloadFolder = DownloadFolder

        ' Computed before the loop, so a version change caused by updating component 0 does not
        ' alter this decision.
        DoARMclientsMdb = (ARMversion = 0)
        If (op = 0 And DoNotCloseARM = 0) Then
            CheckForRunningARMsessions()
        End If

        ' In DetectAndRepair mode the loop covers indices 0 through NumProgramKeys inclusive.
        ' Otherwise it covers every program and other key.
        If RunType = eRunType.DetectAndRepair Then
            LastComponent = NumProgramKeys
        Else
            LastComponent = (NumProgramKeys + NumKeys) - 1
        End If

        Ok = CheckPrerequisites()
        ' When ARM 10 is present and the first component's installer name contains "Upgrade", the
        ' user must accept the EULA dialog. Declining skips the entire update loop.
        If Ok AndAlso bHasARM10 Then
            If InStr(ComponentInfo(0).Updt_Exe, "Upgrade", CompareMethod.Text) Then
                Dim f As New frmEULA
                Dim ret As Integer = f.ShowDialog()
                Ok = (ret = DialogResult.OK)
                f.Dispose()
            End If
        End If

        If Ok Then
            For key = 0 To LastComponent
                If Len(ComponentInfo(key).Key) Then
                    iARMversion = ARMversion
                    Dim RunExecutable As Int32 = 0
                    ' Incremented for every keyed component, even those not run, so the row stays
                    ' aligned with the table.
                    RowNum = RowNum + 1
                    If Not ComponentInfo(key).CurrentStatus = eStatusType.Expired Then
                        If op = 0 Then
                            cb = TableLayoutPanel1.GetControlFromPosition(kSelectedCol, RowNum)
                            ' CInt(True) is -1 in VB, so a checked box gives RunExecutable -1. The
                            ' If below tests it as a truth value.
                            RunExecutable = CInt(cb.Checked)
                        End If
                    Else
                        ' Expired components run automatically unless their key contains "Dict" or
                        ' CurrentVersion is 0, blank (Val gives 0), or 99999.
                        If InStr(ComponentInfo(key).Key, "Dict", CompareMethod.Text) = 0 Then
                            If Val(ComponentInfo(key).CurrentVersion) <> 0 AndAlso Val(ComponentInfo(key).CurrentVersion) <> 99999.0 Then
                                RunExecutable = -1
                            End If
                        End If
                    End If
                    If (RunExecutable) Then
                        If OkToInstall(key, RowNum) Then
                            If ComponentInfo(key).CurrentStatus = eStatusType.Expired Then
                                ' Expired components download a "Disable_" variant of the
                                ' installer. They keep their row untouched, because no checkbox
                                ' was read for them.
                                UpdtFile = "Disable_" & ComponentInfo(key).Updt_Exe
                            Else
                                UpdtFile = ComponentInfo(key).Updt_Exe
                                cb.Checked = False
                                lblStatus = TableLayoutPanel1.GetControlFromPosition(kStatusCol, RowNum)
                                lblStatus.ForeColor = Color.Blue
                                lblStatus.Text = "Updating..."
                                Me.Refresh()
                            End If
                            ' INI-driven installs skip the HTTP download and timing checks. Their
                            ' success is whatever InstallFromINI reports.
                            If IsInstallFromIni(ComponentInfo(key).INI_TYPE) Then
                                SuccessfullyDownloaded = CBool(InstallFromINI(ComponentInfo(key)))
                                ReadUpdateInfoFromRegistry(key)
                                SetStatus(key)
                            Else
                                DisplayDownloadPath = DisplayPath(ComponentInfo(key).Updt_Path)
                                TempFile = TempPath + ComponentInfo(key).Updt_Exe
                                sInstallCommand = ""
                                If Not IsNullString(ComponentInfo(key).Updt_CommandLine) Then
                                    sInstallCommand = ComponentInfo(key).Updt_CommandLine
                                    ' The ":#CompanyID" placeholder in the configured command line
                                    ' is filled with the user's company ID.
                                    sInstallCommand = sInstallCommand.Replace(":#CompanyID", UserCompanyID)
                                End If

                                ' Starting from DownloadFolder + 1 gives two attempts when
                                ' DownloadFolder is 0 and a single attempt when it is 1. Any
                                ' successful pass exits early through Exit For.
                                For i = DownloadFolder + 1 To 2
                                    SuccessfullyDownloaded = True
                                    ExpectedFileSize = 0
                                    ' Clears any stale copy first, so FileExists below reflects
                                    ' only this download.
                                    iDeleteFile(TempFile)

                                    HttpDownload(
                    String.Concat(sTrailingBackslash(1, ComponentInfo(key).Updt_Path), UpdtFile),
                    ComponentInfo(key).Updt_Username,
                    ComponentInfo(key).Updt_Password,
                    TempFile,
                    ComponentInfo(key).Updt_ExpectedSize,
                    "Downloading " & DisplayDownloadPath & "/.../" & UpdtFile)

                                    If My.Computer.FileSystem.FileExists(TempFile) = False Then
                                        ARMValUp.WriteToDebugLog("Download Failed: " & TempFile)
                                        SuccessfullyDownloaded = False
                                        ExpectedFileSize = 1
                                    Else
                                        Dim StartTime As Date
                                        Dim EndTime As Date
                                        CreateBackUp(ComponentInfo(key).BackupFile)
                                        StartTime = Now()
                                        ' Runs the installer hidden, with "/NO_PROMPT " in front
                                        ' of the command line. The time around the call is
                                        ' measured for the check below.
                                        ExecuteProcess(ProcessWindowStyle.Hidden, TempFile,
                       String.Concat("/NO_PROMPT ", sInstallCommand), key, False)
                                        EndTime = Now()
                                        ReadUpdateInfoFromRegistry(key)
                                        SetStatus(key)
                                        ' If the registry does not show Updated and the run
                                        ' finished in under 5 seconds, the installer is treated as
                                        ' not executed (code 2). Example: a 3-second run of a
                                        ' non-Dict, non-ATD_ component counts as a failure. Keys
                                        ' containing "Dict" or "ATD_" are exempt from this timing
                                        ' test.
                                        If Not ComponentInfo(key).CurrentStatus = eStatusType.Updated Then
                                            If InStr(ComponentInfo(key).Key, "Dict", CompareMethod.Text) = 0 And InStr(ComponentInfo(key).Key, "ATD_", CompareMethod.Text) = 0 Then
                                                Dim span As TimeSpan = EndTime - StartTime
                                                If span.TotalSeconds < 5 Then
                                                    ARMValUp.WriteToDebugLog("File did not execute: " & ComponentInfo(key).Key)
                                                    SuccessfullyDownloaded = False
                                                    ExpectedFileSize = 2
                                                End If
                                            End If
                                        End If
                                    End If
                                    If SuccessfullyDownloaded = False Then
                                        iDeleteFile(TempFile)
                                        ' After a failed first pass, DownloadFolder switches to 1
                                        ' and the temp path is read again. The second pass then
                                        ' downloads into the folder that setting selects.
                                        If i = 1 Then
                                            DownloadFolder = 1
                                            TempPath = sGetTempPath()
                                            TempFile = TempPath + UpdtFile
                                        End If
                                    Else
                                        Exit For
                                    End If
                                Next
                                ' A delete that returns -1 is retried once after Pause(50).
                                If (iDeleteFile(TempFile) = -1) Then
                                    Pause(50)
                                    iDeleteFile(TempFile)
                                End If

                            End If

                            ' On failure of a non-expired component, the row shows "Unable to run
                            ' update" and a permissions dialog opens. The dialog's wording depends
                            ' on error code 1 or 2.
                            If Not SuccessfullyDownloaded Then
                                If Not (ComponentInfo(key).CurrentStatus = eStatusType.Expired) Then
                                    ComponentInfo(key).CurrentStatus = eStatusType.UpdateCannotBeAccessed
                                    lblStatus.ForeColor = Color.Blue
                                    lblStatus.Text = "Unable to run update"
                                    Me.Refresh()
                                    Dim frmNeed As frmNeedRights = New frmNeedRights()
                                    Dim sMsg As String
                                    If ExpectedFileSize = 1 Then
                                        frmNeed.Label3.Text = ComponentInfo(key).Key & " was not downloaded (Error Code 1)"
                                        sMsg = "Add permission to allow downloading executable installation files from :#1 to :#2 or :#3"
                                    Else
                                        frmNeed.Label3.Text = ComponentInfo(key).Key & " was not executed (Error Code 2)"
                                        sMsg = "Add permission to run installation files downloaded from :#1 to :#2 or :#3"
                                    End If

                                    sMsg = Replace(sMsg, ":#1", String.Concat(vbCrLf, Space(5), DisplayDownloadPath, vbCrLf))
                                    ' DownloadFolder is set to 0 and then 1 so that sGetTempPath
                                    ' yields both candidate folders for the message. It is
                                    ' restored to the starting value afterwards.
                                    DownloadFolder = 0
                                    sMsg = Replace(sMsg, ":#2", String.Concat(vbCrLf, Space(5), sTrailingBackslash(0, sGetTempPath()), vbCrLf))
                                    DownloadFolder = 1
                                    sMsg = Replace(sMsg, ":#3", String.Concat(vbCrLf, Space(5), sTrailingBackslash(0, sGetTempPath())))

                                    DownloadFolder = DefaultDownloadFolder
                                    TempPath = sGetTempPath()

                                    frmNeed.lblNeedPerm.Text = sMsg
                                    frmNeed.ShowDialog()
                                    frmNeed.Dispose()
                                    ' When component 0 fails, the loop ends and no later component
                                    ' is attempted.
                                    If key = 0 Then
                                        Exit For
                                    End If
                                End If
                            Else
                                ' After component 0 succeeds, the ARM version is re-read. If it
                                ' changed, component 0 is repointed at the armupdtA entries, and
                                ' key and RowNum are stepped back one. The For loop's increment
                                ' then processes index 0 and row 1 again with the box rechecked.
                                If key = 0 Then
                                    SetARMVersion()
                                    If ARMversion <> iARMversion Then
                                        SetProgDirs(1)
                                        ComponentInfo(0).Key = "armupdtA"
                                        If ComponentInfo(0).INI_TYPE = "AWS" Then
                                            ComponentInfo(0).INI = sGetTempPath() & "armupdtA.ini"
                                        Else
                                            ComponentInfo(0).KeyLocation = "Software\Garredex Data Management\ARM\A\WebUpdt"
                                            ComponentInfo(key).Updt_Exe = "Update.exe"
                                        End If
                                        key = key - 1
                                        RowNum = RowNum - 1
                                        cb.Checked = True
                                    End If
                                End If
                                ' key is -1 right after the step-back above, so the status label
                                ' is skipped for that pass.
                                If key >= 0 Then
                                    If Not (ComponentInfo(key).CurrentStatus = eStatusType.Expired) Then
                                        lblStatus.ForeColor = Color.Blue
                                        lblStatus.Text = "Update Initiated"
                                        Me.Refresh()
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Next
        End If
        ' Done after the loop regardless of Ok, whenever ARMversion was 0 on entry.
        If (DoARMclientsMdb) Then
            modACIT.DownloadARMclientsMdb()
        End If

        ' Saves the folder setting only when the retry loop switched folders.
        If (DownloadFolder <> DefaultDownloadFolder) Then
            SetDownloadFolderSetting()
        End If
        Me.Hide()

    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Tag "X" marks that the form was dismissed with Cancel. The OK path hides the form
        ' without setting it.
        cmdCancel.Tag = "X"
        Me.Hide()

    End Sub

    ' Mono's ShowDialog disables a form that was shown before (Detect and Repair shows this one twice): turn it back on.
    Private Sub SelectUpdatesForm_VisibleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If Me.Visible Then Me.Enabled = True
    End Sub

    ''' <summary>
    ''' cmdOK is enabled only while cmdCancel is enabled and at least one Selected checkbox is
    ''' checked. Rows are counted the same way as in RunSelectedUpdates, so each key maps to its
    ''' checkbox.
    ''' </summary>
    Sub EnableOkButton()

        Dim key As Int32
        Dim cb As CheckBox
        Dim row As Int32
        Dim EnableIt As Boolean

        If cmdCancel.Enabled = False Then
            EnableIt = False
        Else
            For key = 0 To (NumProgramKeys + NumKeys) - 1
                If Len(ComponentInfo(key).Key) Then
                    row = row + 1

                    cb = TableLayoutPanel1.GetControlFromPosition(kSelectedCol, row)
                    If cb.Checked Then
                        EnableIt = True
                    End If
                End If
            Next
        End If

        cmdOK.Enabled = EnableIt

    End Sub

    ''' <summary>
    ''' Builds lblMessage from the footnote bits in ExpirationFootnotes and from whether any
    ''' component has UpdateAvailable. The same bits also set the Renew, OK and Cancel buttons.
    ''' </summary>
    Sub AddFootnotes(ExpirationFootnotes As Int32)
        Dim ok As Boolean
        Dim k As Int32
        Dim msg As String
        'bits - 1 (value 1): VersionNotSupported - used for ARM client and Main program help
        '       2 (2): CustomizationsPreventInstallation
        '       4 (4): Add Yellow message to daily check and microupdate

        For k = 0 To NumProgramKeys + NumKeys - 1
            If Len(ComponentInfo(k).Key) Then
                If ComponentInfo(k).CurrentStatus = eStatusType.UpdateAvailable Then
                    ok = True
                    Exit For
                End If
            End If
        Next


        msg = ""
        If ExpirationFootnotes And (eATDfootnotes.ARM9expiration Or eATDfootnotes.ARM9expired) Then
            cmdRenew.Visible = True
            If ARMValUp.IsDemoSN(SN) Then
                msg = String.Concat(msg, "*Demonstration License cannot be renewed.  Select 'Order Form' button to order a Full license", vbCrLf)
                cmdRenew.Text = "Order Form"
                cmdRenew.Tag = "https://www.vendor-site.example/Sales/Ordering"
            Else
                msg = String.Concat(msg, "*Select the 'Request ARM Renewal' button to Request ARM Maintenance Renewal", vbCrLf)
            End If
        End If

        If ExpirationFootnotes And eATDfootnotes.Dictionaryexpired Then
            msg = String.Concat(msg, "**Request Customization renewal in ARM: Select Help, then Request Corporate ARM Customization", vbCrLf)
        End If

        ' An expired ARM9 disables OK outright, whether or not updates are available.
        If ExpirationFootnotes And eATDfootnotes.ARM9expired Then
            cmdOK.Enabled = False
            cmdCancel.Text = "Close"
        Else
            If ok Then
                msg = msg & "Updates are available. Select 'Install Updates' to run available updates."
            Else
                msg = msg & "All components are up to date."
                cmdCancel.Text = "Close"
            End If
        End If

        lblMessage.Text = msg
    End Sub


    Private Sub CheckBoxCheckedChanged(sender As Object, e As EventArgs)
        EnableOkButton()
    End Sub

    ''' <summary>
    ''' Appends the description and the formatted database date to the existing designer captions,
    ''' so each call adds them again.
    ''' </summary>
    Public Sub SetVersionCaptions()

        lblUtilVer.Text = lblUtilVer.Text & Space(1) & My.Application.Info.Description
        lblDBver.Text = lblDBver.Text & Space(1) & Format(DbDateStamp, "MMMM d, yyyy")

        Me.Icon = frmMsg.Icon

    End Sub

    Private Sub cmdPermissions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPermissions.Click
        SetPermissions()
    End Sub


    Private Sub btnOptions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOptions.Click
        Dim frmO As OptionsForm = New OptionsForm()
        frmO.ShowDialog()
        frmO.Dispose()
    End Sub

    ''' <summary>
    ''' The .NET and R checks run only when ARMversion is below 10. Both are always attempted, so a
    ''' failure in the first still lets the second install.
    ''' </summary>
    Function CheckPrerequisites() As Boolean

        Dim Ok As Boolean = True

        If ARMversion < 10 Then
            If Not CheckDotNet() Then
                Ok = False
            End If

            If Not CheckR() Then
                Ok = False
            End If
        End If

        Return Ok

    End Function

    ''' <summary>
    ''' Detects .NET 4.x through the Release value under the v4 Full setup key. If it is missing,
    ''' the installer is downloaded and run. Success is judged only by reading the registry value
    ''' again.
    ''' </summary>
    Function CheckDotNet() As Boolean
        Dim Ok As Boolean = True
        Dim StringValue As String = ""
        Dim Path As String
        Dim File As String

        lGetRegistryString(HKEY_LOCAL_MACHINE, "SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Full", "Release", StringValue)
        If IsNullString(StringValue) Then
            ' Errors during download or execution are ignored, so control always reaches the
            ' registry re-check below.
            On Error Resume Next
            Path = System.IO.Path.GetTempPath()
            Path = sTrailingBackslash(1, Path)
            File = Path + "dotNetFx45.exe"

            iDeleteFile(File)
            HttpDownload("https://files.vendor-site.example/DotNet/dotNetFx45.exe", "", "", File, 0, "Installing ARM Prerequisite: .NET 4.5")
            If My.Computer.FileSystem.FileExists(File) Then
                ExecuteProcess(ProcessWindowStyle.Normal, File, "55000", -1, True)
                iDeleteFile(File)
            End If

            lGetRegistryString(HKEY_LOCAL_MACHINE, "SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Full", "Release", StringValue)
            If IsNullString(StringValue) Then
                Ok = False
                ARMValUp.MsgBoxWithLog("Unable to install ARM prerequisite: .NET 4.5")
            End If
        End If

        Return Ok

    End Function

    ''' <summary>
    ''' Looks for R under the 64-bit key, then the 32-bit key. If neither exists, it downloads an
    ''' options file and the installer and runs the installer silently with that file. It then
    ''' repeats the same two-key lookup to decide success.
    ''' </summary>
    Function CheckR() As Boolean
        Dim Ok As Boolean = True
        Dim sVal As String = ""
        Dim Path As String
        Dim PathR As String
        Dim PathRexe As String

        lGetRegistryString(HKEY_LOCAL_MACHINE, "Software\R-core\R", "InstallPath", sVal)   'R 64-bit
        If IsNullString(sVal) Then
            lGetRegistryString(HKEY_LOCAL_MACHINE, "Software\R-core\R32", "InstallPath", sVal)   'R 32-bit (none available at this time)
        End If

        If IsNullString(sVal) Then
            On Error Resume Next


            Path = System.IO.Path.GetTempPath()
            Path = sTrailingBackslash(1, Path)
            PathRexe = Path + "Rexe.txt"
            PathR = Path + "R-win.exe"

            iDeleteFile(PathRexe)
            iDeleteFile(PathR)

            HttpDownload("https://files.vendor-site.example/R/Rexe.txt", "", "", PathRexe, 0, "Installing ARM Prerequisite: R")

            HttpDownload("https://files.vendor-site.example/R/R-win.exe", "", "", PathR, 55000, "Installing ARM Prerequisite: R")

            If My.Computer.FileSystem.FileExists(PathR) Then
                ' The downloaded Rexe.txt is passed to the installer as its /LOADINF answer file,
                ' wrapped in quotes in case the temp path has spaces.
                ExecuteProcess(ProcessWindowStyle.Normal, PathR, "/LOADINF=""" & PathRexe & """  /SILENT", -1, True)
                iDeleteFile(PathRexe)
                iDeleteFile(PathR)
            End If

            lGetRegistryString(HKEY_LOCAL_MACHINE, "Software\R-core\R", "InstallPath", sVal)   'R 64-bit
            If IsNullString(sVal) Then
                lGetRegistryString(HKEY_LOCAL_MACHINE, "Software\R-core\R32", "InstallPath", sVal)   'R 32-bit (none available at this time)
            End If

            If IsNullString(sVal) Then
                Ok = False
                ARMValUp.MsgBoxWithLog("Unable to install ARM Prerequisite: R")
            End If
        End If

        Return Ok

    End Function

    Function DisplayPath(ByVal ThisPath As String) As String

        Dim Temp As String
        Dim i As Int32
        Temp = ThisPath

        ThisPath = Replace(ThisPath, "\", "/")
        ' Without "://", InStr gives 0, so the search starts at position 8. For "//server/share"
        ' that finds the slash at 9 and returns "//server".
        i = InStr(Math.Max(8, InStr(ThisPath, "://") + 3), ThisPath, "/", CompareMethod.Text)
        If i Then
            Temp = Strings.Left(ThisPath, i - 1)
        End If

        DisplayPath = Temp

    End Function


    ''' <summary>
    ''' Returns -1 to allow the install and 0 to refuse it. InstallKey and TableRow are ByRef. On
    ''' refusal, if the next component's key equals this key plus "Dict" (case-insensitive, e.g. "X"
    ''' then "XDict"), both are advanced. The caller's loop then skips that companion row.
    ''' </summary>
    Function OkToInstall(ByRef InstallKey As Int32, ByRef TableRow As Int32) As Int32
        Dim TempPath As String
        Dim TempFile As String
        Dim f As frmEULA

        OkToInstall = -1
        If Not IsNullString(ComponentInfo(InstallKey).AgreementText) Then
            'bypass this agreement after successful installation on or after 7/9/2015
            If (IsNullString(ComponentInfo(InstallKey).CurrentVersion) OrElse Val(ComponentInfo(InstallKey).CurrentVersion) < 150709) Then
                OkToInstall = 0
                TempPath = sGetTempPath()
                TempFile = TempPath & ComponentInfo(InstallKey).AgreementText
                iDeleteFile(TempFile)

                HttpDownload(sTrailingBackslash(1,
                                                ComponentInfo(InstallKey).Updt_Path) &
                             ComponentInfo(InstallKey).AgreementText,
                             ComponentInfo(InstallKey).Updt_Username,
                             ComponentInfo(InstallKey).Updt_Password,
                             TempFile, 0, "")

                ' If the agreement file could not be downloaded, no dialog appears and the result
                ' stays 0.
                If My.Computer.FileSystem.FileExists(TempFile) Then
                    f = New frmEULA
                    f.lblHdg.Text = ComponentInfo(InstallKey).Updt_Description & " Agreement"
                    f.lblPleaseRead.Visible = False
                    f.rtf.LoadFile(TempFile)
                    f.chkAccept.Text = "I accept the terms of the " & ComponentInfo(InstallKey).Updt_Description & " Agreement"
                    If (f.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                        OkToInstall = -1
                    Else
                        If (InstallKey < ((NumProgramKeys + NumKeys) - 1)) Then
                            If (String.Compare(ComponentInfo(InstallKey).Key & "Dict", ComponentInfo(InstallKey + 1).Key, True) = 0) Then
                                InstallKey = InstallKey + 1
                                TableRow = TableRow + 1
                            End If
                        End If
                    End If
                    f.Dispose()
                End If
            End If
        End If

        Dim sVal As String
        If OkToInstall = -1 Then 'check version requirements
            If Not IsNullString(ComponentInfo(InstallKey).RequiredARMversion) Then
                ' The installed version's first 8 characters are compared numerically with
                ' RequiredARMversion. A missing registry value also refuses the install.
                If lGetRegistryString(HKEY_LOCAL_MACHINE, "Software\Garredex Data Management\ARM\A\WebUpdt\armupdtA", "Version", sVal) = 0 Then
                    If CInt(Strings.Left(sVal, 8)) < Val(ComponentInfo(InstallKey).RequiredARMversion) Then

                        OkToInstall = 0
                    End If
                Else
                    OkToInstall = 0
                End If

                If OkToInstall = 0 Then
                    ' The required version is shown as characters 3 to 6, a dot, then characters 7
                    ' and 8 as a number. Example: "12345607" displays as "3456.7".
                    Dim msg As String = ComponentInfo(InstallKey).Updt_Description & " Installation requires ARM " & Mid(ComponentInfo(InstallKey).RequiredARMversion, 3, 4) & "." & Format(Val(Mid(ComponentInfo(InstallKey).RequiredARMversion, 7, 2))) & " or newer." & vbCrLf & vbCrLf & "You must update ARM before you can run this installation."

                    MsgBox(msg, MsgBoxStyle.Critical, "Minimum ARM Version Requirement")

                    If (InstallKey < ((NumProgramKeys + NumKeys) - 1)) Then
                        If (String.Compare(ComponentInfo(InstallKey).Key & "Dict", ComponentInfo(InstallKey + 1).Key, True) = 0) Then
                            InstallKey = InstallKey + 1
                            TableRow = TableRow + 1
                        End If
                    End If
                End If

            End If
        End If
    End Function

    ''' <summary>
    ''' Adds a message label below the previous announcement. Flag bits: 1 bold, 2 italic, 4 red. An
    ''' empty Message adds nothing and leaves the frame as it was.
    ''' </summary>
    Public Sub AddAnnouncementLabel(Flags As Integer, Message As String, BottomPadding As Integer)

        If Len(Message) Then
            ' The first announcement shows the frame and starts 12 pixels down. Each label's
            ' Bottom becomes the next one's Top.
            If AnnouncementPosition = 0 Then
                AnnouncementPosition = 12
                fraAnnouncements.Visible = True
            End If
            Dim Label = New Windows.Forms.Label
            Label.AutoSize = True
            Label.Padding = New Padding(5, 5, 5, BottomPadding)
            Label.Text = Message
            Dim fs As FontStyle = Font.Style
            If (Flags And 1) Then
                fs = fs + FontStyle.Bold
            End If
            If (Flags And 2) Then
                fs = fs + FontStyle.Italic
            End If
            Label.Font = New Font(Font, fs)
            If (Flags And 4) Then
                Label.ForeColor = Color.Red
            End If
            Label.Top = AnnouncementPosition
            Label.Left = 3
            fraAnnouncements.Controls.Add(Label)
            AnnouncementPosition = Label.Bottom
        End If

    End Sub

    ''' <summary>
    ''' Same stacking and flag rules as AddAnnouncementLabel, but it adds a LinkLabel whose Tag
    ''' holds the URL opened by LinkClicked. There is no empty-message check.
    ''' </summary>
    Public Sub AddAnnouncementLink(Flags As Integer, Message As String, LinkURL As String, BottomPadding As Integer)

        If AnnouncementPosition = 0 Then
            AnnouncementPosition = 12
            fraAnnouncements.Visible = True
        End If
        Dim Label = New Windows.Forms.LinkLabel
        Label.AutoSize = True
        Label.Padding = New Padding(5, 5, 5, BottomPadding)
        Label.Text = Message
        Label.Tag = LinkURL
        AddHandler Label.LinkClicked, AddressOf LinkClicked
        Dim fs As FontStyle = Font.Style
        If (Flags And 1) Then
            fs = fs + FontStyle.Bold
        End If
        If (Flags And 2) Then
            fs = fs + FontStyle.Italic
        End If
        Label.Font = New Font(Font, fs)
        If (Flags And 4) Then
            Label.ForeColor = Color.Red
        End If
        Label.Top = AnnouncementPosition
        Label.Left = 3
        fraAnnouncements.Controls.Add(Label)
        AnnouncementPosition = Label.Bottom
    End Sub
    Private Sub LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs)
        On Error Resume Next
        ' Opens the clicked link's Tag through the shell. Errors are ignored, so a bad URL does
        ' nothing.
        Process.Start(sender.tag.ToString)
    End Sub

    ''' <summary>
    ''' Call after all announcements are added. It sizes the frame to the last bottom plus 6 (e.g.
    ''' 60 becomes 66) and moves TableLayoutPanel1 below it. The table's height then shrinks by the
    ''' frame's bottom.
    ''' </summary>
    Public Sub PositionAnnouncements()
        If AnnouncementPosition Then
            fraAnnouncements.Height = AnnouncementPosition + 6
            TableLayoutPanel1.Top = fraAnnouncements.Bottom
            With TableLayoutPanel1
                .Height -= fraAnnouncements.Bottom
            End With
        End If
    End Sub

    Private Sub cmdRenew_Click(sender As Object, e As EventArgs) Handles cmdRenew.Click
        On Error Resume Next
        If Strings.Left(cmdRenew.Tag.ToString, 8) = "https://" Then
            Process.Start(cmdRenew.Tag.ToString)
        Else
            Dim tempFile = sGetTempPath() & "ARMrenewUpd.exe"
            HttpDownload(
                        "https://files.vendor-site.example/ARMupdt/ARMrenewUpd.exe",
                        "", "",
                        tempFile, 0,
                        "Installing ARM Renewal Utility")
            Dim s As String = String.Concat(tempFile, " ", cmdRenew.Tag)
            Shell(s, AppWinStyle.NormalFocus)
            cmdCancel.Tag = "X"
            Me.Hide()
        End If
    End Sub

    ''' <summary>
    ''' If a .a7z archive for BackupFile exists in program directory 14, it is copied into a Backup
    ''' folder under program directory 1. The folder is created if needed. The copy gets a .zip name
    ''' with a Now().ToOADate suffix, so repeated backups get distinct names.
    ''' </summary>
    Sub CreateBackUp(BackupFile As String)
        'BackupFile = A7.ARMupdtInst.ini   'should work for any Download and BranchFile 
        If Not IsNullString(BackupFile) Then
            Dim FileBackup As String = sTrailingBackslash(1, sProgDirs(14)) & BackupFile & ".a7z"
            If My.Computer.FileSystem.FileExists(FileBackup) Then
                Dim Folder As String = sTrailingBackslash(1, sProgDirs(1)) & "Backup"
                If My.Computer.FileSystem.DirectoryExists(Folder) = False Then
                    My.Computer.FileSystem.CreateDirectory(Folder)
                End If
                My.Computer.FileSystem.CopyFile(FileBackup, Folder & "\" & BackupFile & "_" & Now().ToOADate.ToString & ".zip")
            End If
        End If
    End Sub

    Private Sub TableLayoutPanel2_Paint(sender As Object, e As PaintEventArgs) Handles TableLayoutPanel2.Paint

    End Sub
End Class
