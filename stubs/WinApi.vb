' Stand-in for the Windows API functions the program declared from kernel32, user32 and
' shfolder, which are not to be had here. Compiled into the program with the same names and
' parameter forms. Folders come from Environment.GetFolderPath (the CSIDL numbers equal the
' Environment.SpecialFolder values), processes from System.Diagnostics.Process, and the window
' functions answer "no such window" (0).
Imports System.Collections.Generic
Imports System.IO

Module WinApi
    Private ReadOnly m_Processes As New Dictionary(Of Integer, Process)
    Private m_NextHandle As Integer = 4

    ''' <summary>pszPath comes back to the caller, ended by a null character, as a Declare'd ByVal String does.</summary>
    Public Function SHGetFolderPath(ByVal hwndOwner As Integer, ByVal nFolder As Integer,
                                    ByVal hToken As Integer, ByVal dwFlags As Integer, ByRef pszPath As String) As Integer
        Const CSIDL_FLAG_CREATE As Integer = &H8000
        Dim sFolder As String = Environment.GetFolderPath(CType(nFolder And &HFF, Environment.SpecialFolder))
        If sFolder.Length = 0 Then Return &H80070002 ' E_FILENOTFOUND
        If (nFolder And CSIDL_FLAG_CREATE) <> 0 Then Directory.CreateDirectory(sFolder)
        pszPath = sFolder & vbNullChar
        Return 0
    End Function

    ''' <summary>The first word of the command line names the program, looked up on PATH as CreateProcess does.</summary>
    Public Function CreateProcessA(ByVal lpApplicationName As Integer, ByVal lpCommandLine As String, ByVal lpProcessAttributes As Integer,
                                   ByVal lpThreadAttributes As Integer, ByVal bInheritHandles As Integer, ByVal dwCreationFlags As Integer,
                                   ByVal lpEnvironment As Integer, ByVal lpCurrentDirectory As Integer,
                                   ByRef lpStartupInfo As STARTUPINFO, ByRef lpProcessInformation As PROCESS_INFORMATION) As Integer
        Dim sLine As String = lpCommandLine.TrimStart()
        Dim sExe As String
        Dim sArgs As String
        If sLine.StartsWith("""") Then
            Dim iEnd As Integer = sLine.IndexOf(""""c, 1)
            If iEnd < 0 Then iEnd = sLine.Length
            sExe = sLine.Substring(1, iEnd - 1)
            sArgs = sLine.Substring(Math.Min(iEnd + 1, sLine.Length))
        Else
            Dim iEnd As Integer = sLine.IndexOf(" "c)
            If iEnd < 0 Then iEnd = sLine.Length
            sExe = sLine.Substring(0, iEnd)
            sArgs = sLine.Substring(iEnd)
        End If
        If Not Path.IsPathRooted(sExe) Then
            For Each sDir As String In (Environment.GetEnvironmentVariable("PATH") & "").Split(Path.PathSeparator)
                If sDir.Length > 0 AndAlso File.Exists(Path.Combine(sDir, sExe)) Then
                    sExe = Path.Combine(sDir, sExe)
                    Exit For
                End If
            Next
        End If
        Try
            Dim StartInfo As New ProcessStartInfo(sExe, sArgs.Trim())
            StartInfo.UseShellExecute = False
            StartInfo.CreateNoWindow = (lpStartupInfo.wShowWindow = 0)
            Dim p As Process = Process.Start(StartInfo)
            SyncLock m_Processes
                m_NextHandle += 4
                m_Processes(m_NextHandle) = p
                lpProcessInformation.hProcess = m_NextHandle
            End SyncLock
            lpProcessInformation.dwProcessID = p.Id
            Return 1
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Private Function FindProcess(ByVal hHandle As Integer) As Process
        SyncLock m_Processes
            If m_Processes.ContainsKey(hHandle) Then Return m_Processes(hHandle)
        End SyncLock
        Return Nothing
    End Function

    ''' <summary>0 when the process has ended, 258 (WAIT_TIMEOUT), or -1 (WAIT_FAILED) for an unknown handle.</summary>
    Public Function WaitForSingleObject(ByVal hHandle As Integer, ByVal dwMilliseconds As Integer) As Integer
        Dim p As Process = FindProcess(hHandle)
        If p Is Nothing Then Return -1
        If dwMilliseconds = -1 Then
            p.WaitForExit()
        ElseIf Not p.WaitForExit(dwMilliseconds) Then
            Return 258
        End If
        Return 0
    End Function

    Public Function GetExitCodeProcess(ByVal hProcess As Integer, ByRef lpExitCode As Integer) As Integer
        Dim p As Process = FindProcess(hProcess)
        If p Is Nothing Then Return 0
        If p.HasExited Then lpExitCode = p.ExitCode Else lpExitCode = 259 ' STILL_ACTIVE
        Return 1
    End Function

    Public Function CloseHandle(ByVal hObject As Integer) As Integer
        Dim p As Process = FindProcess(hObject)
        If p Is Nothing Then Return 0
        SyncLock m_Processes
            m_Processes.Remove(hObject)
        End SyncLock
        p.Dispose()
        Return 1
    End Function

    ''' <summary>Every metric answers 0; for SM_REMOTESESSION that means a local session.</summary>
    Public Function GetSystemMetrics(ByVal nIndex As Integer) As Integer
        Return 0
    End Function

    Public Function GetCurrentProcessId() As Integer
        Return Process.GetCurrentProcess().Id
    End Function

    Public Function FindWindow(ByVal lpClassName As String, ByVal lpWindowName As String) As Integer
        Return 0
    End Function

    Public Function SendMessage(ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
        Return 0
    End Function
End Module
