Option Strict Off
Option Explicit On
Imports System.IO
Imports TELVINO.ARMupdtInst.modACIT

Module ARMValUp

  ''' <summary>
  ''' Logon type and provider that IsValidWindowsUser passes to LogonUser to check a password
  ''' against the current Windows account.
  ''' </summary>
  Private Const LOGON32_PROVIDER_DEFAULT As Integer = 0
  Private Const LOGON32_LOGON_INTERACTIVE As Integer = 2
  ''' <summary>
  ''' Win32 LogonUser. It returns True when the system accepts the user, domain and password, and
  ''' fills phToken with a logon token handle.
  ''' </summary>
  Private Declare Auto Function LogonUser Lib "advapi32.dll" (ByVal lpszUsername As String,
   ByVal lpszDomain As String, ByVal lpszPassword As String,
   ByVal dwLogonType As Integer, ByVal dwLogonProvider As Integer,
   ByRef phToken As IntPtr) As Boolean

  ''' <summary>
  ''' Shared status of the readers. ReadLicenseInfo, ReadUserData and IsValidNameAndPass reset it to
  ''' 0 on entry and set it to -1 on any failure, and callers test it right after each call. It is
  ''' also passed ByRef to wDecipher, so deciphering can set it too.
  ''' </summary>
  Private m_iError As Short
  ''' <summary>
  ''' Copied from the iFlags argument in iIsValidARMUserEX, so the reader error messages only appear
  ''' after that entry point has set it.
  ''' </summary>
  Private m_iFlags As Integer 'Set nonzero to display MsgBox debugging messages
  Private m_ySeedKey(127) As Byte

  ''' <summary>
  ''' One licence record as decoded by ReadLicenseInfo. The strings come from fixed-width deciphered
  ''' byte fields, so they can carry trailing padding, which callers Trim or RTrim before comparing.
  ''' </summary>
  Public Structure InvInfoType
    Dim SerNum As String
    Dim TelvinoID As String
    Dim Company As String
    Dim Name As String
    Dim PurchBy As String
    Dim PassWord As String
    Dim CompanyID As Integer
  End Structure

  ''' <summary>
  ''' The fixed string widths 6, 38, 20, 4 and 53 match the byte arrays that ReadUserData reads.
  ''' Len(User) includes them when it works out the record stride in the .USR file, so changing a
  ''' width moves every record after the first.
  ''' </summary>
  Public Structure UserInfoType
    <VBFixedString(6)> Dim TelvinoID As String
    <VBFixedString(38)> Dim Name As String
    <VBFixedString(20)> Dim PassWord As String
    <VBFixedString(4)> Dim UserID As String
    <VBFixedString(53)> Dim LocalPath As String
    Dim Rights As Short
    Dim CompanyID As Integer

    Public Sub Initialize()

      ' Pads each fixed-length field with spaces to its declared width.
      TelvinoID = Space(6)
      Name = Space(38)
      PassWord = Space(20)
      UserID = Space(4)
      LocalPath = Space(53)

    End Sub
  End Structure

  '*******************************************************************************
  ' Function IsValidNameAndPass
  '
  ' Purpose: Determines validation of User Name and Password.
  '******************************************************************************
  Private Function IsValidNameAndPass(ByVal sName As String, ByVal sPassWord As String,
   ByRef iArmVer As Short, ByRef sLicenseeName As String, ByRef sSerNum As String,
   ByRef sTelvinoID As String, ByRef sCompany As String, ByRef sPurchBy As String,
   ByRef sUserID As String, ByRef iRights As Short) As Short

    ' Only entries 1 to n are used. iGetArmLicFiles redimensions this array ByRef and can grow it
    ' beyond 10.
    Dim sFileName(10) As String

    Dim InvInfo As InvInfoType
    Dim UserInfo As UserInfoType
    Dim iLicense As Short, iLicenseCnt As Short, iUserCnt As Short, iLicenseDefaultRights As Short
    Dim sTelvinoIDtoCheck As String, sTemp As String
    Dim iInv As Short, iUser As Short, iValid As Short
    Dim iNumFiles As Short

    ' Results: 0 is a valid sign-in, 1 means no record had a matching name, 2 means a name matched
    ' but the password was rejected, and -1 means a licence file could not be read or failed its
    ' CRC.
    m_iError = 0
    iValid = 1 ' Assume invalid
    sLicenseeName = ""
    sSerNum = ""
    sTelvinoID = ""
    sCompany = ""
    sPurchBy = ""

    sName = sName.Trim
    sPassWord = sPassWord.Trim

    ' Fills sFileName(1..n) with the licence file paths found and returns n.
    iNumFiles = iGetArmLicFiles(sFileName, False)

    ' With no file found, the loop still runs once with an empty path. ReadLicenseInfo then falls
    ' back to ARM.LIC and writes the resolved path back into sFileName(1) ByRef.
    If iNumFiles = 0 Then
      iNumFiles = 1
    ElseIf iNumFiles > 1 Then
      ' Sets the shared MultiUser flag whenever more than one licence file is found.
      MultiUser = True
    End If
    For iInv = 1 To iNumFiles
      iLicense = 1
      Do
        ' Reads record iLicense of the current file and also returns that file's record count, its
        ' complemented rights mask and the detected ARM version.
        Call ReadLicenseInfo(sFileName(iInv), iLicense, InvInfo, iLicenseCnt, iLicenseDefaultRights, iArmVer)
        ' A read or CRC error gives up on the rest of this file with -1. A later file can still
        ' overwrite that result.
        If m_iError Then
          iValid = -1
          Exit Do
        End If

        'Only want to compare one Space Appears
        If String.Compare(sName, InvInfo.Name.Trim, True) <> 0 Then
          ' Replace makes a single pass, so "John  Smith" becomes "John Smith", but four spaces
          ' only shrink to two. sName keeps the collapsed form, so the user-file comparisons below
          ' use it too.
          sTemp = Replace(sName, "  ", " ", , , CompareMethod.Text)
          If String.Compare(sTemp, InvInfo.Name.Trim, True) = 0 Then sName = sTemp
        End If

        ' Name comparisons ignore case.
        If String.Compare(sName, InvInfo.Name.Trim, True) = 0 Then
          Dim bValidUser As Boolean = False
          ' For these installs the typed password is checked against the logged-on Windows account
          ' instead of the stored licence password.
          If IsRalsarex = -1 Or InvInfo.CompanyID = 2 Then
            'Some installs allow anyone with valid windows domain account
            bValidUser = IsValidWindowsUser(sPassWord)
          Else
            ' The stored password is also compared without regard to case, after trimming.
            If String.Compare(sPassWord, InvInfo.PassWord.Trim, True) = 0 Then
              bValidUser = True
            End If
          End If
          If bValidUser Then
            iValid = 0
            UserInfo.UserID = ""
            ' InStr returns the position of "-" and 0 when there is none, so any TelvinoID
            ' containing a dash selects the smaller default of 34.
            If InStr(InvInfo.TelvinoID, "-") Then
              iRights = 34
            Else
              iRights = 162 ' Default rights Admin, Reports, Preference
            End If
            ' iLicenseDefaultRights arrives already complemented. For the demo record, whose
            ' stored rights are 32, the mask is Not 32 = -33, so 162 And -33 = 130 and 34 And -33
            ' = 2.
            iRights = iRights And iLicenseDefaultRights
            Exit Do
          Else
            ' The licence name matched but the password did not. Because iValid is nonzero, this
            ' licence's user file is still searched for the same name.
            iValid = 2
          End If
        End If

        ' m_iError holds only 0 or -1, so Not m_iError is -1 (true) only when the last read
        ' succeeded.
        If iValid <> 0 And Not m_iError Then
          iUser = 1
          Do
            ' The user file is chosen by the TelvinoID of the licence record just read.
            sTelvinoIDtoCheck = InvInfo.TelvinoID
            ' The first read also returns the user count that bounds this loop. If the .USR file
            ' is missing or corrupt, the loop exits at once.
            Call ReadUserData(iUser, UserInfo, sTelvinoIDtoCheck, iUserCnt)
            If m_iError Then Exit Do
            If String.Compare(sName, UserInfo.Name.Trim, True) = 0 Then
              Dim bValidUser As Boolean = False
              If IsRalsarex = -1 Or UserInfo.CompanyID = 2 Then
                'Some installs allow anyone with valid windows domain account
                bValidUser = IsValidWindowsUser(sPassWord)
              Else
                If String.Compare(sPassWord, UserInfo.PassWord.Trim, True) = 0 Then
                  bValidUser = True
                End If
              End If
              If bValidUser Then
                iValid = 0
                sUserID = UserInfo.UserID
                ' The first user record always gets bit 32 added before the licence mask is
                ' applied.
                If iUser = 1 Then
                  UserInfo.Rights = UserInfo.Rights Or 32
                End If
                iRights = UserInfo.Rights And iLicenseDefaultRights
                ' &HFF7F clears bit 128 for dashed IDs. For example, 162 And &HFF7F = 34, which
                ' matches the dashed default above.
                If InStr(InvInfo.TelvinoID, "-") Then
                  iRights = iRights And &HFF7F
                End If
              Else
                iValid = 2
              End If
              ' The first user whose name matches ends the user scan, whether the password passed
              ' or failed.
              Exit Do
            End If
            iUser = iUser + 1
          Loop Until iUser > iUserCnt
          ' Stops reading further records of this licence file once a user was accepted or
          ' rejected.
          If iValid = 0 Or iValid = 2 Then Exit Do
        End If

        iLicense = iLicense + 1
      Loop Until iLicense > iLicenseCnt
      ' Only a success stops the file loop. A result of 2 from one file still lets the next file
      ' be tried.
      If iValid = 0 Then Exit For
    Next

    ' Details come from the last licence record read, which is the matching one for results 0 and
    ' 2.
    If iValid = 0 Or iValid = 2 Then
      '     It shouldn't do any harm to return the Info on an invalid sign-in
      '     I think it will turn out to be a good thing when the password is invalid
      sLicenseeName = RTrim(InvInfo.Name)
      sSerNum = RTrim(InvInfo.SerNum)
      sTelvinoID = RTrim(InvInfo.TelvinoID)
      sCompany = RTrim(InvInfo.Company)
      sPurchBy = RTrim(InvInfo.PurchBy)
    End If

    IsValidNameAndPass = iValid

  End Function

  '*******************************************************************************
  ' Procedure: ReadUserData
  '
  ' Purpose: To read User information.
  '******************************************************************************
  Private Sub ReadUserData(ByVal UserNum As Short, ByRef User As UserInfoType, ByVal sTelvinoID As String, ByRef iUserCnt As Short)
    'Get the user Information
    Dim iFile As Short, iFilePos As Short, iNumBytes As Short, iCRCFromData As Integer, iCRC As Integer
    ' Array sizes match the fixed widths in UserInfoType: 6, 38, 20, 4 and 53 bytes.
    Dim bTemp(5), bNAME(37), bPassWord(19), bUserID(3), bLocalPath(52), Key(7), FileKey(7) As Byte, sFilename As String, sLine As String

    m_iError = 0
    iUserCnt = 0

    ' The user file lives in sProgDirs(10) and is named after the trimmed TelvinoID.
    sFilename = sProgDirs(10) & RTrim(sTelvinoID) & ".USR"

    If Not My.Computer.FileSystem.FileExists(sFilename) Then
      m_iError = -1
      If m_iFlags Then
        sLine = "File Not Found: " & sFilename
        MsgBoxWithLog(sLine)
      End If
      Exit Sub
    End If
    On Error GoTo ProcError
    iFile = iDoFileOpen(11, sFilename)
    If iFile = 0 Then
      m_iError = -1
      If m_iFlags Then
        sLine = "File Not Opened:" & sFilename
        MsgBoxWithLog(sLine)
      End If
      Exit Sub
    End If

    ' The file opens with a 2-byte Short holding the user count XORed with a fixed constant.
    FileGet(iFile, iFilePos, 1)
    iUserCnt = iFilePos Xor 17816
    ' Records start at byte 3, after the count, and each takes Len(User) + 4 bytes, the 4 being a
    ' leading CRC Integer. User 2 therefore starts at 3 + Len(User) + 4.
    iFilePos = 3 + ((UserNum - 1) * (Len(User) + 4))
    ' Only the CRC read is positioned. Each FileGet after it continues from where the previous one
    ' ended, so the order of these reads is the record layout.
    FileGet(iFile, iCRCFromData, iFilePos)

    ' bLocalPath is read to move past its bytes. It is not deciphered and is not part of the CRC.
    FileGet(iFile, bTemp)
    FileGet(iFile, bNAME)
    FileGet(iFile, bPassWord)
    FileGet(iFile, bUserID)
    FileGet(iFile, bLocalPath)

    ' Rights are stored XORed with a fixed constant, which is undone after deciphering.
    FileGet(iFile, User.Rights)

    ' The file is closed before decoding, and iFile is zeroed so CleanUp does not close it again.
    FileClose(iFile)
    iFile = 0
    ' Set file key
    FileKey(0) = Asc("F")
    FileKey(1) = Asc("I")
    FileKey(2) = Asc("L")
    FileKey(3) = Asc("E")
    FileKey(4) = Asc("_")
    FileKey(5) = Asc("K")
    FileKey(6) = Asc("E")
    FileKey(7) = Asc("Y")
    sXorCryptKey(FileKey, Key)
    wCipher(iNumBytes, Key, FileKey)

    ' Decrypt
    wDecipher(bTemp, m_iError)
    User.TelvinoID = sByteToString(bTemp)
    iCRC = CalcCRC32(bTemp, 6, iCRC)
    wDecipher(bNAME, m_iError)
    User.Name = sByteToString(bNAME)
    iCRC = CalcCRC32(bNAME, 38, iCRC)
    wDecipher(bPassWord, m_iError)
    User.PassWord = sByteToString(bPassWord)
    iCRC = CalcCRC32(bPassWord, 20, iCRC)
    wDecipher(bUserID, m_iError)
    User.UserID = sByteToString(bUserID)
    iCRC = CalcCRC32(bUserID, 4, iCRC)
    User.Rights = User.Rights Xor 14378

    ' Check CRC
    If iCRCFromData <> iCRC Then
      m_iError = -1
      If m_iFlags Then
        sLine = "Invalid License file:" & sFilename
        MsgBoxWithLog(sLine)
      End If
    End If

