Option Explicit On
Imports System.IO
Imports System.IO.Compression

Imports TELVINO.ARMupdtInst.modMain

Module modInstallFromINI
    
    Private m_IniFile As String
    Private m_CurSection As String
    '***********************************************************************************************************************
    Public Function IsInstallFromIni(t As String) As Boolean
        ' Returns True for the four install types AWS, INI, L_INI and Azure_INI, and False for
        ' anything else; for example "INI" gives Not(False) = True, while "HTTP" makes all three
        ' inequalities True and gives False.
        IsInstallFromIni = Not ((t <> "AWS") AndAlso (t <> "INI") AndAlso (t <> "L_INI")) OrElse (t = "Azure_INI")
    End Function
    '***********************************************************************************************************************
    Public Function InstallFromINI(ComponentInfo As modMain.ComponentInfoType) As Integer
        Dim bExeUsed As Boolean
        Dim cloud As AWScloud

        ' The user name and password passed in are only defaults; a non-empty UserName or Password
        ' under [Settings] in the INI replaces them before any action runs.
        Dim Key As String = ComponentInfo.Key
        Dim IniFile As String = ComponentInfo.INI
        Dim sUserName As String = ComponentInfo.INI_UserName
        Dim sPassword As String = ComponentInfo.INI_Password

        InstallFromINI = -1
        ' m_IniFile and m_CurSection are module state that every action routine reads, so both
        ' must be set before one of those routines is called.
        m_IniFile = IniFile
        Dim value As String
        value = sIniSetting(m_IniFile, "Settings", "UserName")
        If Not IsNullString(value) Then sUserName = value
        value = sIniSetting(m_IniFile, "Settings", "Password")
        If Not IsNullString(value) Then sPassword = value


        ' Val reads the leading digits and gives 0 for a missing or non-numeric setting, so the
        ' loop below then runs no actions; "3" runs Action1, Action2 and Action3.
        Dim NumActions As Integer = CInt(Val(sIniSetting(m_IniFile, "Settings", "NumActions")))
        Dim i As Integer

        For i = 1 To NumActions
            ' Each action routine reads its keys from the section named here, for example
            ' [Action2] on the second pass.
            m_CurSection = "Action" & i.ToString
            Dim ActionType As String = sIniSetting(m_IniFile, m_CurSection, "ActionType")

            ' An ActionType that matches no case is skipped. AWScopy and AWScopyExe use the
            ' connection made by an earlier AWSconnect action, so an AWSconnect section must come
            ' before them.
            Select Case ActionType
                Case "AWSconnect"
                    'initialize connection to cloud servers
                    If Not CheckedForAWS Then
                        CheckAWSprerequisites()
                        CheckedForAWS = True
                    End If
                    ' A later AWSconnect replaces this connection, so each AWS action uses the
                    ' most recent one.
                    cloud = New AWScloud(sUserName, sPassword)
                Case "AWScopy"
                    AWScopy(cloud)
                Case "AWScopyExe"
                    bExeUsed = True
                    AWScopyExe(cloud)
                Case "httpCopy"
                    HttpCopy(sUserName, sPassword)
                Case "httpCopyCab"
                    HttpCopyCab(ComponentInfo.Updt_Exe, ComponentInfo.Updt_Path, sUserName, sPassword)
                Case "AzureCopyCab"
                    AzureCopyCab(ComponentInfo.Key, ComponentInfo.Updt_Exe, ComponentInfo.Updt_Path)
                Case "FileCopy"
                    DoFileCopy()
                Case "FolderCopy"
                    DoFolderCopy()
                Case "FileDelete"
                    DoFileDelete()
            End Select
        Next

        ' The version is recorded only when no AWScopyExe action ran and a key is given. It is
        ' read from the INI section named by the key, trimmed, and written under that key's
        ' registry subkey.
        If Not bExeUsed Then
            If Not IsNullString(Key) Then
                Dim Version As String = sIniSetting(m_IniFile, Key, "Version").Trim
                lSetRegistryString(HKEY_LOCAL_MACHINE, "SOFTWARE\Garredex Data Management\ARM\WebUpdt\" & Key, "Version", Version)
            End If
        End If
        ' The cloud connection is closed only if an AWSconnect action created one.
        If cloud IsNot Nothing Then cloud.Close()
    End Function
    '***********************************************************************************************************************
    Public Function DoFileCopy() As Boolean
        Dim S As String = sIniSetting(m_IniFile, m_CurSection, "Source")
        Dim D As String = sIniSetting(m_IniFile, m_CurSection, "Dest")
        SubstituteReplaceableParams(D)
        Dim OW As String = sIniSetting(m_IniFile, m_CurSection, "Overwrite")

        Dim bCopy As Boolean = False
        ' A missing destination is always copied. "Never" copies nothing once the destination
        ' exists. "Always" copies when the two timestamps differ. "SameDate" copies when the
        ' source is not older; a source at 10:00 over a destination at 09:00 is copied. Any other
        ' value copies nothing.
        If Not File.Exists(D) Then
            bCopy = True
        ElseIf String.Compare(OW, "Never", True) = 0 Then
            bCopy = Not File.Exists(D)
        Else
            Dim SDate As Date = FileDateTime(S)
            Dim DDate As Date = FileDateTime(D)
            If String.Compare(OW, "Always", True) = 0 Then
                bCopy = (SDate <> DDate)
            ElseIf String.Compare(OW, "SameDate", True) = 0 Then
                bCopy = SDate >= DDate
            End If
        End If
        If bCopy Then File.Copy(S, D, True)
        DoFileCopy = True
    End Function
    '***********************************************************************************************************************
    Public Function DoFolderCopy() As Boolean
        Dim S As String = sIniSetting(m_IniFile, m_CurSection, "Source")
        Dim D As String = sIniSetting(m_IniFile, m_CurSection, "Dest")
        SubstituteReplaceableParams(D)
        Dim OW As String = sIniSetting(m_IniFile, m_CurSection, "Overwrite")

        Try
            ' Existing files are overwritten only when Overwrite is "Always", compared without
            ' regard to case. Otherwise a clash with an existing file makes CopyDirectory throw,
            ' which is reported as False.
            My.Computer.FileSystem.CopyDirectory(S, D, String.Compare(OW, "Always", True) = 0)
        Catch ex As Exception
            Return False
        End Try

        Return True
    End Function
    '***********************************************************************************************************************
    Public Function HttpCopy(UserName As String, Password As String) As Boolean
        ' The URL is built by joining Source and File directly, so Source must end with its own
        ' separator.
        Dim url As String = sIniSetting(m_IniFile, m_CurSection, "Source")
        Dim File As String = sIniSetting(m_IniFile, m_CurSection, "File")
        Dim Dest As String = sIniSetting(m_IniFile, m_CurSection, "Dest")
        SubstituteReplaceableParams(Dest)
        Dim OW As String = sIniSetting(m_IniFile, m_CurSection, "Overwrite")

        Dim bCopy As Boolean = True
        ' Only "Never" can skip the download, and only when the destination already exists; a
        ' skipped download leaves the result False.
        If String.Compare(OW, "Never", True) = 0 Then
            bCopy = Not System.IO.File.Exists(Dest)
        End If
        If bCopy Then
            HttpCopy = CBool(HttpDownload(url & File, UserName, Password, Dest, 0, "Installing " & File))
        End If
    End Function
    '***********************************************************************************************************************
    Public Function HttpCopyCab(CabName As String, SourceDir As String, UserName As String, Password As String
                                    ) As Integer
        Dim TargetDir As String = sProgDirs(DirID.TalnovioDataMgt) & "\ARM_Install"
        If Not My.Computer.FileSystem.DirectoryExists(TargetDir) Then
            My.Computer.FileSystem.CreateDirectory(TargetDir)
        End If


        Dim FromPath As String = TargetDir & "\" & CabName
        ' Deletes any cab left by an earlier run before the new one is downloaded.
        iDeleteFile(FromPath)

        ' Readme does not need to be supported in INI files. It is part of the Version file.
        HttpCopyCab = CInt(CBool(HttpDownload(SourceDir & "\" & CabName, UserName, Password, TargetDir & "\" & CabName, 0, "Installing " & CabName)))

        If HttpCopyCab Then

            Dim ToPath As String = TargetDir & "\CabFiles"
            ARMValUp.WriteToDebugLog("HttpCopyCab: Prepare")
            ' CabFiles is emptied first so that files from an earlier cab are not copied by
            ' mistake.
            If My.Computer.FileSystem.DirectoryExists(ToPath) Then
                DeleteAllFiles(ToPath)
            Else
                My.Computer.FileSystem.CreateDirectory(ToPath)
            End If

            ARMValUp.WriteToDebugLog("HttpCopyCab: Expand")
            Dim retval As Integer = 0
            ' Quoting both paths keeps paths with spaces intact. -R and -F:* ask expand.exe to
            ' extract every file in the cab.
            ExecCmd(retval, "expand.exe", """" & FromPath & """ -R -F:* """ & ToPath & """")

            ' Poll for a sec (well, 5 times) if the file named is discovered
            ARMValUp.WriteToDebugLog("HttpCopyCab: Verify")
            Dim NumFiles As Integer = CInt(Val(sIniSetting(m_IniFile, m_CurSection, "NumFiles")))
            Dim i As Integer
            Dim S As String
            ' For each listed file that is not there yet, Pause is called once, giving the
            ' expansion time to finish; a file still missing afterwards is not checked again.
            For i = 1 To NumFiles
                S = sIniSetting(m_IniFile, m_CurSection, "File" & i.ToString)
                If Not My.Computer.FileSystem.FileExists(ToPath & "\" & S) Then
                    Pause(5)
                End If
            Next i

            ARMValUp.WriteToDebugLog("HttpCopyCab: Copy")
            For i = 1 To NumFiles
                S = sIniSetting(m_IniFile, m_CurSection, "File" & i.ToString)
                Dim Dest As String = sIniSetting(m_IniFile, m_CurSection, "Dest" & i.ToString)
                SubstituteReplaceableParams(Dest)
                ' Each DestN is a folder, and each file keeps its name there. "PreserveExisting"
                ' leaves a file that already exists in place; any other value, including an empty
                ' one, overwrites it.
                Dim Overwrite As String = sIniSetting(m_IniFile, m_CurSection, "Overwrite" & i.ToString).Trim

                Dim bCopyFile As Boolean
                If String.Compare(Overwrite, "PreserveExisting", True) = 0 Then
                    bCopyFile = Not My.Computer.FileSystem.FileExists(Dest & "\" & S)
                Else
                    bCopyFile = True
                End If

                If bCopyFile Then
                    If Not My.Computer.FileSystem.DirectoryExists(Dest) Then
                        My.Computer.FileSystem.CreateDirectory(Dest)
                    End If
                    System.IO.File.Copy(ToPath & "\" & S, Dest & "\" & S, True)
                End If
            Next i

            ARMValUp.WriteToDebugLog("HttpCopyCab: Clean up")
            DeleteAllFiles(ToPath)
            iDeleteFile(FromPath)
        End If
    End Function
    '******************************************************************************************************
    Public Function DoFileDelete() As Integer
        DoFileDelete = -1
        Dim NumFiles As Integer = CInt(Val(sIniSetting(m_IniFile, m_CurSection, "NumFiles")))
        Dim i As Integer
        Dim FileName As String
        For i = 1 To NumFiles
            FileName = sIniSetting(m_IniFile, m_CurSection, "File" & i.ToString)
            SubstituteReplaceableParams(FileName)
            iDeleteFile(FileName)
        Next i
    End Function
    '******************************************************************************************************
    Private Function AWScopy(cloud As AWScloud) As Boolean
        Dim Bucket As String = sIniSetting(m_IniFile, m_CurSection, "Bucket")
        Dim Zip As String = sIniSetting(m_IniFile, m_CurSection, "Zip")
        ' The zip is downloaded into the temp folder under its own name before the one entry named
        ' by File is taken out of it.
        Dim ZipFile As String = sGetTempPath() & Zip
        Dim Exe As String = sIniSetting(m_IniFile, m_CurSection, "Exe")
        Dim ExeFile As String = sGetTempPath() & Exe
        Dim File As String = sIniSetting(m_IniFile, m_CurSection, "File")
        Dim Dest As String = sIniSetting(m_IniFile, m_CurSection, "Dest")
        SubstituteReplaceableParams(Dest)

        AWScopy = cloud.DownloadFile(Bucket, Zip, ZipFile)
        If AWScopy Then
            Using archive As ZipArchive = System.IO.Compression.ZipFile.Open(ZipFile, ZipArchiveMode.Read)
                ' ExtractToFile overwrites Dest, so Dest is the full path of the target file, not
                ' a folder.
                archive.GetEntry(File).ExtractToFile(Dest, True)
            End Using
        End If
    End Function
    '******************************************************************************************************
    Private Function AWScopyExe(cloud As AWScloud) As Boolean
        Dim Bucket As String = sIniSetting(m_IniFile, m_CurSection, "Bucket")
        Dim Exe As String = sIniSetting(m_IniFile, m_CurSection, "Exe")
        Dim ExeFile As String = sGetTempPath() & Exe
        Dim Dest As String = sIniSetting(m_IniFile, m_CurSection, "Dest")
        SubstituteReplaceableParams(Dest)
        
        ' The installer is downloaded into the temp folder and run with /NO_PROMPT and the company
        ' ID. When this action runs, the version is not written to the registry at the end of
        ' InstallFromINI.
        AWScopyExe = cloud.DownloadFile(Bucket, Exe, ExeFile)
        If AWScopyExe Then
            ExecCmd(1, ExeFile, "/NO_PROMPT /COMPANYID=" & UserCompanyID.ToString)
        End If
    End Function
    '******************************************************************************************************
    ' Is written for background ARMupdt processing, where each component exists in separate folder under 
    ' .\Talnovio Data Management\ARM_Install\Background
    Public Function AzureCopyCab(sKey As String, CabName As String, SourceDir As String)
        ' Each component key gets its own folder, so the working files of two components do not
        ' collide.
        Dim TargetDir As String = sProgDirs(DirID.TalnovioDataMgt) & "\ARM_Install\Background\" & sKey
        If Not My.Computer.FileSystem.DirectoryExists(TargetDir) Then
            My.Computer.FileSystem.CreateDirectory(TargetDir)
        End If

        Dim FromPath As String = TargetDir & "\" & CabName
        iDeleteFile(FromPath)


        ' Quoted as one argument, so that the backslashes of the destination reach the tool as they are.
        ExecuteProcess(ProcessWindowStyle.Normal, sProgDirs(DirID.TalnovioDataMgt) & "\ARM_Install\Azure\ARMazure.exe", Chr(34) & SourceDir & "|" & CabName & "|" & FromPath & Chr(34), -1, False)

        ' Success is judged only by whether the cab now exists at the target path, because the
        ' deletion above removed any older copy.
        Dim AzureDownloaded As Boolean = My.Computer.FileSystem.FileExists(FromPath)

        ARMValUp.WriteToDebugLog(AzureDownloaded.ToString & " Downloaded from Azure: " & FromPath)
       
        ' Unpack cab and get individual file from CabFiles
        If AzureDownloaded Then
            Dim ToPath As String = TargetDir & "\CabFiles"
            ARMValUp.WriteToDebugLog("AzureCopyCab: Prepare")
            If My.Computer.FileSystem.DirectoryExists(ToPath) Then
                DeleteAllFiles(ToPath)
            Else
                My.Computer.FileSystem.CreateDirectory(ToPath)
            End If

            ARMValUp.WriteToDebugLog("AzureCopyCab: Expand")
            Dim retval As Integer = 0
            ExecCmd(retval, "expand.exe", """" & FromPath & """ -R -F:* """ & ToPath & """")

            ' Poll for a sec (well, 5 times) if the file named is discovered
            ARMValUp.WriteToDebugLog("AzureCopyCab: Verify")
            Dim NumFiles As Integer = CInt(Val(sIniSetting(m_IniFile, m_CurSection, "NumFiles")))
            Dim i As Integer
            Dim S As String
            For i = 1 To NumFiles
                S = sIniSetting(m_IniFile, m_CurSection, "File" & i.ToString)
                If Not My.Computer.FileSystem.FileExists(ToPath & "\" & S) Then
                    Pause(5)
                End If
            Next i

            ARMValUp.WriteToDebugLog("AzureCopyCab: Copy")
            For i = 1 To NumFiles
                S = sIniSetting(m_IniFile, m_CurSection, "File" & i.ToString)
                Dim Dest As String = sIniSetting(m_IniFile, m_CurSection, "Dest" & i.ToString)
                SubstituteReplaceableParams(Dest)
                Dim Overwrite As String = sIniSetting(m_IniFile, m_CurSection, "Overwrite" & i.ToString).Trim

                Dim bCopyFile As Boolean
                If String.Compare(Overwrite, "PreserveExisting", True) = 0 Then
                    bCopyFile = Not My.Computer.FileSystem.FileExists(Dest & "\" & S)
                Else
                    bCopyFile = True
                End If

                If bCopyFile Then
                    If Not My.Computer.FileSystem.DirectoryExists(Dest) Then
                        My.Computer.FileSystem.CreateDirectory(Dest)
                    End If
                    System.IO.File.Copy(ToPath & "\" & S, Dest & "\" & S, True)
                End If
            Next i

            ARMValUp.WriteToDebugLog("AzureCopyCab: Clean up")
            DeleteAllFiles(ToPath)
            iDeleteFile(FromPath)
        End If

        AzureCopyCab = AzureDownloaded
    End Function
    '***********************************************************************************************************************
    Public Function IsTrueOrYes(ByRef sSetting As String) As Short
        sSetting = Trim(UCase(sSetting))

        IsTrueOrYes = CInt((sSetting = "TRUE") Or _
        (sSetting = "T") Or _
        (sSetting = "YES") Or _
        (sSetting = "Y") Or _
        (sSetting = "-1") Or _
        (sSetting = "1"))
    End Function
End Module
