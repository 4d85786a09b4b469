' Builds encrypted binary license files (.a7l) in the temp folder from client records.
' WriteARMLicense pads the client fields to fixed widths and turns the rights letter into an
' integer. It then gets a versioned path from sBuildLicFileName, which deletes any existing file.
' SaveLicenseInfo opens that path and SaveLicense writes a header, a rights block, a fixed-size
' issued block and a length-prefixed client block at offsets derived from the invoice number.
' WriteSTLicense instead has SaveAccLicense fill a 244-byte file with random bytes and overlay
' version, key, CRC and serial fields. Both paths report through the shared iErrorFlag and record
' the file path in ARM_a7l or ST_a7l.
Imports System.IO.Compression
Imports System.Text
Imports ADODB
Module modGDMinst
    ''' <summary>
    ''' Fixed-width license fields whose widths (8, 6, 60, 38, 38, 20) match the byte buffers and
    ''' CRC lengths in SaveLicense. Call Initialize before filling the fields, because
    ''' WriteARMLicense pads each field to Len of its current value, and that length is 0 without
    ''' Initialize.
    ''' </summary>
    Public Structure InvInfoType
        Dim SerNum As String
        Dim TelvinoID As String
        Dim Company As String
        Dim Name As String
        Dim PurchBy As String
        Dim PassWord As String
        Sub Initialize()
            SerNum = Space(8)
            TelvinoID = Space(6)
            Company = Space(60)
            Name = Space(38)
            PurchBy = Space(38)
            PassWord = Space(20)
        End Sub
    End Structure
    ''' <summary>
    ''' Chooses a file prefix by program and version, then appends the serial. For example, program
    ''' 1 with version 8 falls to "&gt;= 6" and serial 123 gives path &amp; "ARM123.a7l". Program 2
    ''' with ST version 9 gives "A8S". Any other program ID gives no prefix. sLicensePath must end
    ''' with a separator.
    ''' </summary>
    Public Function sBuildLicFileName(iProgramID As Integer, ByRef sLicensePath As String, iARMversion As Integer, iSTversion As Integer, SerNum As Integer) As String
        Dim sDefinedPart As String = ""
        Dim sFileNamePart As String = ""
        If iProgramID = 1 Then
            If iARMversion = 10 Then
                sDefinedPart = "ARM10-"
            ElseIf iARMversion = 9 Then
                sDefinedPart = "ARM9-"
            ElseIf iARMversion >= 6 Then
                sDefinedPart = "ARM"
            Else
                sDefinedPart = "PRM"
            End If
        ElseIf iProgramID = 2 Then
            If iSTversion >= 10 Then
                sDefinedPart = "A10S"
            ElseIf iSTversion >= 8 Then
                sDefinedPart = "A8S"
            ElseIf iSTversion >= 7 Then
                sDefinedPart = "A7S"
            ElseIf iSTversion >= 6 Then
                sDefinedPart = "AST"
            Else
                sDefinedPart = "ST"
            End If
        End If
        sFileNamePart = sLicensePath & sDefinedPart & SerNum.ToString & ".a7l"
        ' Deleting the old file means SaveLicense sees an empty file (LOF < 80) and writes a fresh
        ' header.
        If My.Computer.FileSystem.FileExists(sFileNamePart) Then _
            iDeleteFile(sFileNamePart)
        sBuildLicFileName = sFileNamePart
    End Function
    ''' <summary>
    ''' Opens the file in binary mode and hands the file number to SaveLicense. Any runtime error
    ''' sets iErrorFlag to -1, shows the error number and path, and resumes at the close step. Error
    ''' 75 adds a read-only note to the message.
    ''' </summary>
    Public Sub SaveLicenseInfo(InvNum As Integer, sFileName As String, ByRef OrigInv As InvInfoType, iRights As Integer, iARMversion As Integer)
        Dim Fr As Integer
        Dim sMsg As String = ""
        iErrorFlag = 0
        On Error GoTo LicenseFileError
        Fr = FreeFile()
        FileOpen(Fr, sFileName, OpenMode.Binary)
SaveL:
        'iErrorFlag is an output parameter
        SaveLicense(InvNum, OrigInv, Fr, iRights, iARMversion)
BadSaveL:
        ' Reached on both the normal and the error path, so the file number is released either
        ' way.
        If Fr <> 0 Then FileClose(Fr)
        Exit Sub
LicenseFileError:
        iErrorFlag = -1   'licence file may be locked by an old version
        sMsg = "Error #" & Str(Err.Number) & " writing license file:" & Environment.NewLine & sFileName
        If Err.Number = 75 Then _
            sMsg &= Environment.NewLine & "(this is marked in Windows as a read-only file)"
        MessageBox.Show(sMsg, Application.ProductName)
        Resume BadSaveL
    End Sub
    ''' <summary>
    ''' Writes one invoice's records into an open binary file. Header: bytes 1 and 3 hold XOR-masked
    ''' Short counters, and bytes 5–7 hold 252, 252 and a version code. The rights block starts at 8
    ''' + InvNum. The issued block starts at 81 + (InvNum−1)·174. The client block starts at 429 +
    ''' (InvNum−1)·136. Positions are 1-based.
    ''' </summary>
    Public Sub SaveLicense(InvNum As Integer, ByRef OrigInv As InvInfoType, Fr As Integer, iRights As Integer, iArmVer As Integer)
        Dim iErrChk As Short
        Dim iCipherOpt As Short
        Dim sEncrPass As String, sTempPass As String
        Dim Fmaj6Ver As Short
        Dim ARMnumChars As Integer
        Dim wTemp As Short
        Dim FileCRC As Integer
        Dim sText As String, bTextBin As Byte()
        Dim bKey() As Byte, bCipKey(), bCipReg() As Byte, bCipComp() As Byte, bCipNam() As Byte, bCipPurch() As Byte
        Dim bCipPass() As Byte, bMisc() As Byte
        Dim bTmpSerNum() As Byte
        Dim bNewKey() As Byte
        Dim bcharSerNum As Byte, bArrSerNum() As Byte

        ReDim bKey(7), bCipReg(5), bCipComp(59), bCipNam(37), bCipPurch(37)
        ReDim bCipPass(19), bCipKey(0)
        ReDim bMisc(2), bArrSerNum(9)
        ReDim bTmpSerNum(126)
        sTempPass = Space(127)
        sEncrPass = OrigInv.SerNum
        ' Prefixes the serial with two characters computed from a letter. Version 10 gives
        ' Chr(69−4)="A", so "AE" & serial. Version 9 gives Chr(68−11)="9", so "9D" & serial.
        ' Versions 8, 7 and 6 give "8C", "7B" and "6A". Version 5 adds no prefix.
        If iArmVer = 10 Then
            bcharSerNum = Asc("E")
            sEncrPass = Chr(bcharSerNum - 4).ToString & Chr(bcharSerNum).ToString & sEncrPass
        ElseIf iArmVer = 9 Then
            bcharSerNum = Asc("D")
            sEncrPass = Chr(bcharSerNum - 11).ToString & Chr(bcharSerNum).ToString & sEncrPass
        ElseIf iArmVer = 8 Then
            bcharSerNum = Asc("C")
            sEncrPass = Chr(bcharSerNum - 11).ToString & Chr(bcharSerNum).ToString & sEncrPass
        ElseIf iArmVer = 7 Then
            bcharSerNum = Asc("B")
            sEncrPass = Chr(bcharSerNum - 11).ToString & Chr(bcharSerNum).ToString & sEncrPass
        ElseIf iArmVer = 6 Then
            bcharSerNum = Asc("A")  'special case
            sEncrPass = Chr(bcharSerNum - 11).ToString & Chr(bcharSerNum).ToString & sEncrPass
        End If
        ReDim bNewKey(0)
        ARMEncrypt.StringToByte(sEncrPass, bNewKey)
        ' Versions other than 5 derive a 10-byte array and keep its first 8 bytes as the key.
        ' Version 5 derives bKey directly.
        If iArmVer <> 5 Then
            REM encrypt with current routine
            ARMEncrypt.sXorCryptKey(bNewKey, bArrSerNum)
            For iErrChk = 1 To 8 'copy first 8 bytes to head of array
                bKey(iErrChk - 1L) = bArrSerNum(iErrChk - 1L)
            Next
        Else 'original 5.x code
            ARMEncrypt.sXorCryptKey(bNewKey, bKey)
        End If
        ARMEncrypt.wCipher(iCipherOpt, bKey, bCipKey)
        ' Each field's CRC is taken on the plaintext before it is enciphered. FileCRC chains
        ' TelvinoID, Company, Name, PurchBy and PassWord in that order, so a reader must recompute
        ' in the same order.
        ARMEncrypt.StringToByte(OrigInv.TelvinoID, bCipReg)
        FileCRC = CalcCRC32(bCipReg, 6, FileCRC)
        ARMEncrypt.wEncipher(bCipReg, iErrorFlag)
        ARMEncrypt.StringToByte(OrigInv.Company, bCipComp)
        FileCRC = CalcCRC32(bCipComp, 60, FileCRC)
        Call ARMEncrypt.wEncipher(bCipComp, iErrorFlag)
        ARMEncrypt.StringToByte(OrigInv.Name, bCipNam)
        FileCRC = CalcCRC32(bCipNam, 38, FileCRC)
        Call ARMEncrypt.wEncipher(bCipNam, iErrorFlag)
        ARMEncrypt.StringToByte(OrigInv.PurchBy, bCipPurch)
        FileCRC = CalcCRC32(bCipPurch, 38, FileCRC)
        Call ARMEncrypt.wEncipher(bCipPurch, iErrorFlag)
        ARMEncrypt.StringToByte(OrigInv.PassWord, bCipPass)
        FileCRC = CalcCRC32(bCipPass, 20, FileCRC)
        Call ARMEncrypt.wEncipher(bCipPass, iErrorFlag)
        ' Rights are stored complemented. RightsAsInt's "U" (−33) becomes 32, "R" (−256) becomes
        ' 255, and the default (−1) becomes 0.
        iRights = Not (iRights)
        If iArmVer < 10 Then
            bTmpSerNum(0) = iRights
        Else
            sText = Hex(iRights)
            sText = Space(4 - sText.Length) & sText
            ARMEncrypt.StringToByte(sText, bTmpSerNum)
            ReDim Preserve bTmpSerNum(126)
        End If
        ARMEncrypt.wEncipher(bTmpSerNum, iErrorFlag)

        'Get instance value before we change it
        If LOF(Fr) < 80 Then 'empty file; no HEADER
            'Need to write header with first serial number counter
            'Write regular SN counter
            wTemp = 0
            Fmaj6Ver = wTemp Xor 13942
            FilePut(Fr, Fmaj6Ver, 1L)

            'Write ARM-P only SN counter;
            ' 1 in file is an unassigned serial number, which is filtered out by the reader when mixed with lower values
            wTemp = 1
            Fmaj6Ver = wTemp Xor &H14A9
            FilePut(Fr, Fmaj6Ver, 3L)
            FilePut(Fr, bTmpSerNum, 5L, False, False)
        End If

        ' Unmasks the stored counter and raises it only when InvNum is larger, so it holds the
        ' highest invoice number written. For example, stored 0 with InvNum 1 writes 1 Xor 13942.
        FileGet(Fr, Fmaj6Ver, 1L)
        wTemp = Fmaj6Ver Xor 13942
        If InvNum > wTemp Then
            'Write new serial number counter
            wTemp = CShort(InvNum)
            Fmaj6Ver = wTemp Xor 13942
            FilePut(Fr, Fmaj6Ver, 1L)
        End If

        'ARMNum
        bMisc(0) = 252
        bMisc(1) = 252
        ' For versions 6 to 10 the code is version − 2 (10→8 … 6→4). Any other version gets 3.
        If iArmVer = 10 Then
            wTemp = 8
        ElseIf iArmVer = 9 Then
            wTemp = 7
        ElseIf iArmVer = 8 Then
            wTemp = 6
        ElseIf iArmVer = 7 Then
            wTemp = 5
        ElseIf iArmVer = 6 Then
            wTemp = 4
        Else
            wTemp = 3
        End If
        bMisc(2) = wTemp
        FilePut(Fr, bMisc, 5L, False, False)

        'Rights block
        Call FilePut(Fr, bTmpSerNum, 8L + InvNum, False, False)

        'Issued block
        Fmaj6Ver = 81 + (InvNum - 1L) * 174
        FilePut(Fr, FileCRC, CLng(Fmaj6Ver))
        Call FilePut(Fr, bKey, , False, False)
        Call FilePut(Fr, bCipReg, , False, False)
        Call FilePut(Fr, bCipComp, , False, False)
        Call FilePut(Fr, bCipNam, , False, False)
        Call FilePut(Fr, bCipPurch, , False, False)
        Call FilePut(Fr, bCipPass, , False, False)

        'Client data block
        FileCRC = 0
        sText = OrigInv.Company.Trim
        ARMnumChars = Len(sText)
        If ARMnumChars > 0 Then
            bTextBin = System.Text.Encoding.Unicode.GetBytes(sText)
            ReDim bCipComp(ARMnumChars * 2 - 1L)
            For wTemp = 0 To CShort(UBound(bTextBin))
                bCipComp(wTemp) = bTextBin(wTemp)
            Next
            FileCRC = CalcCRC32(bCipComp, bCipComp.GetUpperBound(0) + 1, FileCRC)
            Call ARMEncrypt.wEncipher(bCipComp, iErrorFlag)
        Else
            ReDim bCipComp(0)
        End If

        sText = OrigInv.Name.Trim
        ARMnumChars = Len(sText)
        If ARMnumChars > 0 Then
            bTextBin = System.Text.Encoding.Unicode.GetBytes(sText)
            ReDim bCipNam(ARMnumChars * 2 - 1L)
            For wTemp = 0 To CShort(bTextBin.GetUpperBound(0))
                bCipNam(wTemp) = bTextBin(wTemp)
            Next
            FileCRC = CalcCRC32(bCipNam, bCipNam.GetUpperBound(0) + 1, FileCRC)
            Call ARMEncrypt.wEncipher(bCipNam, iErrorFlag)
        Else
            ReDim bCipNam(0)
        End If

        sText = OrigInv.PurchBy.Trim
        ARMnumChars = Len(sText)
        If ARMnumChars > 0 Then
            bTextBin = System.Text.Encoding.Unicode.GetBytes(sText)
            ReDim bCipPurch(ARMnumChars * 2 - 1L)
            For wTemp = 0 To CShort(bTextBin.GetUpperBound(0))
                bCipPurch(wTemp) = bTextBin(wTemp)
            Next
            FileCRC = CalcCRC32(bCipPurch, bCipPurch.GetUpperBound(0) + 1, FileCRC)
            Call ARMEncrypt.wEncipher(bCipPurch, iErrorFlag)
        Else
            ReDim bCipPurch(0)
        End If
        ' The client block stride is 136. The CRC is written first, then each text follows as a
        ' Short length and its bytes.
        wTemp = 429 + (InvNum - 1L) * 136
        FilePut(Fr, FileCRC, CLng(wTemp))

        wTemp = CShort(bCipComp.GetUpperBound(0) + 1)
        ' UTF-16 output always has an even length, so a length of 1 can only be the empty
        ' placeholder. It is stored as length 0 with no bytes after it.
        If wTemp <= 1 Then wTemp = 0
        FilePut(Fr, wTemp)
        If wTemp > 1 Then FilePut(Fr, bCipComp)

        wTemp = CShort(bCipNam.GetUpperBound(0) + 1)
        If wTemp <= 1 Then wTemp = 0
        FilePut(Fr, wTemp)
        If wTemp > 1 Then FilePut(Fr, bCipNam)

        wTemp = CShort(bCipPurch.GetUpperBound(0) + 1)
        If wTemp <= 1 Then wTemp = 0
        FilePut(Fr, wTemp)
        If wTemp > 1 Then FilePut(Fr, bCipPurch)

    End Sub
    ''' <summary>
    ''' Copies client fields, each trimmed at the start and LSet to its fixed width, so longer text
    ''' is cut and shorter text is space-padded. It always writes invoice 1 with ST version 8 to the
    ''' temp folder. SaveLicenseInfo traps its own errors, so check iErrorFlag for write failures.
    ''' Errors raised here are logged through MsgBoxWithLog.
    ''' </summary>
    Public Sub WriteARMLicense(ThisClient As ClientInfoType)
        Dim AppTitle As String

        AppTitle = ThisClient.TelvinoID & ThisClient.SerNum.ToString
        If (ThisClient.AddIns And 1) <> 0 Then AppTitle &= ",ST"
        On Error GoTo LicError
        Dim InvReg As InvInfoType = Nothing
        InvReg.Initialize()
        Dim ARMRights As Integer
        Dim strSerialNum As String = ThisClient.TelvinoID.Trim
        Dim strARMnum As String = ThisClient.SerNum.ToString
        Dim sNewLicense As String = ""
        InvReg.SerNum = LSet(ThisClient.SerNum.ToString, Len(InvReg.SerNum))
        InvReg.TelvinoID = LSet(ThisClient.TelvinoID.TrimStart, Len(InvReg.TelvinoID))
        InvReg.Company = LSet(ThisClient.Company.TrimStart, Len(InvReg.Company))
        InvReg.Name = LSet(ThisClient.Name.TrimStart, Len(InvReg.Name))
        InvReg.PurchBy = LSet(ThisClient.PurchBy.TrimStart, Len(InvReg.PurchBy))
        InvReg.PassWord = LSet(ThisClient.PassWord.TrimStart, Len(InvReg.PassWord))
        ARMRights = RightsAsInt(ThisClient.Rights)
        sNewLicense = sBuildLicFileName(1, System.IO.Path.GetTempPath, ThisClient.Version, 8, ThisClient.SerNum)
        SaveLicenseInfo(1, sNewLicense, InvReg, ARMRights, ThisClient.Version)

        ARM_a7l = sNewLicense
LicDone:
        Exit Sub
LicError:
        ARMValUp.MsgBoxWithLog("Error Writing ARM License")
        Resume LicDone
    End Sub
    ''' <summary>
    ''' Writes a file only when ARMversion is 9 (as ST version 8) or 10 (as ST version 10). After a
    ''' successful write the file is marked read-only.
    ''' </summary>
    Public Function WriteSTLicense(ThisClient As ClientInfoType) As Integer
        Dim EmptySt As String
        On Error GoTo STError

        Dim SerNum As String = ThisClient.SerNum.ToString
        Dim strNumber As String = ThisClient.TelvinoID.Trim

        Dim strRegKey As String = ""
        If ARMversion = 9 Then
            Call SaveAccLicense(2, SerNum, System.IO.Path.GetTempPath, EmptySt, 8)
        ElseIf ARMversion = 10 Then
            Call SaveAccLicense(2, SerNum, System.IO.Path.GetTempPath, EmptySt, 10)
        End If
        ST_a7l = EmptySt
        If Not iErrorFlag Then
            Dim fi As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(EmptySt)
            fi.IsReadOnly = True
        End If
STDone:
        Exit Function
STError:
        ARMValUp.MsgBoxWithLog("Error Writing ST License")
        Resume STDone
    End Function
    ''' <summary>
    ''' Writes an accessory license. A null serial or an accessory ID other than 2 or 3 sets
    ''' iErrorFlag to −1 and writes nothing.
    ''' </summary>
    Private Sub SaveAccLicense(iAccID As Integer, ByRef sSerialNum As String, ByRef sFilePath As String, ByRef sFileName As String, iSTversion As Integer)
        Dim Fr As Integer
        Dim sRegKey As String = ""
        Dim iTotalCRC As Integer
        Dim iCipherOpt As Integer

        Dim strARMSN As String
        Dim strSerialNum As String
        Dim bAppName() As Byte
        Dim bSerialNumber() As Byte
        Dim bEncrOut() As Byte
        Dim InvReg As InvInfoType = Nothing
        InvReg.Initialize()

        If IsNullString(sSerialNum) Then
            iErrorFlag = -1
            Exit Sub
        Else
            iErrorFlag = 0
        End If
        If iAccID = 2 Then
            If iSTversion = 10 Then
                sRegKey = "a10S"
            ElseIf iSTversion = 8 Then
                sRegKey = "A8s"
            ElseIf iSTversion = 7 Then
                sRegKey = "a7S"
            ElseIf iSTversion = 6 Then
                sRegKey = "aSt"
            Else
                sRegKey = "sT"
            End If
        ElseIf iAccID = 3 Then
            sRegKey = "AgM"
        Else
            iErrorFlag = -1
            Exit Sub
        End If
        ' Right-aligns the serial in 8 spaces, then overwrites the start with the key. For
        ' example, "A8s" with serial "123" gives "     123" and then "A8s  123". The file name
        ' uppercases key & serial, giving "A8S123.a7l".
        strARMSN = sSerialNum.Trim
        strSerialNum = New String(" "c, 8)
        strSerialNum = RSet(strARMSN, strSerialNum.Length)
        Mid(strSerialNum, 1) = sRegKey
        sRegKey &= sSerialNum
        ReDim bAppName(7)
        ARMEncrypt.StringToByte(strSerialNum, bAppName)
        ReDim bEncrOut(0)
        ARMEncrypt.wCipher(iCipherOpt, bAppName, bEncrOut)
        ' The CRC chains the 8-byte key field and then the padded serial, both in plaintext. It is
        ' written at byte 245.
        iTotalCRC = CalcCRC32(bAppName, bAppName.Length, iTotalCRC)

        InvReg.SerNum = LSet(sSerialNum, Len(InvReg.SerNum))
        strSerialNum = InvReg.SerNum
        ReDim bSerialNumber(0)
        ARMEncrypt.StringToByte(strSerialNum, bSerialNumber)
        iTotalCRC = CalcCRC32(bSerialNumber, bSerialNumber.Length, iTotalCRC)
        ARMEncrypt.wEncipher(bSerialNumber, iErrorFlag)

        sFileName = sFilePath & sRegKey.ToUpper & ".a7l"
        If My.Computer.FileSystem.FileExists(sFileName) Then _
            iDeleteFile(sFileName)
        Fr = FreeFile()
        FileOpen(Fr, sFileName, OpenMode.Binary)
        ReDim bEncrOut(243)
        ' Randomize seeds from the timer, so the 244 filler bytes (each 0–254) differ per run. The
        ' later writes at bytes 5, 128, 245 and 249 overlay this filler.
        Randomize()
        Dim i As Integer
        For i = 1 To 244
            bEncrOut(i - 1L) = CByte(Int(Rnd() * 255))
        Next i
        ARMEncrypt.wEncipher(bEncrOut, iErrorFlag)
        FilePut(Fr, bEncrOut, 1L, False, False)
        Dim bMisc(2) As Byte
        bMisc(0) = 252 : bMisc(1) = 252
        ' Versions other than 10 and 8 leave the version byte at 0.
        If iSTversion = 10 Then
            bMisc(2) = 4
        ElseIf iSTversion = 8 Then
            bMisc(2) = 3
        End If
        FilePut(Fr, bMisc, 5L, False, False)

        strSerialNum = InvReg.SerNum
        ARMEncrypt.StringToByte(strSerialNum, bEncrOut)
        Dim bSTNum(0) As Byte
        ARMEncrypt.sXorCryptKey(bEncrOut, bSTNum)
        FilePut(Fr, bSTNum, 128L, False, False)
        'Write out 4-byte CRC
        FilePut(Fr, iTotalCRC, 245L)
        FilePut(Fr, bSerialNumber, 249L, False, False)

        FileClose(Fr)
    End Sub
    ''' <summary>
    ''' Maps a rights letter to a value that SaveLicense complements. U→32, R→255, T→288, G→512,
    ''' C→2048, and any other string (including empty) →0.
    ''' </summary>
    Public Function RightsAsInt(RightsAsStr As String) As Integer
        Dim retRights As Integer
        Select Case RightsAsStr
            Case "U"
                retRights = -33
            Case "R"
                retRights = -256
            Case "T"
                retRights = -289
            Case "G"
                retRights = -513
            Case "C"
                retRights = -2049
            Case Else
                retRights = -1
        End Select
        Return retRights
    End Function
End Module