CleanUp:
    If iFile Then FileClose(iFile)
    Exit Sub

ProcError:
    ' Any runtime error during the read is reported as a failed read. CleanUp still closes the
    ' file.
    m_iError = -1
    If m_iFlags Then
      sLine = "Runtime error"
      MsgBoxWithLog(sLine)
    End If
    Resume CleanUp

  End Sub

  '*******************************************************************************
  'Procedure: ReadLicenseInfo
  '
  ' Purpose: Reads License Information from the License File.
  '******************************************************************************
  Private Sub ReadLicenseInfo(ByRef sFileName As String, ByVal InvNum As Short, ByRef Inv As InvInfoType,
   ByRef iLicenseCnt As Short, ByRef iRights As Short, ByRef iARMver As Short)
    Dim iFile As Short, iFilePos As Short, iNumBytes As Short, sTemp As String, iCRCFromData As Integer, iCRC As Integer
    Dim bTemp1(7), bTemp3(5), bTemp4(59), bTemp5(), bTemp6(37), bTemp7(), bTemp8(37), bTemp9() As Byte
    Dim bTemp10(19), bTemp11(0), bTemp12(2), bTemp13(), bTemp14(126) As Byte, [sByte](0) As Byte

    m_iError = 0
    ' An InvNum of 0 or less skips the file entirely and returns the built-in demonstration
    ' record.
    If InvNum > 0 Then
      ' An empty path defaults to ARM.LIC in sProgDirs(10), then in sProgDirs(1). sFileName is
      ' ByRef, so the caller receives the resolved path.
      If Len(RTrim(sFileName)) = 0 Then
        sFileName = sProgDirs(10) & "ARM.LIC"
        If Not My.Computer.FileSystem.FileExists(sFileName) Then
          sFileName = sProgDirs(1) & "ARM.LIC"
        End If
      End If
      If Not My.Computer.FileSystem.FileExists(sFileName) Then
        m_iError = -1
        If m_iFlags Then
          sTemp = "File Not Found: " & sFileName
          MsgBoxWithLog(sTemp)
        End If
        Exit Sub
      End If
      On Error GoTo ProcError
      iFile = iDoFileOpen(11, sFileName)
      If iFile = 0 Then
        m_iError = -1
        If m_iFlags Then
          sTemp = "File Not Opened:" & sFileName
          MsgBoxWithLog(sTemp)
        End If
        Exit Sub
      End If

      FileGet(iFile, iFilePos, 1)
      ' The licence count is stored XORed with a different constant from the user file's.
      iLicenseCnt = iFilePos Xor 13942
      ' Records start at byte 81 and take 174 bytes each: a 4-byte CRC, then fields of 8, 6, 60,
      ' 38, 38 and 20 bytes. Record 3 therefore starts at 81 + 2 × 174 = 429.
      iFilePos = 81 + ((InvNum - 1) * 174)
      FileGet(iFile, iCRCFromData, iFilePos)
      FileGet(iFile, bTemp1)
      FileGet(iFile, bTemp3)
      FileGet(iFile, bTemp4)
      FileGet(iFile, bTemp6)
      FileGet(iFile, bTemp8)
      FileGet(iFile, bTemp10)
      ' Two fixed header areas follow: a 3-byte format marker at byte 5 and a 127-byte rights
      ' table at byte 9.
      FileGet(iFile, bTemp12, 5)
      FileGet(iFile, bTemp14, 9)

      ' Set file key
      ReDim [sByte](UBound(bTemp1))
      ' A copy of the raw serial bytes is kept before bTemp1 is passed to sXorCryptKey.
      bTemp1.CopyTo([sByte], 0)
      wCipher(iNumBytes, [sByte], bTemp11)
      sXorCryptKey([sByte], bTemp1)
      sTemp = sByteToString(bTemp1)
      ' The version defaults to 5. A marker of 252, 252, N with N from 4 to 8, together with the
      ' expected two-character serial prefix, selects version 6 to 10 and strips the prefix. For
      ' example, marker 252 252 7 with a serial starting "9D" gives version 9.
      iARMver = 5
      If bTemp12(0) = 252 And bTemp12(1) = 252 Then
        If bTemp12(2) = 8 Then
          If bTemp1(1) = Asc("E") Then
            If bTemp1(0) = Asc("A") Then
              sTemp = Mid(sTemp, 3)
              iARMver = 10
            End If
          End If
        ElseIf bTemp12(2) = 7 Then
          If bTemp1(1) = Asc("D") Then
            If bTemp1(0) = Asc("9") Then
              sTemp = Mid(sTemp, 3)
              iARMver = 9
            End If
          End If
        ElseIf bTemp12(2) = 6 Then
          If bTemp1(1) = Asc("C") Then
            If bTemp1(0) = Asc("8") Then
              sTemp = Mid(sTemp, 3)
              iARMver = 8
            End If
          End If
        ElseIf bTemp12(2) = 5 Then
          If bTemp1(1) = Asc("B") Then
            If bTemp1(0) = Asc("7") Then
              sTemp = Mid(sTemp, 3)
              iARMver = 7
            End If
          End If
        ElseIf bTemp12(2) = 4 Then
          If bTemp1(1) = Asc("A") Then
            If bTemp1(0) = Asc("6") Then
              sTemp = Mid(sTemp, 3)
              iARMver = 6
            End If
          End If
        End If
      End If

      ' When the structure is reused across records and already holds a serial, LSet pads or cuts
      ' the new serial to that length.
      If Len(Inv.SerNum) = 0 Then
        Inv.SerNum = sTemp
      Else
        Inv.SerNum = LSet(sTemp, Len(Inv.SerNum))
      End If

      ' The CRC covers the deciphered TelvinoID, Company, Name, PurchBy and password, in that
      ' order. The serial bytes are not included.
      wDecipher(bTemp3, m_iError)
      Inv.TelvinoID = sByteToString(bTemp3)
      iCRC = CalcCRC32(bTemp3, 6, iCRC)
      wDecipher(bTemp4, m_iError)
      Inv.Company = sByteToString(bTemp4)
      iCRC = CalcCRC32(bTemp4, 60, iCRC)
      wDecipher(bTemp6, m_iError)
      Inv.Name = sByteToString(bTemp6)
      iCRC = CalcCRC32(bTemp6, 38, iCRC)
      wDecipher(bTemp8, m_iError)
      Inv.PurchBy = sByteToString(bTemp8)
      iCRC = CalcCRC32(bTemp8, 38, iCRC)
      wDecipher(bTemp10, m_iError)
      Inv.PassWord = sByteToString(bTemp10)
      iCRC = CalcCRC32(bTemp10, 20, iCRC)

      ' Rights and the Unicode fields are only read when the record's CRC matches. Otherwise the
      ' read fails with -1.
      If iCRCFromData = iCRC Then
        If bTemp12(0) = 252 And bTemp12(0) = 252 Then
          ' From marker 8 up, rights are 4 table bytes starting at index InvNum - 1, deciphered to
          ' hex text. For example, "00A2" gives &HA2 = 162.
          If bTemp12(2) >= 8 Then
            ReDim bTemp13(3)
            bTemp13(0) = bTemp14(InvNum - 1)
            bTemp13(1) = bTemp14(InvNum)
            bTemp13(2) = bTemp14(InvNum + 1)
            bTemp13(3) = bTemp14(InvNum + 2)
            wDecipher(bTemp13, iErrorFlag)
            sTemp = sByteToString(bTemp13)
            iRights = CShort(Val("&H" & sTemp.Trim))
          ElseIf bTemp12(2) >= 3 Then
            ReDim bTemp13(0)
            bTemp13(0) = bTemp14(InvNum - 1)
            wDecipher(bTemp13, m_iError)
            iRights = bTemp13(0)
          End If
        Else
          ' With no marker, 0 becomes -1 after the final Not, and a mask of -1 leaves the default
          ' rights in IsValidNameAndPass unchanged.
          iRights = 0
        End If
        ' Version 8 and later files carry Unicode versions of Company, Name and PurchBy in a
        ' second block. Each 136-byte entry holds a CRC Integer, then three length-prefixed byte
        ' runs.
        If iARMver >= 8 Then
          iCRC = 0 ' Init to zero before computing
          iFilePos = 429 + ((InvNum - 1) * 136)
          FileGet(iFile, iCRCFromData, iFilePos)
          FileGet(iFile, iFilePos)
          ' A zero length keeps the fixed-width value from the first block. Otherwise the
          ' deciphered bytes are decoded as UTF-16 and replace it.
          If iFilePos > 0 Then
            ReDim bTemp5(iFilePos - 1)
            FileGet(iFile, bTemp5)
            wDecipher(bTemp5, m_iError)
            iCRC = CalcCRC32(bTemp5, iFilePos, iCRC)
            Inv.Company = System.Text.Encoding.Unicode.GetString(bTemp5)
          End If
          FileGet(iFile, iFilePos)
          If iFilePos > 0 Then
            ReDim bTemp7(iFilePos - 1)
            FileGet(iFile, bTemp7)
            wDecipher(bTemp7, m_iError)
            iCRC = CalcCRC32(bTemp7, iFilePos, iCRC)
            Inv.Name = System.Text.Encoding.Unicode.GetString(bTemp7)
          End If
          FileGet(iFile, iFilePos)
          If iFilePos > 0 Then
            ReDim bTemp9(iFilePos - 1)
            FileGet(iFile, bTemp9)
            wDecipher(bTemp9, m_iError)
            iCRC = CalcCRC32(bTemp9, iFilePos, iCRC)
            Inv.PurchBy = System.Text.Encoding.Unicode.GetString(bTemp9)
          End If
        End If
      Else
        m_iError = -1
        If m_iFlags Then
          sTemp = "Invalid License file" & sFileName
          MsgBoxWithLog(sTemp)
        End If
      End If
    Else
      ' The demo record uses rights 32, which become -33 below.
      Inv.Name = "ARM Demonstration"
      Inv.Company = "Contoso Software, Inc."
      Inv.SerNum = "9999"
      Inv.TelvinoID = "G-DEMO"
      iRights = 32
    End If
    ' Every path complements the rights, so the value returned is an inverted mask that callers
    ' And with their defaults.
    iRights = Not iRights

