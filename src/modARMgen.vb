Imports System.IO
Module modARMgen
    ''' <summary>
    ''' Thirteen consecutive integer codes, 1 through 13, that this module itself never reads.
    ''' </summary>
    Public Const klTELVINO As Integer = 1
    Public Const klRalsarex As Integer = 2
    Public Const klRALLETEC As Integer = 3
    Public Const klPritelor As Integer = 4
    Public Const klEVVETIA As Integer = 5
    Public Const klNorritor As Integer = 6
    Public Const klLanvolix As Integer = 7
    Public Const klQuarenex As Integer = 8
    Public Const klEVLAFEN As Integer = 9
    Public Const klTalmero As Integer = 10
    Public Const klVetMed As Integer = 11
    Public Const klEVRANO As Integer = 12
    Public Const klBASFtech As Integer = 13
    ''' <summary>
    ''' Busy-waits for Ticks × 0.055 seconds, so 20 ticks is about 1.1 seconds. The error handler
    ''' re-raises any error to the caller with its original number, source and description.
    ''' </summary>
    Sub Pause(ByVal Ticks As Integer)
        Dim StartTime As Single
        Dim EndTime As Single
On Error GoTo E0
        StartTime = DateAndTime.Timer
        EndTime = StartTime + Ticks * 0.055
        ' DateAndTime.Timer counts seconds since midnight. The second test ends the wait early if
        ' the clock wraps past midnight, instead of spinning until the next EndTime.
        Do Until DateAndTime.Timer > EndTime Or DateAndTime.Timer < StartTime
        Loop
ErrReturn:
        Exit Sub
E0:
        Call Err.Raise(Err.Number, Err.Source, Err.Description)
        Resume ErrReturn
    End Sub
    ''' <summary>
    ''' Returns the trimmed value of one key in an INI section, or "" when the key is absent or has
    ''' no "=". Keys match ignoring case and spaces, so "Data Path = x" is found by "datapath" and
    ''' returns "x".
    ''' </summary>
    Function sIniSetting(ByVal sIniFile As String, ByVal sSection As String, ByVal sOrigItemID As String) As String
        Dim z As Short
        Dim y As Short
        Dim sCompactID As String
        Dim sThisID As String
        Dim sSettings(10) As String
        Dim oValue As Object
        oValue = ""
        sCompactID = UCase$(sOrigItemID)
        sCompactID = sCompact(sCompactID)
        ' sSettings is passed ByRef, so iReadIniSection can enlarge it. Entries fill indexes 1 to
        ' y, and index 0 stays unused.
        y = iReadIniSection(sSection, sSettings, sIniFile)
        Dim sArray() As Char = "=".ToCharArray
        Dim A() As String = Nothing
        For z = 1 To y
            ' A count of 2 splits at the first "=" only, so a value such as "a=b" keeps its own
            ' "=".
            A = sSettings(z).Split(sArray, 2)
            sThisID = A(0)
            sThisID = UCase$(sThisID)
            sThisID = sCompact(sThisID)
            If sThisID = sCompactID Then
                If A.GetUpperBound(0) < 1 Then
                    oValue = ""
                Else
                    oValue = A(1)
                End If
                Exit For
            End If
        Next z
        ' oValue is an Object, so Trim is resolved late on the String it holds.
        sIniSetting = oValue.trim
    End Function
    ''' <summary>
    ''' Copies the non-blank lines under the header [sSectionName] into sSettings(1..n) and returns
    ''' n. It returns 0 when the name is blank, the file is missing or unopenable, or no entries are
    ''' found.
    ''' </summary>
    Function iReadIniSection(ByRef sSectionName As String, ByRef sSettings() As String, ByRef sFileName As String) As Short
        Dim y As Short
        Dim z As Short
        If Not IsNullString(sSectionName) Then
            Dim fs As FileStream = Nothing
            On Error GoTo E0
            ' Op 8 selects read mode with FileShare.ReadWrite, so other processes may keep the
            ' file open for writing. A successful open returns -1, which is truthy.
            y = iDoFileStreamOpen(8, sFileName, fs)
            If y Then
                Dim objReader As New StreamReader(fs, System.Text.Encoding.UTF8)
                Dim NextLine As String
                Dim CurrentLine As String
                Dim FindLine As String
                FindLine = "[" & UCase(Trim(sSectionName)) & "]"
                Do While Not objReader.Peek < 0
                    NextLine = objReader.ReadLine()
                    ' A header counts only when "[" is the very first character. Its trimmed
                    ' uppercase text must equal "[NAME]" exactly.
                    If NextLine.StartsWith("[") Then
                        CurrentLine = Trim(NextLine.ToUpper)
                        If CurrentLine = FindLine Then
                            Do While objReader.Peek >= 0
                                NextLine = objReader.ReadLine
                                If NextLine.StartsWith("[") Then Exit Do
                                If Not IsNullString(NextLine) Then
                                    z += 1
                                    ' Grows the array with five spare slots. With the initial
                                    ' 0..10 array, the 11th entry resizes it to 0..16.
                                    If z > UBound(sSettings) Then
                                        ReDim Preserve sSettings(z + 5)
                                    End If
                                    sSettings(z) = NextLine
                                End If
                            Loop
                            iReadIniSection = z
                        End If
                    End If
                    ' Scanning stops after the first matching section that yielded at least one
                    ' entry.
                    If z Then Exit Do
                Loop
ErrReturn:
                objReader.Close()
                fs.Close()
            End If
        End If
        Exit Function
' Any read error jumps to ErrReturn, which closes the reader and the stream. The function then
' returns whatever count was already assigned.
E0:
        Resume ErrReturn
    End Function
    ''' <summary>
    ''' True (-1) for Nothing or empty text, or text of only spaces, CR, LF and NULs. The test runs
    ''' on UTF-16 bytes, so a character is blank only when both its bytes are 0, 10, 13 or 32.
    ''' </summary>
    Public Function IsNullString(ByRef sString As String) As Integer
        On Error GoTo E0
        IsNullString = True
        ' Len of Nothing is 0, so Nothing and "" return True without encoding anything.
        If Len(sString) Then
            Dim ix As Integer
            Dim x As Integer
            Dim oBytes() As Byte = System.Text.UnicodeEncoding.Unicode.GetBytes(sString)
            For ix = 0 To UBound(oBytes)
                x = oBytes(ix)
                If x > 0 And x <> 32 And x <> 13 And x <> 10 Then
                    IsNullString = False
                    Exit For
                End If
            Next ix
        End If
ErrReturn:
        Exit Function
E0:
        Call Err.Raise(Err.Number, Err.Source, Err.Description)
        Resume ErrReturn
    End Function
    ''' <summary>
    ''' Removes only ordinary spaces, leaving tabs and other whitespace in place.
    ''' </summary>
    Public Function sCompact(ByRef sString As String) As String
        sCompact = sString.Replace(" ", "")
    End Function

    ''' <summary>
    ''' The low three bits of Op choose the mode: 0 read, 1 write, 2 append, 3 read/write. Bit 8 or
    ''' bit 16 picks the sharing for modes 0 and 3. The result is -1 when fs was opened, and 0 for a
    ''' blank name, a missing file in read mode, or a failed open. The caller owns fs and must close
    ''' it.
    ''' </summary>
    Public Function iDoFileStreamOpen(ByVal Op As Short, ByRef sFileName As String, ByRef fs As FileStream) As Integer
