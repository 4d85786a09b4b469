Module modProcesses


	Friend Structure PROCESS_INFORMATION
		Public hProcess As Integer
		Public hThread As Integer
		Public dwProcessID As Integer
		Public dwThreadID As Integer
	End Structure

	Friend Structure STARTUPINFO
		Public cb As Integer
		Public lpReserved As String
		Public lpDesktop As String
		Public lpTitle As String
		Public dwX As Integer
		Public dwY As Integer
		Public dwXSize As Integer
		Public dwYSize As Integer
		Public dwXCountChars As Integer
		Public dwYCountChars As Integer
		Public dwFillAttribute As Integer
		Public dwFlags As Integer
		Public wShowWindow As Short
		Public cbReserved2 As Short
		Public lpReserved2 As Integer
		Public hStdInput As Integer
		Public hStdOutput As Integer
		Public hStdError As Integer
	End Structure


	Private Const Normal_Priority_Class As Integer = &H20
	''' <summary>
	''' &amp;HFFFFS is -1 as a Short, and it widens to the Integer -1, which the wait call reads
	''' as 0xFFFFFFFF (wait with no time limit). ExecuteProcess also uses it as the "wait for
	''' exit" value, so no component index may equal it.
	''' </summary>
	Private Const INFINITE As Short = &HFFFFS
	Private Const SM_REMOTESESSION As Integer = &H1000
	Private Const STARTF_USESHOWWINDOW As Integer = &H1
	Private Const SW_HIDE As Integer = 0
	Private Const SW_SHOWDEFAULT As Integer = 10
	Private Const ERROR_ELEVATION_REQUIRED As Integer = 740
	Private Const SEE_MASK_NOCLOSEPROCESS As Integer = &H40

	Public Function ExecCmd(ByRef Op As Integer, ByRef sExe As String, ByRef sCmdLine As String) As Integer
		'0 - no flash,  6 - flash on and off
		'1 - normal window,   10 - maximized
		Dim Ret As Integer
		Dim proc As PROCESS_INFORMATION
		Dim start As STARTUPINFO

		start = New STARTUPINFO()
		start.cb = Len(start)
		start.dwFlags = STARTF_USESHOWWINDOW
		' STARTF_USESHOWWINDOW is always set, so any Op other than 6 or 1 leaves wShowWindow
		' at 0 and the window hidden.
		Select Case Op
			Case 6
				start.wShowWindow = 6
			Case 1
				start.wShowWindow = 1
		End Select
		' The executable and its arguments are joined with one space, so an sExe path
		' containing spaces must arrive already quoted.
		Ret = CreateProcessA(0, sExe & " " & sCmdLine, 0, 0, 1, Normal_Priority_Class, 0, 0, start, proc)
		If Ret = 0 Then
			' Not started: -1. If elevation is needed, the program is started again through the
			' shell with "runas", and this waits until it exits; its exit code is not known.
			Ret = -1
			If Err.LastDllError = ERROR_ELEVATION_REQUIRED Then
				ExecuteProcess(ProcessWindowStyle.Normal, sExe, sCmdLine, INFINITE, True)
			End If
		Else
			Ret = WaitForSingleObject(proc.hProcess, INFINITE)
			Call GetExitCodeProcess(proc.hProcess, Ret)
			Call CloseHandle(proc.hThread)
			Call CloseHandle(proc.hProcess)
		End If
		ExecCmd = Ret
	End Function

	Public Sub CheckForRunningARMsessions()
		Dim sMessage As String
		Dim c As Integer
		Dim s As Integer

		'this sub continues with another try until all ARM sessions have been closed

		For c = 1 To 3
			s = ARMisRunning()
			If s <> 0 Then
				Select Case c
					Case 1
						sMessage = "The update process has detected " & s.ToString & " ARM session(s) in use." & vbCrLf & vbCrLf
						sMessage = sMessage & "Before proceeding:" & vbCrLf
						sMessage = sMessage & "1. Close ARM program (File, then Exit)." & vbCrLf
						sMessage = sMessage & "2. Press OK on this dialog." & vbCrLf
						sMessage = sMessage & "The update process will then continue.  " & vbCrLf
						MsgBox(sMessage, vbOKOnly, "Warning")
					Case 2
						Dim sARMsessionPIDs(-1) As String
						' Matches every process named ARM, whatever its folder, unlike
						' ARMisRunning.
						s = iGetRunningProcessIDs("ARM", sARMsessionPIDs)
						For tmpInt As Integer = 1 To s
							ARMmessagesARMtoForeFront("ARM " & sARMsessionPIDs(tmpInt))
							ARMmessagesCloseARM(sARMsessionPIDs(tmpInt))
							Pause(50)
						Next tmpInt
					Case 3
						sMessage = "There are still " & s.ToString & " ARM session(s) open. Please Close ARM Now BEFORE Continuing!" & vbCrLf & vbCrLf
						sMessage = sMessage & "If ARM is not closed, then this PC must be REBOOTED to finish the update, and some customization updates MAY NOT INSTALL."
						MsgBox(sMessage, vbOKOnly, "Warning")
				End Select
			Else
				Exit For
			End If
		Next
	End Sub

	Public Sub CloseRunningARMsessions()
		Dim sARMsessionPIDs(-1) As String
		Dim s As Integer
		Dim i As Integer

		s = iGetRunningProcessIDs("ARM", sARMsessionPIDs)
		For i = 1 To s
			ARMmessagesARMtoForeFront("ARM " & sARMsessionPIDs(i))
			ARMmessagesCloseARM(sARMsessionPIDs(i))
			Pause(50)
		Next i
	End Sub

	Public Function ARMisRunning() As Long
		Dim tempPtr As Integer
		Dim tmpStr As String
		Dim runCount As Integer
		Dim s As Integer
		Dim processList(-1) As String

		runCount = 0
		' With no program folder this returns 0.
		If Len(sProgDirs(1)) = 0 Then
			Exit Function
		End If

		tmpStr = sProgDirs(1) & "ARM.exe"
		s = iGetRunningProcesses("ARM", processList)
		For tempPtr = 1 To s
			' Case-insensitive full-path match, so only ARM.exe in sProgDirs(1) is counted.
			If String.Compare(processList(tempPtr), tmpStr, True) = 0 Then
				runCount = runCount + 1
			End If
		Next tempPtr

		If runCount = 0 Then
			'No instances of ARM are currently running
			ARMisRunning = False
		Else
			ARMisRunning = runCount
		End If

		Exit Function

	End Function

	Public Sub SetFocusToPreviousInstance()
		' Return focus to previously running ARMupdtInst instance and shutdown current process

		If GetSystemMetrics(SM_REMOTESESSION) = 0 Then
			Dim s As Integer
			Dim sPreviousProcIDs(-1) As String
			Dim sCurrentProcID As String = GetCurrentProcessId().ToString()
			Dim currProcess As Process = Process.GetCurrentProcess()

			s = iGetRunningProcessIDs("ARMupdtInst", sPreviousProcIDs)
			' Falls back to the 8.3 short name of the executable.
			If s = 0 Then s = iGetRunningProcessIDs("ARMUPD~1", sPreviousProcIDs)

			' make sure an instance of the exe is already running
			For tempInt As Integer = 1 To s

				' Any ID other than ours is an earlier instance; End terminates this process
				' at once.
				If String.Compare(sCurrentProcID, sPreviousProcIDs(tempInt)) <> 0 Then
					'switch focus to previous running instance
					ARMmessagesARMtoForeFront("ARMupdtInst " & sPreviousProcIDs(tempInt))

					'shutdown this instance
					End
				End If
			Next tempInt

			'Add listener form to capture messages from ARMupdtInst
			frmListener = New ListenerForm
			frmListener.Text = "ARMupdtInst " & sCurrentProcID
			frmListener.Left = -200
			frmListener.Show()
			frmListener.Visible = False
		End If

	End Sub


	Public Function ARMmessagesARMtoForeFront(ByVal sWindowName As String) As Integer
		Dim handle As Integer
		Dim wMsg, wParam, lParam As Integer
		Dim lpCN As String
		Dim result As Integer

		lpCN = vbNullString

		' Finds the window only by its exact title; the target must answer message 1032 with
		' lParam 3521.
		handle = FindWindow(lpCN, sWindowName)

		wMsg = Native.Win32.CustomMsg.SH_BECOME_DONT_START_MESSAGE
		wParam = 0
		lParam = Native.Win32.CustomMsg.SH_BECOME_MAGIC_LONG

		result = SendMessage(handle, wMsg, wParam, lParam)
		ARMmessagesARMtoForeFront = result

	End Function


	Public Function ARMmessagesCloseARM(ByVal SessionID As Integer) As Integer
		Dim handle As Integer
		Dim wMsg, wParam, lParam As Integer
		Dim lpCN, sWindowName As String
		Dim result As Integer

		lpCN = vbNullString
		sWindowName = "ARM " & SessionID.ToString

		handle = FindWindow(lpCN, sWindowName)

		' Message 1031 with lParam 3521 must match what the ARM window expects.
		wMsg = 1031
		wParam = 0
		lParam = Native.Win32.CustomMsg.SH_BECOME_MAGIC_LONG

		result = SendMessage(handle, wMsg, wParam, lParam)
		ARMmessagesCloseARM = result

	End Function

	Public Function iGetRunningProcesses(ByVal sDesiredProcess As String, ByRef sProcessName() As String) As Short
		' Retrieve all path/filenames for EXE named

		ReDim Preserve sProcessName(200)

		Dim Procs As Process() = Process.GetProcessesByName(sDesiredProcess)
		Dim p As Process
		Dim iNameCnt = 0

		For Each p In Procs
			iNameCnt = iNameCnt + 1
			If iNameCnt > UBound(sProcessName) Then
				ReDim Preserve sProcessName(iNameCnt + 99)
			End If
			Try
				' A path that cannot be read stays Nothing but is still counted.
				sProcessName(iNameCnt) = p.MainModule.FileName    'path/filename.ext
			Catch exc As Exception 'exception marshalling structure
				' an exception is thrown if you try to get the 
				' modulename from a 64 bit process from a 32 bit process
			End Try
		Next

		Return iNameCnt

	End Function

	Public Function iGetRunningProcessIDs(ByVal sDesiredProcess As String, ByRef sProcessID() As String) As Short
		' Retrieve process ID's for processes with name provided
		ReDim Preserve sProcessID(200)

		Dim Procs As Process() = Process.GetProcessesByName(sDesiredProcess)
		Dim p As Process
		Dim iIDcnt = 0

		For Each p In Procs
			iIDcnt = iIDcnt + 1
			If iIDcnt > UBound(sProcessID) Then
				ReDim Preserve sProcessID(iIDcnt + 99)
			End If
			Try
				sProcessID(iIDcnt) = p.Id.ToString
			Catch exc As Exception 'exception marshalling structure
				' an exception is thrown if you try to get the 
				' modulename from a 64 bit process from a 32 bit process
			End Try
		Next

		Return iIDcnt

	End Function


	Public Function ExecuteProcess(ByVal WindowState As ProcessWindowStyle, ByVal sFilename As String, ByVal sCmdLine As String, ByVal WaitForExit As Integer, ByVal RunAsAdmin As Boolean) As System.Diagnostics.Process
		'WaitForExit values:
		'INFINITE          Execution waits for process to complete
		'else              Execution returns as soon as specified
		'                  ProductName shows up
		'RunAsAdmin is used to determine the "verb" to apply to the execution

		' Purpose: to create a process that runs the specified file.
		Dim myProcess As Process
		Dim StartInfo As ProcessStartInfo
		Dim ProductRegString As String

		' Errors are skipped; if Start fails, myProcess stays Nothing and neither wait loop
		' runs.
		On Error Resume Next

		' Any value other than INFINITE is an index into ComponentInfo. Its registry Version
		' is cleared first, so the loop below stops only once the installer writes a new
		' version.
		If WaitForExit <> INFINITE Then
			ProductRegString = ComponentInfo(WaitForExit).KeyLocation & "\" & ComponentInfo(WaitForExit).Key
			Call lSetRegistryString(HKEY_LOCAL_MACHINE, ProductRegString, "Version", "")
		End If
		myProcess = Nothing
		StartInfo = New ProcessStartInfo()
		StartInfo.FileName = sFilename
		If RunAsAdmin Then
			Dim sTitle As String = "Security Confirmation"
			Dim B1 = "Check for Updates has initated an external process which may require elevated privileges to complete.  If prompted by the Windows UAC, please allow the process to continue"
			MsgBox(B1, MsgBoxStyle.Information, sTitle)

			StartInfo.Verb = "runas"
		End If
		StartInfo.Arguments = sCmdLine
		StartInfo.WindowStyle = WindowState
		' The "runas" verb only takes effect through the shell, so this must stay True.
		StartInfo.UseShellExecute = True
		'   opens a file -or-
		'   opens an application
		'   and passes in a list of command line arguments to the application.

		myProcess = Diagnostics.Process.Start(StartInfo)

		If WaitForExit = INFINITE Then
			If Not myProcess Is Nothing Then
				Do Until myProcess.HasExited
					myProcess.WaitForExit(5000)
				Loop
				myProcess.Dispose()
			End If
			myProcess = Nothing
		Else
			If Not myProcess Is Nothing Then
				' Stops when the process exits or the component reports a version, checking
				' every 5 seconds.
				Do
					If myProcess.HasExited Then Exit Do
					Call ReadUpdateInfoFromRegistry(WaitForExit)
					myProcess.WaitForExit(5000)
				Loop Until Not IsNullString(ComponentInfo(WaitForExit).CurrentVersion)
				myProcess.Dispose()
			End If
			myProcess = Nothing
		End If

		' Both branches set myProcess to Nothing, so this always returns Nothing.
		ExecuteProcess = myProcess

	End Function

End Module