CleanUp:
    If iFile Then FileClose(iFile)
    Exit Sub

ProcError:
    ' Runtime errors beep and fail the read with -1. CleanUp still closes the file.
    Beep()
    m_iError = -1
    If m_iFlags Then
      sTemp = "Run-time error"
      MsgBoxWithLog(sTemp)
    End If
    Resume CleanUp

  End Sub

  ''' <summary>
  ''' Checks the password against the account currently logged on, taken from Environment.UserName
  ''' and UserDomainName, not against any typed name. Name matching is left to the caller.
  ''' </summary>
  Private Function IsValidWindowsUser(ByVal sPass As String) As Boolean
    IsValidWindowsUser = False
    Try
      Dim sDomain As String = System.Environment.UserDomainName
      Dim sUserName As String = System.Environment.UserName
      Dim tokenHandle As New IntPtr(0)
      tokenHandle = IntPtr.Zero
      IsValidWindowsUser = LogonUser(sUserName, sDomain, sPass, LOGON32_LOGON_INTERACTIVE, LOGON32_PROVIDER_DEFAULT, tokenHandle)

    Catch ex As Exception
      IsValidWindowsUser = False
      Beep()
      m_iError = -1
      If m_iFlags Then
        Dim sTemp As String = "Error validation Windows user account."
        MsgBoxWithLog(sTemp)
      End If

    End Try

  End Function

  ''' <summary>
  ''' Returns the number of files found, stored at indexes 1 to that count with index 0 unused.
  ''' Files are listed in search order, which decides the order IsValidNameAndPass tries them.
  ''' </summary>
  Public Function iGetArmLicFiles(ByRef sLicFiles() As String, ByVal bCheckOldDir As Boolean) As Short
    '10-1-14 Now can return up to 10 files
    Dim iCnt As Integer
    Dim sDirectoryName As String = ""
    Try
      ' The caller's array is replaced, so anything it held before is lost.
      ReDim sLicFiles(10)
      Dim sSearchPattern As String = "ARM*.a7l"
      Dim dir As IO.DirectoryInfo
      Dim i, NumberOfDirectories As Integer
      ' The older-version directories, passes 5 to 10, are searched only when asked for and
      ' ARMversion is above 9. Otherwise only the first four passes run.
      If bCheckOldDir And ARMversion > 9 Then
        NumberOfDirectories = 10
      Else
        NumberOfDirectories = 4
      End If
      For i = 1 To NumberOfDirectories
        ' The pattern and directory carry over between passes unless a case reassigns them. Pass 4
        ' searches sProgDirs(1) for "ARM*.lic" because pass 3 set that pattern, and passes 6, 8
        ' and 10 reuse the directory of the pass before them.
        Select Case i
          Case 1
            sDirectoryName = sProgDirs(10)
          Case 2
            sDirectoryName = sProgDirs(1)
          Case 3
            sDirectoryName = sProgDirs(10)
          Case 4
            sDirectoryName = sProgDirs(1)
          Case 5
            sSearchPattern = "ARM*.a7l"
            ' The version 9 and 8 folders are found by rewriting the "A.0" part of the current
            ' folder path.
            sDirectoryName = Replace(sProgDirs(10), "A.0", "9.0")
          Case 6
            sSearchPattern = "ARM*.lic"
          Case 7
            sSearchPattern = "ARM*.a7l"
            sDirectoryName = Replace(sProgDirs(10), "A.0", "8.0")
          Case 8
            sSearchPattern = "ARM*.lic"
          Case 9
            sSearchPattern = "ARM*.a7l"
            sDirectoryName = Replace(sProgDirs(1), "ARM", "ARM8")
          Case 10
            sSearchPattern = "ARM*.lic"
        End Select
        If i = 3 Then sSearchPattern = "ARM*.lic"
        If Len(sDirectoryName) = 0 Then Continue For
        If My.Computer.FileSystem.DirectoryExists(sDirectoryName) Then
          dir = New IO.DirectoryInfo(sDirectoryName)
          If dir.GetFiles(sSearchPattern).Length = 0 Then Continue For
          For Each fi As IO.FileInfo In dir.GetFiles(sSearchPattern)
            iCnt += 1
            ' The array grows 10 slots at a time. The 11th file, for example, makes it 0 to 20.
            If iCnt > UBound(sLicFiles) Then ReDim Preserve sLicFiles(iCnt + 9)
            ' The directory and file name are joined directly, so sProgDirs entries must end with
            ' a path separator.
            sLicFiles(iCnt) = sDirectoryName & fi.Name
          Next
        End If
      Next i

    Catch ex As Exception
      ' Any files found before the exception are still counted and returned.
      MsgBoxWithLog("Error searching for ARM licenses")
    End Try

    Return iCnt
  End Function

  Public Sub TempLicFileMgr(ByVal Op As Short, ByRef sUserName As String, ByRef sPassWord As String)
    '*******************************************************************************
    'Purpose: When ARM is run from a CD with Admin or derived rights,
    'But User does not have dirctory level access (or enough)
    'Write user name and password to a temp file, then read when updating.
    'Call with 0=Delete, 1=Write, 2=Read
    '******************************************************************************
    Dim iFile As Short, sFilePath As String, iNumBytes As Short
    Dim bName() As Byte, bPW() As Byte
    Dim Key(7) As Byte
    Dim FileKey(7) As Byte

    ' The temp file is ARM\ARML.tmp under the user's Temp folder. If Temp is empty, the path stays
    ' empty.
    sFilePath = My.Computer.FileSystem.SpecialDirectories.Temp
    If Len(sFilePath) > 0 Then sFilePath = sTrailingBackslash(1, sFilePath) & "ARM\ARML.tmp"

    If Op = 0 Then 'Delete
      iNumBytes = iDeleteFile(sFilePath)
      Exit Sub
    End If

    ' Reading with no temp file blanks both outputs without opening anything.
    If Op = 2 And Not My.Computer.FileSystem.FileExists(sFilePath) Then
      sUserName = ""
      sPassWord = ""
      Exit Sub
    End If

    On Error GoTo ProcError
    ' Opens with the same mode, 11, that the licence readers use. If the open fails, the outputs
    ' are left unchanged.
    iFile = iDoFileOpen(11, sFilePath)
    If iFile = 0 Then Exit Sub
    ' The same key setup as in ReadUserData, which must come before the wDecipher calls below.
    FileKey(0) = Asc("F")
    FileKey(1) = Asc("I")
    FileKey(2) = Asc("L")
    FileKey(3) = Asc("E")
    FileKey(4) = Asc("_")
    FileKey(5) = Asc("K")
    FileKey(6) = Asc("E")
    FileKey(7) = Asc("Y")
    sXorCryptKey(FileKey, Key)
    wCipher(iNumBytes, Key, FileKey)

    If Op = 1 Then 'Write

    ElseIf Op = 2 Then 'Read
      ' An empty file returns blank credentials.
      If LOF(iFile) = 0 Then
        sUserName = ""
        sPassWord = ""
        GoTo CleanUp
      End If
      ' Layout: a Short byte count, then that many enciphered UTF-16 bytes, repeated for name and
      ' password. A count of 8 decodes to 4 characters.
      FileGet(iFile, iNumBytes)
      ReDim bName(iNumBytes - 1)
      FileGet(iFile, bName)
      wDecipher(bName, m_iError)
      sUserName = System.Text.Encoding.Unicode.GetString(bName)

      FileGet(iFile, iNumBytes)
      ReDim bPW(iNumBytes - 1)
      FileGet(iFile, bPW)
      wDecipher(bPW, m_iError)
      sPassWord = System.Text.Encoding.Unicode.GetString(bPW)
    End If

