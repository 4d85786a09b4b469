''' <summary>
''' Loads one client license record from an ADO recordset, deciphering hex-text and binary columns
''' with the ARMEncrypt XOR cipher and resolving company indexes through CompInfo, then checks the
''' record with a running CRC over its fields. Each encrypt or decrypt helper first calls wCipher
''' with the same 8-byte pass key and a one-element seed. This resets the shared module key and
''' replaces any key installed earlier, such as by SetupStyCipherKey. Because the key is rebuilt
''' identically every time, EncryptString is deterministic, which lets BuildQueryForInv_Name_2017
''' match a stored encrypted name by equality.
''' </summary>
Module modARMclients_2017
    Public Sub ReadClientARMinfoFromDB_2017(ByRef ThisClient As modACIT.ClientInfoType, ByVal ado_RS As ADODB.Recordset)
        ThisClient.TelvinoID = DecryptString(sGetdbString(ado_RS, "GDMID"))
        ThisClient.SerNum = GetdbInteger(ado_RS, "SN")
        ThisClient.Version = CInt(Val(sGetdbString(ado_RS, "Ver")))
        ThisClient.CompanyID = GetdbInteger(ado_RS, "Company_ID_SEQ")
        ThisClient.Company = GetCompanyName(GetdbInteger(ado_RS, "Company_Idx"))
        ThisClient.PurchBy = GetCompanyName(GetdbInteger(ado_RS, "Purch_Co_Idx"))
        ThisClient.Name = DecryptString(sGetdbString(ado_RS, "Inv_Name"))
        ThisClient.PassWord = DecryptByte(CType(ado_RS.Fields("Password").Value, Byte()))
        ThisClient.Rights = sGetdbString(ado_RS, "Rights")
        ThisClient.AddIns = CInt(sGetdbString(ado_RS, "Add_Ins"))
        ThisClient.MsgIdx = GetdbInteger(ado_RS, "MsgIdx")
        ThisClient.MaintEnd = GetdbInteger(ado_RS, "MaintEnd")
        ' A stored 0 stays 0 and any positive value is offset, so 100 becomes 40279. The shifted
        ' value is what gets checksummed.
        If ThisClient.MaintEnd > 0 Then
            ThisClient.MaintEnd += 40179
        End If
        ThisClient.SoloLicenseID = GetdbInteger(ado_RS, "SoloLicenseID")
        ThisClient.SupportEmailIdx = GetdbInteger(ado_RS, "EmailIdx")
        ThisClient.CustHasMaintEnd = GetdbInteger(ado_RS, "CHME")
        ThisClient.CustExpiring = GetdbInteger(ado_RS, "CEX")
        ThisClient.CustExpired = GetdbInteger(ado_RS, "CEXD")
        DecryptAndValidateRecord(ThisClient)
    End Sub

    ''' <summary>
    ''' The CRC depends on call order, so reordering the calls changes it; CHME, CEX and CEXD are
    ''' left out. A failed check logs a message and zeroes SerNum, the only signal to the caller,
    ''' while bHasARM10 is set either way.
    ''' </summary>
    Private Sub DecryptAndValidateRecord(ByRef ThisClient As modACIT.ClientInfoType)
        Dim CheckSum As Integer = 0
        AccumulateCheckSum(CheckSum, ThisClient.TelvinoID)
        AccumulateCheckSum(CheckSum, ThisClient.SerNum.ToString)
        AccumulateCheckSum(CheckSum, CStr(ThisClient.Version))
        AccumulateCheckSum(CheckSum, ThisClient.CompanyID.ToString)
        AccumulateCheckSum(CheckSum, ThisClient.Company)
        AccumulateCheckSum(CheckSum, ThisClient.PurchBy)
        AccumulateCheckSum(CheckSum, ThisClient.Name)
        AccumulateCheckSum(CheckSum, ThisClient.PassWord)
        AccumulateCheckSum(CheckSum, ThisClient.Rights)
        AccumulateCheckSum(CheckSum, ThisClient.AddIns.ToString)
        AccumulateCheckSum(CheckSum, ThisClient.MsgIdx.ToString)
        AccumulateCheckSum(CheckSum, ThisClient.MaintEnd.ToString)
        AccumulateCheckSum(CheckSum, ThisClient.SoloLicenseID.ToString)
        AccumulateCheckSum(CheckSum, ThisClient.SupportEmailIdx.ToString)
        Dim sHashID As String = EncryptString(ThisClient.TelvinoID & ThisClient.SerNum.ToString)
        If Not IsValidClientInfo(sHashID, CheckSum Xor 778739271) Then
            ARMValUp.MsgBoxWithLog("Error: Invalid License Database for SN = " & ThisClient.SerNum.ToString)
            ThisClient.SerNum = 0
        End If
        modMain.bHasARM10 = True

    End Sub

    ''' <summary>
    ''' Non-blank items are hashed as their untrimmed UTF-16 bytes together with the running value.
    ''' Blank or whitespace-only items leave CheckSum unchanged.
    ''' </summary>
    Private Sub AccumulateCheckSum(ByRef CheckSum As Integer, ByVal sItem As String)
        Dim yText(0) As Byte
        If sItem.Trim.Length > 0 Then
            yText = System.Text.Encoding.Unicode.GetBytes(sItem)
            CheckSum = CalcCRC32(yText, yText.GetUpperBound(0) + 1, CheckSum)
        End If
    End Sub

    ''' <summary>
    ''' Returns two hex characters per UTF-16 byte, with Z in place of the padding space, so "AB"
    ''' gives 4 bytes and 8 characters.
    ''' </summary>
    Private Function EncryptString(ByVal sItem As String) As String
        Dim EncryptedItem As String = ""
        Dim sTextItem As String
        Dim iErr As Short
        Dim yText(0) As Byte
        Dim xPassString() As Byte
        xPassString = {0, 0, 0, 0, 0, 0, 0, 0} ' 8-byte cipher pass key

        wCipher(iErr, xPassString, yText)
        yText = New Byte(0) {}

        yText = System.Text.Encoding.Unicode.GetBytes(sItem)

        wEncipher(yText, CShort(iErrorFlag))
        sTextItem = sByteToHex(yText)

        EncryptedItem = Replace(sTextItem, " ", "Z")
        EncryptString = EncryptedItem
    End Function

    ''' <summary>
    ''' Reads each character pair as one hex byte, deciphers with the reset key and decodes as
    ''' UTF-16. An empty column gives an empty array and "".
    ''' </summary>
    Private Function DecryptString(ByVal EncodedItem As String) As String
        Dim sResult As String
        Dim sText As String
        Dim yText(0) As Byte
        Dim iErr As Short
        Dim yPassString() As Byte = {0, 0, 0, 0, 0, 0, 0, 0} ' 8-byte cipher pass key
        Dim iDecErr As Integer

        wCipher(iErr, yPassString, yText)

        sText = Replace(EncodedItem, " ", "Z")
        ReDim yText(CInt(sText.Length / 2 - 1))
        For i As Integer = 1 To CInt(sText.Length / 2)
            ' Val stops at the first non-hex character, so "AZ", written for byte 10, reads as
            ' &HA.
            yText(i - 1) = CByte(Val("&H" & Mid(sText, i * 2 - 1, 2)))
        Next

        wDecipher(yText, iDecErr)
        sResult = System.Text.Encoding.Unicode.GetString(yText)
        DecryptString = sResult
    End Function

    ''' <summary>
    ''' Deciphers the bytes in place with the reset key; wDecipher's error flag is discarded.
    ''' </summary>
    Private Function DecryptByte(ByVal yItem() As Byte) As String
        Dim sResult As String
        Dim iErr As Short
        Dim yPassString() As Byte = {0, 0, 0, 0, 0, 0, 0, 0} ' 8-byte cipher pass key
        Dim yScratch(0) As Byte

        wCipher(iErr, yPassString, yScratch)

        wDecipher(yItem, 0)
        sResult = System.Text.Encoding.Unicode.GetString(yItem)
        DecryptByte = sResult
    End Function

    ''' <summary>
    ''' Gives "" when no row matches or Company is null. It needs ado_Conn already opened by
    ''' ConnectToDatabaseViaADO.
    ''' </summary>
    Private Function GetCompanyName(ByRef ID As Integer) As String
        Dim sSelectCMD As String = "Select Company from CompInfo Where ID = " & ID.ToString
        Dim FoundName As String = ""

        Dim ado_rs As New ADODB.Recordset
        ado_rs.Open(sSelectCMD, ado_Conn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockBatchOptimistic, ADODB.CommandTypeEnum.adCmdText)

        If Not ado_rs.EOF Then
            If Not IsDBNull(ado_rs.Fields("Company").Value) Then
                FoundName = DecryptByte(CType(ado_rs.Fields("Company").Value, Byte()))
            End If
        End If
        ado_rs.Close()
        Return FoundName
    End Function

    Public Function BuildQueryForInv_Name_2017(ByVal UserName As String) As String
        Dim temp As String = EncryptString(UserName)
        Dim sQuery As String = "Select * from ClientInfo where INV_Name = '" & temp & "'"
        Return sQuery
    End Function
End Module