5000:
        Dim iStatus As Short
        If IsNullString(sFileName) Then Exit Function
        On Error GoTo E0
        iStatus = -1
        ' Op values of 4 to 7 match no case and return -1 with fs left unchanged.
        Select Case Op And 7
            Case 0
                If My.Computer.FileSystem.FileExists(sFileName) = False Then
                    iStatus = 0
                Else
                    If (Op And 8) = 8 Then
                        fs = File.Open(sFileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                    ElseIf (Op And 16) = 16 Then
                        fs = File.Open(sFileName, FileMode.Open, FileAccess.Read, FileShare.Read)
                    Else
                        fs = File.Open(sFileName, FileMode.Open, FileAccess.Read)
                    End If
                End If
            Case 1
                ' OpenOrCreate does not truncate, so bytes beyond what is newly written keep their
                ' old contents.
                fs = File.Open(sFileName, FileMode.OpenOrCreate, FileAccess.Write, FileShare.None)
            Case 2
                fs = File.Open(sFileName, FileMode.Append)
            Case 3
                If (Op And 8) = 8 Then
                    fs = File.Open(sFileName, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.ReadWrite)
                ElseIf (Op And 16) = 16 Then
                    fs = File.Open(sFileName, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.Read)
                Else
                    fs = File.Open(sFileName, FileMode.OpenOrCreate, FileAccess.ReadWrite)
                End If
        End Select
        ' An exception resumes at ErrReturn and skips this assignment, so failures return the
        ' default 0.
        iDoFileStreamOpen = iStatus
ErrReturn:
        Exit Function
E0:
        Resume ErrReturn
    End Function
    ''' <summary>
    ''' With Op 0, removes a trailing backslash except from a drive root. With a non-zero Op, adds
    ''' one if missing. The input is always trimmed, so "C:\Data\" with Op 0 gives "C:\Data" and
    ''' "D:\Tmp" with Op 1 gives "D:\Tmp\".
    ''' </summary>
    Public Function sTrailingBackslash(ByVal Op As Integer, ByRef sPath As String) As String
        On Error GoTo E0
        Dim lL As Integer
        Dim sFoo As String
        Dim sTmp As String

        sFoo = Trim(sPath)
        sTmp = sFoo
        lL = Len(sFoo)
        If lL = 0 Then
            GoTo ErrReturn
        End If
        If Right(sFoo, 1) = "\" Then
            ' "C:\" is kept whole because it is three characters long with ":" at position 2.
            If (Op = 0) And ((lL <> 3) Or (InStr(sFoo, ":") <> 2)) Then
                lL = lL - 1
                sTmp = Left(sFoo, lL)
            End If
        Else
            If Op Then
                sTmp = sFoo & "\"
            End If
        End If

ErrReturn:
        sTrailingBackslash = sTmp
        Exit Function

E0:
        Call Err.Raise(Err.Number, Err.Source, Err.Description)
        Resume ErrReturn
    End Function
    ''' <summary>
    ''' Returns 0 after a successful delete, and -1 when the file does not exist or deletion fails.
    ''' </summary>
    Public Function iDeleteFile(ByRef sFileName As String) As Short
        Dim iStat As Short
        Dim op As Short
        If My.Computer.FileSystem.FileExists(sFileName) = False Then
            Return -1
        End If
        On Error GoTo E0
        op = GetAttr(sFileName)
        ' The read-only attribute is cleared first, because a read-only file would otherwise make
        ' the delete throw.
        If (op And vbReadOnly) <> 0 Then
            op = op - vbReadOnly
            SetAttr(sFileName, op)
        End If
        My.Computer.FileSystem.DeleteFile(sFileName)
        Exit Function
E0:
        iStat = -1
        Resume ErrReturn
ErrReturn:
        iDeleteFile = iStat
    End Function
    ''' <summary>
    ''' Deletes every file under folderPath and its subfolders but leaves the folders in place.
    ''' Failures on individual files are ignored. No handler is set, so a missing folder makes
    ''' GetFiles throw to the caller.
    ''' </summary>
    Sub DeleteAllFiles(ByVal folderPath As String)
        For Each foundFile As String In My.Computer.FileSystem.GetFiles _
                        (folderPath, Microsoft.VisualBasic.FileIO.SearchOption.SearchAllSubDirectories, "*.*")
            iDeleteFile(foundFile)
        Next
    End Sub
    ''' <summary>
    ''' Opens sFileName through the legacy file-number API, using the same Op bit layout as
    ''' iDoFileStreamOpen. Returns the FreeFile number on success and 0 on failure or an empty name.
    ''' The caller must FileClose that number.
    ''' </summary>
    Public Function iDoFileOpen(ByVal Op As Short, ByRef sFileName As String) As Short
5000:
        Dim iStatus As Short
        If Len(sFileName) = 0 Then Exit Function
        On Error GoTo E0
        iStatus = FreeFile()
        Select Case Op And 7
            Case 0
                If (Op And 8) = 8 Then
                    FileOpen(iStatus, sFileName, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
                ElseIf (Op And 16) = 16 Then
                    FileOpen(iStatus, sFileName, OpenMode.Input, OpenAccess.Read, OpenShare.LockWrite)
                Else
                    FileOpen(iStatus, sFileName, OpenMode.Input)
                End If
            Case 1
                FileOpen(iStatus, sFileName, OpenMode.Output)
            Case 2
                FileOpen(iStatus, sFileName, OpenMode.Append)
            Case 3
                If (Op And 8) = 8 Then
                    FileOpen(iStatus, sFileName, OpenMode.Binary, OpenAccess.Read, OpenShare.Shared)
                ElseIf (Op And 16) = 16 Then
                    FileOpen(iStatus, sFileName, OpenMode.Binary, OpenAccess.Read, OpenShare.LockWrite)
                Else
                    FileOpen(iStatus, sFileName, OpenMode.Binary)
                End If
            Case 4
                FileOpen(iStatus, sFileName, OpenMode.Random)
        End Select
        iDoFileOpen = iStatus
        Exit Function
ErrReturn:
        Exit Function
E0:
        ' Errors 70, 75 and 57 add to a Static counter that keeps its value across calls. Every
        ' error still returns 0.
        If (Err.Number = 70 Or Err.Number = 75 Or Err.Number = 57) Then
            Static EIUtimes As Short
            EIUtimes = EIUtimes + 1
        End If
        iStatus = 0
        Resume ErrReturn
    End Function
    Public Function sUpTrim(ByVal sItem As String) As String
        Return UCase(Trim(sItem))
    End Function
    ''' <summary>
    ''' Replaces the case-sensitive tokens :#Ver, :#SN, :#Company and :#RCr in place. Version 10 is
    ''' written as "2015" and any other version as its number, so "v:#Ver" with version 9 becomes
    ''' "v9". Text that is empty after trimming trailing spaces is left untouched.
    ''' </summary>
    Public Sub SubstituteReplaceableParams(ByRef sParam As String, ByVal UserInfo As modACIT.ClientInfoType)
        Dim sVersion As String
        If Len(RTrim(sParam)) = 0 Then Exit Sub
        If UserInfo.Version = 10 Then
            sVersion = "2015"
        Else
            sVersion = UserInfo.Version.ToString
        End If
        sParam = sParam.Replace(":#Ver", sVersion)
        sParam = sParam.Replace(":#SN", UserInfo.SerNum.ToString)
        sParam = sParam.Replace(":#Company", UserInfo.Company)
        sParam = sParam.Replace(":#RCr", vbCrLf)
    End Sub
    ''' <summary>
    ''' %MainDir% becomes sProgDirs(1) with any trailing backslash removed (Op 0). Unlike the other
    ''' overload, this one does not guard against Nothing.
    ''' </summary>
    Public Sub SubstituteReplaceableParams(ByRef sParam As String)
        sParam = sParam.Replace("%DefRoot%", sProgDirs(17))
        sParam = sParam.Replace("%MainDir%", sTrailingBackslash(0, sProgDirs(1)))
    End Sub
    ''' <summary>
    ''' Doubles every apostrophe so the text can sit inside a single-quoted SQL literal, turning
    ''' "it's" into "it''s". Any exception is swallowed and leaves sItem as it was.
    ''' </summary>
    Public Sub DoubleApostropheForSelect(ByRef sItem As String)
        Try
            If sItem Is Nothing OrElse sItem.Length = 0 Then Exit Sub
            If Not sItem.Contains("'") Then Exit Sub
            sItem = sItem.Replace("'", Chr(39) & Chr(39))
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' cblen is not passed on, so the checksum is seeded with CRC and taken over what
    ''' GetByteArrayCrc32 reads from pBlock.
    ''' </summary>
    Public Function CalcCRC32(ByRef pBlock() As Byte, cblen As Integer, CRC As Integer) As Integer
        Dim c32 As New CRC32
        Dim iCrc As Integer = c32.GetByteArrayCrc32(pBlock, CRC)
        Return iCrc
    End Function
    ''' <summary>
    ''' Returns the next token from sInLine and leaves sInLine holding the left-trimmed remainder,
    ''' so repeated calls walk the line. For "  abc, def" with SepChar 44, it returns "abc" and
    ''' leaves "def". Empty input returns "" and empties sInLine.
    ''' </summary>
    Public Function sParseLine(ByRef sInLine As String, SepChar As Integer) As String
        Dim bQuotesAreSeparators As Boolean
        Dim Ix As Integer
        Dim iQuote As Integer
        Dim Result As String
        Dim iChar As Integer
        On Error GoTo E0
        ' A SepChar below -1 means a separator of -SepChar with double quotes treated as plain
        ' characters. Values from -1 upward make quotes group text.
        If SepChar < -1 Then
            SepChar = 0 - SepChar
        Else
            bQuotesAreSeparators = True
        End If
        sInLine = LTrim(sInLine)
        Dim iLen As Integer
        iLen = Len(sInLine)

        Dim iStart As Integer
        Dim iEnd As Integer
        Dim iLparenCount As Integer
        Dim iSBcount As Integer
        iStart = 1
        iEnd = -1
        For Ix = 1 To iLen
            iChar = Asc(Mid(sInLine, Ix, 1))
            ' The first quote moves the token start past it. The closing quote fixes the token
            ' length, so for "a b",x it is 5-2=3 and the token is "a b".
            If iChar = 34 And bQuotesAreSeparators Then
                If iQuote Then
                    iEnd = Ix - iStart
                Else
                    iStart = Ix + 1
                End If
                iQuote = Not iQuote
            End If
            Select Case iChar
                Case 40 : iLparenCount += 1
                Case 41 : iLparenCount -= 1
                Case 91 : iSBcount += 1
                Case 93 : iSBcount -= 1
            End Select
            ' Inside quotes no character splits. With SepChar -1, a space, comma, slash or
            ' semicolon splits only at parenthesis and bracket depth 0, so "f(a, b) c" yields
            ' "f(a, b)" and leaves "c".
            If Not iQuote Then
                If iChar = SepChar Then
                    Exit For
                End If
                If SepChar = -1 Then
                    If (iLparenCount = 0 And iSBcount = 0 And ((iChar = 32) Or (iChar = 44) Or (iChar = 47) Or (iChar = 59))) Then Exit For
                End If
            End If
        Next Ix
        ' Without a closing quote, the token runs up to just before the separator, or to the end
        ' of the line, with trailing spaces dropped.
        If iEnd < 0 Then
            iEnd = Ix - 1
            If iEnd > 0 Then
                Do Until Not (Asc(Mid(sInLine, iEnd, 1)) = 32 And iEnd > 0)
                    iEnd = iEnd - 1
                    If Not (iEnd > 0) Then Exit Do
                Loop
            End If
        End If
        Result = Mid(sInLine, iStart, iEnd)
        ' With CR as the separator, a following LF is consumed too, so CRLF endings leave no stray
        ' LF at the start of the remainder.
        If (Ix < iLen) And SepChar = &HD Then
            If Asc(Mid(sInLine, Ix + 1, 1)) = &HA Then Ix = Ix + 1
        End If

        ' When no separator was found, Ix is iLen+1. A separator that is the last character gives
        ' Ix = iLen. In both cases nothing remains.
        If Ix < iLen Then
            sInLine = LTrim(Mid(sInLine, Ix + 1))
        Else
            sInLine = ""
        End If
ErrReturn:
        Return Result
E0:
        Call Err.Raise(Err.Number, Err.Source, Err.Description)
        Resume ErrReturn
    End Function
End Module