CleanUp:
    If iFile Then FileClose(iFile)
    Exit Sub

ProcError:
    ' A failed read returns blanks, never partly decoded credentials.
    If Op = 2 Then 'Read
      sUserName = ""
      sPassWord = ""
    End If
    Resume CleanUp

  End Sub

  ''' <summary>
  ''' The public sign-in check. iFlags enables debug messages on the way in and carries the detected
  ''' ARM version back out. The result codes are those of IsValidNameAndPass, plus -1 for a blank
  ''' name or password.
  ''' </summary>
  Public Function iIsValidARMUserEX(ByVal zUser As String, ByVal zPass As String, ByVal zDirectory As String, ByRef zLicenseeName As String, ByRef zSerNum As String, ByRef zTelvinoId As String, ByRef zCompany As String, ByRef zPurchBy As String, ByRef zUserID As String, ByRef iRights As Short, ByRef iFlags As Integer, ByVal CreateLicFile As Integer) As Short

    Dim iValid As Short, sTemp As String
    Dim sLicenseeName As String = ""
    Dim sSerNum As String = ""
    Dim sTelvinoID As String = ""
    Dim sCompany As String = ""
    Dim sPurchBy As String = ""
    Dim sUserID As String = ""

    ' Must be stored before any reader runs so that their messages follow the caller's setting.
    m_iFlags = iFlags

    If iFlags Then
      sTemp = sTemp & "Directory = '" & sProgDirs(1) & "'"
      MsgBoxWithLog(sTemp)
    End If

    Dim iArmVer As Short = 0

    ' A blank name or password returns -1 without touching any licence file.
    If (Len(zUser.Trim) > 0) And (Len(zPass.Trim) > 0) Then
      iValid = IsValidNameAndPass(zUser, zPass, iArmVer, sLicenseeName, sSerNum, sTelvinoID, sCompany, sPurchBy, sUserID, iRights)
      ' Outputs are copied only on success. On a result of 2 the caller's strings keep their old
      ' values, even though the locals were filled.
      If iValid = 0 Then
        zLicenseeName = sLicenseeName
        zSerNum = sSerNum
        zTelvinoId = sTelvinoID
        zCompany = sCompany
        zPurchBy = sPurchBy
        zUserID = sUserID
      End If
    Else
      iValid = -1
    End If

    If iFlags <> 0 Then
      sTemp = "Return Value = " & Str(iValid) & Chr(13)
      sTemp = sTemp & "Licensee = '" & sLicenseeName & "'" & Chr(13)
      sTemp = sTemp & "Serial Number =  '" & sSerNum & "'" & Chr(13)
      sTemp = sTemp & "TELVINO ID = '" & sTelvinoID & "'" & Chr(13)
      sTemp = sTemp & "Company = '" & sCompany & "'" & Chr(13)
      sTemp = sTemp & "Purchased By = '" & sPurchBy & "'" & Chr(13)
      sTemp = sTemp & "User ID = '" & sUserID & "'" & Chr(13)
      sTemp = sTemp & "Rights = " & Str(iRights) & Chr(13)
      sTemp = sTemp & "Version= " & Str(iArmVer)
      MsgBoxWithLog(sTemp)
    End If
    ' Overwrites the flags argument with the version found, which is 0 when no record was read.
    iFlags = iArmVer
    iIsValidARMUserEX = iValid

  End Function

  Public Sub MsgBoxWithLog(ByVal sMsg As String)
    ' Always logs first. The message box appears only in an interactive session, so unattended
    ' runs leave only the log entry.
    WriteToDebugLog(sMsg)
    If Environment.UserInteractive Then MsgBox(sMsg, MsgBoxStyle.OkOnly, "Check for Updates")

  End Sub

  Public Sub WriteToDebugLog(ByVal sMsg As String)
    'Used for debugging in Auto mode when no MsgBoxes are available
    Dim iFile As Short
    ' The log is written only when ARMupdtDebug.txt already exists in sProgDirs(10), so creating
    ' that file turns logging on.
    Dim sFile As String = sProgDirs(10) & "ARMupdtDebug.txt"
    If Not My.Computer.FileSystem.FileExists(sFile) Then Exit Sub
    On Error GoTo ProcError
    iFile = iDoFileOpen(2, sFile)
    If iFile = 0 Then Exit Sub
    ' Each entry is a blank line, a date and time line, then the message.
    PrintLine(iFile)
    'Create our own datetime string, so the dd mm yyyy doesn't confuse users
    Dim sdt As String = Format(Today, "General Date") & Space(2) & Format(TimeOfDay, "Long Time")
    PrintLine(iFile, sdt)
    PrintLine(iFile, sMsg)

CleanUp:
    If iFile Then FileClose(iFile)
    Exit Sub

ProcError:
    ' Logging errors are ignored, and CleanUp closes the file.
    Resume CleanUp
  End Sub

  Public Function FindThisClientInSTLicenseFiles(ByVal ThisClient As modACIT.ClientInfoType) As Boolean
    'This only handles as 8 or 10 licenses  (License object now handles very old formats)
    Dim sFilePath16, sFilePath As String
    ' For example, serial " 1234 " leads to names such as A10S1234.a7l.
    Dim sSerNum As String = Trim(ThisClient.SerNum)
    ' Version 10 looks for A10S files and every other version looks for A8S. Each tries .a7l in
    ' sProgDirs(10) then sProgDirs(1), then .lic in the same order, and the result is whether the
    ' last candidate exists.
    If ARMversion = 10 Then
      sFilePath = "A10S" & sSerNum & ".a7l"
      sFilePath16 = sProgDirs(10) & sFilePath
      If My.Computer.FileSystem.FileExists(sFilePath16) = False Then
        sFilePath16 = sProgDirs(1) & sFilePath
      End If
      If My.Computer.FileSystem.FileExists(sFilePath16) = False Then
        sFilePath = "A10S" & sSerNum & ".lic"
        sFilePath16 = sProgDirs(10) & sFilePath
        If My.Computer.FileSystem.FileExists(sFilePath16) = False Then
          sFilePath16 = sProgDirs(1) & sFilePath
        End If
      End If
      Return My.Computer.FileSystem.FileExists(sFilePath16)

    Else
      sFilePath = "A8S" & sSerNum & ".a7l"
      sFilePath16 = sProgDirs(10) & sFilePath
      If My.Computer.FileSystem.FileExists(sFilePath16) = False Then
        sFilePath16 = sProgDirs(1) & sFilePath
      End If
      If My.Computer.FileSystem.FileExists(sFilePath16) = False Then
        sFilePath = "A8S" & sSerNum & ".lic"
        sFilePath16 = sProgDirs(10) & sFilePath
        If My.Computer.FileSystem.FileExists(sFilePath16) = False Then
          sFilePath16 = sProgDirs(1) & sFilePath
        End If
      End If
      Return My.Computer.FileSystem.FileExists(sFilePath16)

    End If
  End Function

  Public Sub DeleteSTLicenses(ByVal ThisClient As modACIT.ClientInfoType)
    Dim sFileName, sFileNameOnly As String
    Dim sSerNum As String = Trim(ThisClient.SerNum)
    'Delete 10 licenses to make sure version 8 is removed
    If ARMversion >= 9 Then
      sFileNameOnly = "A8S" & sSerNum & ".a7l"
      sFileName = sProgDirs(10) & sFileNameOnly
      iDeleteFile(sFileName)

      sFileName = sProgDirs(1) & sFileNameOnly
      iDeleteFile(sFileName)

      sFileNameOnly = "A8S" & sSerNum & ".lic"
      sFileName = sProgDirs(10) & sFileNameOnly
      iDeleteFile(sFileName)

      sFileName = sProgDirs(1) & sFileNameOnly
      iDeleteFile(sFileName)
    End If

    If ARMversion >= 10 Then
      sFileNameOnly = "A10S" & sSerNum & ".a7l"
      sFileName = sProgDirs(10) & sFileNameOnly
      iDeleteFile(sFileName)

      sFileName = sProgDirs(1) & sFileNameOnly
      iDeleteFile(sFileName)

      sFileNameOnly = "A10S" & sSerNum & ".lic"
      sFileName = sProgDirs(10) & sFileNameOnly
      iDeleteFile(sFileName)

      sFileName = sProgDirs(1) & sFileNameOnly
      iDeleteFile(sFileName)

    End If

  End Sub

  Public Function IsDemoSN(ByVal SN As Integer) As Boolean
    IsDemoSN = False
    ' The range is inclusive: 90000 and 99900 are demo serials, and 99901 is not.
    If (SN >= 90000) And (SN <= 99900) Then IsDemoSN = True
  End Function

  Public Function FindThisClientInLicenseFiles(ByVal ThisClient As modACIT.ClientInfoType) As Integer
    Dim iSerNum As Integer = 0
    Dim sLicenseeName As String = ""
    Dim sSerNum As String = ""
    Dim sTelvinoID As String = ""
    Dim sCompany As String = ""
    Dim sPurchBy As String = ""
    Dim sUserID As String = ""
    Dim lRightsMask As Integer
    Dim iRights As Short
    ' Starts at 0 so no debug messages appear. After the call it holds the detected ARM version,
    ' which is compared with .Version below.
    Dim iFlags As Short = 0
    Dim lName, lPassWord As String
    Dim iValid As Short

    With ThisClient
      lName = .Name
      lPassWord = .PassWord
      ' Returns the serial only when the stored sign-in is accepted and every licence detail
      ' agrees. Otherwise the result is 0.
      iValid = iIsValidARMUserEX(lName, lPassWord, Nothing, sLicenseeName, sSerNum, sTelvinoID, sCompany, sPurchBy, sUserID, iRights, iFlags, 0)
      If iValid = 0 Then
        If .SerNum = Val(sSerNum) Then
          If .TelvinoID = sTelvinoID Then
            If .Company = sCompany Then
              If (Trim(.PurchBy) = Trim(sPurchBy)) Then
                If .Version = iFlags Then
                  If InStr(sTelvinoID, "-") Then
                    lRightsMask = 34
                  Else
                    lRightsMask = 162
                  End If
                  ' The client's rights are masked with the same default as in IsValidNameAndPass
                  ' (34 for dashed IDs, else 162) and must equal the rights the sign-in returned.
                  If (lRightsMask And RightsAsInt(.Rights)) = iRights Then
                    iSerNum = CInt(sSerNum)
                  End If
                End If
              End If
            End If
          End If
        End If
      End If
    End With
    Return iSerNum

  End Function

  Public Sub DeleteSerNumFromLicenseFiles(ByVal ThisClient As modACIT.ClientInfoType)

    Dim i, j As Short
    Dim sFileNames(10) As String
    Dim sFileName As String
    Dim iLicenses As Short
    Dim InvInfo As InvInfoType
    Dim UserInfo As UserInfoType
    Dim iUsers, iRights As Short
    Dim iFound As Integer = 0
    Dim iVersion As Short

    m_iError = 0
    'Need to REALLY search for files in the local directory
    'Don't limit to licenses with Rights, allow any license file to be searched
    i = iGetArmLicFiles(sFileNames, True)
    WriteToDebugLog("Preparing to Delete old/duplicate files" & Str(i))

    ' Cleanup runs only when more than one licence file exists, so a lone file is never deleted.
    If i > 1 Then 'Look in all files including older Ones
      For j = 1 To i
        iLicenses = 1
        Do
          sFileName = sFileNames(j)
          WriteToDebugLog("License File " & Str(j) & " = " & sFileName)
          ' iUsers receives the record count of the file. A read or CRC error skips the rest of
          ' that file.
          Call ReadLicenseInfo(sFileName, iLicenses, InvInfo, iUsers, iRights, iVersion)
          If m_iError Then Exit Do
          WriteToDebugLog("Serial Number = " & InvInfo.SerNum)
          If ThisClient.SerNum = Val(InvInfo.SerNum) Then
            ' Only the first record that fully matches is kept. An exact duplicate found later
            ' fails the iFound test, and its file is deleted.
            If (ThisClient.TelvinoID = InvInfo.TelvinoID) AndAlso
               (ThisClient.Company = InvInfo.Company) AndAlso
               (Trim(ThisClient.PurchBy) = Trim(InvInfo.PurchBy)) AndAlso
               (ThisClient.Version = iVersion) AndAlso
               (RightsAsInt(ThisClient.Rights) = iRights) AndAlso
               (iFound = 0) Then
              iFound = -1 'Found and don't Delete this one
              WriteToDebugLog("Matches")
            Else      'Old or duplicate license so deleted
              WriteToDebugLog("Deleted: ")
              WriteToDebugLog("GDMID = " & (ThisClient.TelvinoID = InvInfo.TelvinoID).ToString)
              WriteToDebugLog("Company = " & (ThisClient.Company = InvInfo.Company).ToString)
              WriteToDebugLog("PurchBy = '" & ThisClient.PurchBy & "'")
              WriteToDebugLog("PurchBy = '" & InvInfo.PurchBy & "'")
              WriteToDebugLog("Ver = " & (ThisClient.Version = iVersion).ToString)
              WriteToDebugLog("Rights = " & (RightsAsInt(ThisClient.Rights) = iRights).ToString)
              WriteToDebugLog("Found = " & (iFound = 0).ToString)
              ' Deleting the file ends the scan of its records, and the loop moves on to the next
              ' file.
              iDeleteLicense(sFileName)
              Exit Do
            End If
          ElseIf ThisClient.SerNum = 7965 AndAlso Val(InvInfo.SerNum) = 7518 Then
            'Version 5 for one customer was apparently messed up
            'The license file that was read has the wrong serial number 7518 instead of 7965 which is in the Users.Dbf file
            'It should have been deleted when the new license was added, but due to the serial number being wrong, it wasn't deleted
            iDeleteLicense(sFileName)
            Exit Do
          ElseIf ThisClient.SerNum = 7967 AndAlso Val(InvInfo.SerNum) = 7561 Then
            'Same as above for another customer
            iDeleteLicense(sFileName)
            Exit Do
          ElseIf ThisClient.SerNum = 7966 AndAlso Val(InvInfo.SerNum) = 7707 Then
            'Same as above
            iDeleteLicense(sFileName)
            Exit Do
          Else
            WriteToDebugLog("Wrong Serial Number")
          End If
          iLicenses = iLicenses + 1
        Loop Until iLicenses > iUsers
      Next j
    End If

  End Sub

  ''' <summary>
  ''' Returns -1 when the file is missing or its attributes cannot be read or changed. Otherwise it
  ''' returns 0.
  ''' </summary>
  Public Function iDeleteLicense(ByRef sFileName As String) As Short
    Dim iTempAttributes As Short

    If Not My.Computer.FileSystem.FileExists(sFileName) Then
      iDeleteLicense = -1
      Exit Function
    End If
    On Error GoTo ProcError
    iTempAttributes = GetAttr(sFileName)

    ' The read-only bit is cleared first so the delete is not refused. Subtracting it is exact
    ' because the bit is known to be set.
    If (iTempAttributes And FileAttribute.ReadOnly) Then
      iTempAttributes = iTempAttributes - FileAttribute.ReadOnly
      SetAttr(sFileName, iTempAttributes)
    End If
    Call iDeleteFile(sFileName) ' Will fail silently if doesn't exist.

CleanUp:
    Exit Function

ProcError:
    iDeleteLicense = -1
    Resume CleanUp

  End Function

  Public Function C7cloudLocation(ByVal GDMID As String) As String

    Dim sTempFile As String = ""
    Dim sC4uLoc As String = ""
    ' Looks in sProgDirs(10) for c7_<GDMID>.lic first, then .a7l.
    Dim sTemp As String = sProgDirs(10) & "c7_" & GDMID & ".lic"
    If My.Computer.FileSystem.FileExists(sTemp) Then
      sTempFile = sTemp
    Else
      sTemp = sProgDirs(10) & "c7_" & GDMID & ".a7l"
      If My.Computer.FileSystem.FileExists(sTemp) Then
        sTempFile = sTemp
      End If
    End If
    ' Reads only when one of the two files was found. The location is returned only if the GDMID
    ' stored in the file matches exactly, case included; otherwise the result is empty.
    If IsNullString(sTempFile) = 0 Then
      Dim sAccessKey As String = ""
      Dim sSecretKey As String = ""
      Dim sGDMID As String = ""
      ReadCloudLicenseInfo(sTempFile, 7, sAccessKey, sSecretKey, sC4uLoc, sGDMID)
      If String.Compare(GDMID, sGDMID) = 0 Then Return sC4uLoc
    End If
    Return ""

  End Function

  Public Sub ReadCloudLicenseInfo(ByVal sFileName As String, ByVal iConfigID As Integer, ByRef sAccessKey As String, ByRef sSecretKey As String, ByRef sC4uLoc As String, ByRef sGDMID As String)

    Dim iID As Short, sKey, sInput As String
    Dim sPW As String = "<DEFAULT_FILE_PASSWORD>"
    Dim sSetupFiles() As String
    Dim FE As New ARMEncrypt.FileEncryptor

    Try
      ' Config IDs 6 and 7 select their own passwords. Any other ID uses the default one.
      If iConfigID = 6 Then
        sPW = "<UPDATE_SERVER_FILE_PASSWORD>"
      ElseIf iConfigID = 7 Then
        sPW = "<NET_LICENSE_FILE_PASSWORD>"
      End If

      FE.SetKey(sPW)
      ' The whole file is decrypted to text and then split into lines on carriage returns, with
      ' any stray CR or LF removed from each line.
      sInput = FE.Decrypt(sFileName)
      sSetupFiles = sInput.Split(ControlChars.Cr)
      For iID = 0 To sSetupFiles.GetUpperBound(0)
        sInput = sSetupFiles(iID).Replace(vbCr, "").Replace(vbLf, "")
        If IsNullString(sInput) Then Continue For
        ' sParseLine separates the key, and the text left in sInput is stored under it. Unknown
        ' keys are ignored, and a repeated key keeps its last value.
        sKey = sParseLine(sInput, 61)
        If sKey = "AccessID" Then
          sAccessKey = sInput
        ElseIf sKey = "SecretKey" Then
          sSecretKey = sInput
        ElseIf sKey = "GDMID" Then
          sGDMID = sInput
        ElseIf sKey = "Check4UpdatesLoc" Then
          sC4uLoc = sInput
        End If
      Next
    Catch ex As Exception
      ' On any error the three values are cleared, but sGDMID keeps whatever was set, so
      ' C7cloudLocation's GDMID comparison decides whether a location is returned.
      sAccessKey = ""
      sSecretKey = ""
      sC4uLoc = ""
    End Try

  End Sub


End Module
