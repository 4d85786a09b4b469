Option Explicit On


Module modPerm
	Public Function PermissionsCheck(ByRef ErrorDescription As String) As Integer
		' Nothing is checked when the ARM program folder is empty, and the function then returns
		' 0.
		If Len(modMain.sProgDirs(ProgDirID.ARM)) Then
			Try
				Dim sKey As String = "Software\Garredex Data Management\ARM"
				Dim iReturn As Integer
				Dim sARMVersion As String
				iReturn = modReg.lGetRegistryString(modReg.HKEY_LOCAL_MACHINE, sKey, "ARMVersion", sARMVersion)
				' Version "A" skips verification, so the result stays 0 and the marker below is
				' still written.
				If sARMVersion <> "A" Then
					PermissionsCheck = VerifyPermissions(ErrorDescription)
					' On a nonzero result the permissions tool is run and the checks are repeated
					' with a cleared description, so only the second result counts.
					If PermissionsCheck Then
						SetPermissions()
						ErrorDescription = ""
						PermissionsCheck = VerifyPermissions(ErrorDescription)
					End If
				End If
				If PermissionsCheck = 0 Then
					' This value is written only after a check passes or is skipped.
					modReg.lSetRegistryString(modReg.HKEY_LOCAL_MACHINE, sKey, "PermCheckVer", "131014")
				End If
			Catch ex As Exception
				Dim sMsg As String = "Error in PermissionsCheck due to " & Err.Number.ToString & vbCrLf & Err.Description
				ARMValUp.MsgBoxWithLog(sMsg)
				' Any exception gives -1 and returns the message through ErrorDescription.
				PermissionsCheck = -1
				ErrorDescription = sMsg
			End Try
		End If
	End Function
	'*******************************************************************************************************
	Public Function VerifyPermissions(ByRef ErrorDescription As String) As Integer
        On Error Resume Next
		VerifyPermissions = 0
		Dim regkey As String = "Software\Garredex Data Management\ARM"
        Dim sValue, sARMVersion As String
        Dim iReturn As Integer = modReg.lGetRegistryString(modReg.HKEY_LOCAL_MACHINE, regkey, "ARMVersion", sARMVersion)
        Dim DataRootPath As String
        If iReturn = 0 Then
            ' The install path is read from the subkey named by the trimmed ARMVersion value.
            regkey = "Software\Garredex Data Management\ARM\" & sARMVersion.Trim
            iReturn = modReg.lGetRegistryString(modReg.HKEY_LOCAL_MACHINE, regkey, "Install Path", DataRootPath)
            If iReturn = 0 Then
                VerifyPermissions = modPerm.TestFolderRights(DataRootPath, ErrorDescription)
            End If
        End If
        If VerifyPermissions = 0 Then
            regkey = "Software\Garredex Data Management\ARM"
            iReturn = modReg.lGetRegistryString(modReg.HKEY_LOCAL_MACHINE, regkey, "Definition Root Path", sValue)
            If iReturn = 0 Then
                VerifyPermissions = modPerm.TestFolderRights(sValue, ErrorDescription)
            End If
        End If
        If VerifyPermissions = 0 Then
            regkey = "Software\Garredex Data Management\ARM"
            VerifyPermissions = modPerm.TestRegistryRights(regkey, ErrorDescription)
        End If

        If DataRootPath.Length Then
            DataRootPath = sTrailingBackslash(1, DataRootPath)
            ' A compatibility entry that is present turns True into -1, which stops the remaining
            ' checks.
            If VerifyPermissions = 0 Then VerifyPermissions = CInt(TestAppCompatFlags(modReg.HKEY_CURRENT_USER, DataRootPath & "ARMinLst.exe", ErrorDescription))
            If VerifyPermissions = 0 Then VerifyPermissions = CInt(TestAppCompatFlags(modReg.HKEY_CURRENT_USER, DataRootPath & "ARMupdt.exe", ErrorDescription))
            If VerifyPermissions = 0 Then VerifyPermissions = CInt(TestAppCompatFlags(modReg.HKEY_LOCAL_MACHINE, DataRootPath & "ARMinLst.exe", ErrorDescription))
            If VerifyPermissions = 0 Then VerifyPermissions = CInt(TestAppCompatFlags(modReg.HKEY_LOCAL_MACHINE, DataRootPath & "ARMupdt.exe", ErrorDescription))
        End If


    End Function
    '*******************************************************************************************************
    Public Function TestFolderRights(sFolder As String, ByRef ErrorDescription As String) As Integer
        Dim fnum As Integer
        Dim retval As Integer
        Dim Cur As String = Now.ToString
        Dim AfterNow As String = ""
        On Error Resume Next
        Dim txtFile As String = sTrailingBackslash(1, sFolder) & "PermTest.txt"
        ' A test file left by an earlier run is removed first; failing to remove it already sets
        ' flag 8.
        If My.Computer.FileSystem.FileExists(txtFile) Then
            retval = iDeleteFile(txtFile)
            If retval Then
                TestFolderRights = TestFolderRights Or &H8
                ErrorDescription = "Unable to delete test file " & txtFile & vbCrLf
            End If
        End If

        ' fnum 0 means the file could not be opened. The write, read-back and compare below use
        ' the current time as the test text.
        retval = iDoFileOpen(1, txtFile)
        fnum = retval
        If fnum = 0 Then
            TestFolderRights = TestFolderRights Or &H1
            ErrorDescription = ErrorDescription & "Unable to create test file " & txtFile & vbCrLf
        Else
            PrintLine(fnum, Cur)
            If Err.Number Then
                TestFolderRights = TestFolderRights Or &H2
                ErrorDescription = ErrorDescription & "Unable to write to test file " & txtFile & vbCrLf
                Err.Clear()
            End If
            FileClose(fnum)
            retval = iDoFileOpen(0, txtFile)
            fnum = retval
            If fnum Then
                AfterNow = LineInput(fnum)
                FileClose(fnum)
            End If
            If AfterNow <> Cur Then
                TestFolderRights = TestFolderRights Or &H4
                ErrorDescription = ErrorDescription & "Unable to read test file " & txtFile & vbCrLf
            End If
        End If

        ' Removing the file is tested again after the write so that delete rights are checked as
        ' well.
        retval = iDeleteFile(txtFile)
        If retval Then
            TestFolderRights = TestFolderRights Or &H8
            ErrorDescription = ErrorDescription & "Unable to create delete file " & txtFile & vbCrLf
        End If

    End Function
    '*******************************************************************************************************
    Public Function TestRegistryRights(sRegKey As String, ByRef ErrorDescription As String) As Integer

        Dim retval As Integer
        Dim Cur As String = Now.ToString
        Dim AfterNow As String = ""

        On Error Resume Next
        retval = modReg.lSetRegistryString(modReg.HKEY_LOCAL_MACHINE, sRegKey, "TestPerm", Cur)
        If retval Then
            TestRegistryRights = TestRegistryRights Or &H2
            ErrorDescription = "Unable to write to registry HKLM\" & sRegKey & vbCrLf
        End If
        retval = modReg.lGetRegistryString(modReg.HKEY_LOCAL_MACHINE, sRegKey, "TestPerm", Cur)
        If retval Then
            TestRegistryRights = TestRegistryRights Or &H4
            ErrorDescription = ErrorDescription & "Unable to read from registry HKLM\" & sRegKey & vbCrLf
        End If
    End Function
    '*******************************************************************************************************
    Public Sub SetPermissions()
        On Error Resume Next
        Dim Path As String = sTrailingBackslash(1, IO.Path.GetTempPath())
        Dim PermExe As String = Path & "ARMperm.exe"
        ' Any older ARMperm.exe is deleted first, so the existence check below reflects only this
        ' download.
        iDeleteFile(PermExe)
        HttpDownload("https://files.vendor.example/ARMupdt/ARMperm.exe", "", "", PermExe, 0, "")
        If My.Computer.FileSystem.FileExists(PermExe) Then
            ' The downloaded tool is run and then deleted.
            ExecuteProcess(ProcessWindowStyle.Normal, PermExe, "", -1, True)
            iDeleteFile(PermExe)
        End If
    End Sub
    '*******************************************************************************************************
    Public Function TestAppCompatFlags(HKEY As Integer, sKey As String, ByRef ErrorDescription As String) As Boolean
        Dim ret As Integer
        Dim regkey As String = "Software\Microsoft\Windows NT\CurrentVersion\AppCompatFlags\Layers"
        Dim sValue As String
        ' Any non-empty compatibility-layer value for the program path counts as a failure; a
        ' missing value returns False.
        ret = modReg.lGetRegistryString(HKEY, regkey, sKey, sValue)
        If ret = 0 Then
            If sValue.Length Then
                ErrorDescription = "Incorrect AppCompatFlags: " & HKEY & " " & sKey & " = " & sValue
                TestAppCompatFlags = True
            End If
        End If
    End Function


End Module
