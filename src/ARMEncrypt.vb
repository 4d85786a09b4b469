Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Module ARMEncrypt
    ''' <summary>
    ''' Key stream that wDecipher reads and that each wCipher call rewrites, so the key installed
    ''' last is the one used. wCipher must run before any ciphering.
    ''' </summary>
    Private m_ySeedKey(127) As Byte
    ''' <summary>
    ''' Builds two fixed 28-byte arrays, masks one through sXorCryptKey and installs the result with
    ''' wCipher. ErrorFlag is set to -1 only when wCipher reports an error.
    ''' </summary>
    Public Sub SetupStyCipherKey(ByRef ErrorFlag As Integer)
        Dim i, iCnt, iChar As Integer
        Dim ySeedText As Byte()
        Dim xPassString As Byte()
        Dim yPassString As Byte()
        ReDim ySeedText(27)
        ReDim xPassString(27)
        ReDim yPassString(27)

        For i = 0 To 27
            ySeedText(i) = 32
            xPassString(i) = 32
        Next i

        iCnt = 0
        ' Alternates around 128: i=1 gives 127 and i=2 gives 130. Only the first 28 results are
        ' stored, and later passes just count.
        For i = 1 To 127
            If i Mod 2 <> 0 Then
                iChar = 128 - i
            Else
                iChar = 128 + i
            End If
            If iCnt <= 27 Then
                ySeedText(iCnt) = CByte(iChar)
            End If
            iCnt += 1
        Next i

        iCnt = 0
        ' Odd values from 253 downward; the first 28, ending at 199, fill xPassString.
        For i = 253 To 10 Step -2
            If iCnt <= 27 Then
                xPassString(iCnt) = CByte(i)
            End If
            iCnt += 1
        Next i

        sXorCryptKey(ySeedText, yPassString)
        ' i doubles as the status argument and is 0 on success. Both arrays hold 28 bytes, so
        ' every seed byte is replaced by a masked pass byte XORed with 28.
        wCipher(i, yPassString, xPassString)
        If i <> 0 Then
            ErrorFlag = -1
        End If

    End Sub

    ''' <summary>
    ''' Each output byte is the input byte XORed with 31 + ((i+1)*253 Mod 147), a mask between 31
    ''' and 177; i=0 gives 106 + 31 = 137. sXorKey is reallocated only when its upper bound differs.
    ''' </summary>
    Public Sub sXorCryptKey(ByRef sKey() As Byte, ByRef sXorKey() As Byte)
        Dim iChar As Integer
        Dim i As Integer
        Dim iUbound As Integer

        iUbound = UBound(sKey)
        If UBound(sXorKey) <> iUbound Then
            ReDim sXorKey(iUbound)
        End If
        For i = 0 To iUbound
            iChar = sKey(i)
            iChar = iChar Xor (31 + (((i + 1) * 253) Mod 147))
            sXorKey(i) = CByte(iChar)
        Next
    End Sub

    ''' <summary>
    ''' XORs each byte in place with Abs(k+1 - key(k)), where k cycles through the module key and
    ''' restarts at 0 on every call. A second call with the same key therefore restores the input.
    ''' Key byte 100 at k=3 gives mask 96.
    ''' </summary>
    Public Sub wDecipher(ByRef yText() As Byte, ByRef ErrorFlag As Integer)
        Dim yTextUbound As Integer
        Dim i As Integer
        Dim iyText As Integer
        Dim iKey As Integer
        Dim seedKeyUbound As Integer
        Dim k As Integer
        On Error GoTo ErrorLabel

        yTextUbound = UBound(yText)
        seedKeyUbound = UBound(m_ySeedKey)
        If seedKeyUbound > 255 Then seedKeyUbound = 255
        k = 0
        For i = 0 To yTextUbound
            iKey = m_ySeedKey(k)   'Get key Byte
            iyText = yText(i) Xor Math.Abs(k + 1 - iKey)
            yText(i) = CByte(iyText)

            k = k + 1  'Point to next key Byte
            If k > seedKeyUbound Then k = 0 'back to beginning of Key Array
        Next i
ExitHere:
        Exit Sub
ErrorLabel:
        ' On failure the caller gets a one-element array and the error number rather than
        ' half-processed text.
        ReDim yText(0)
        ErrorFlag = Err.Number
        Resume ExitHere

    End Sub
    ''' <summary>
    ''' Copies the seed, or the pass key itself when ySeed has upper bound 0, into a work array,
    ''' overwrites its leading bytes with masked pass bytes, and writes it to the start of
    ''' m_ySeedKey. A 4-byte pass key over a 10-byte seed keeps seed bytes 4..9.
    ''' </summary>
    Public Sub wCipher(ByRef status As Integer, ByRef yPassWord() As Byte, ByRef ySeed() As Byte)
        'This function truncates passwords to 255 characters and to the length of the seed
        'each character of Password is 'added' (XOR ed) with Length of Password

        'the "adjusted" Password is then copied into the seed key, which is padded with spaces
        Dim i, j As Integer
        Dim yPassUbound, ySeedUbound As Integer
        Dim ySeedKeyUbound As Integer
        Dim yTempArray() As Byte
        Dim iEncrChar As Integer

        On Error GoTo ErrorLabel
        yPassUbound = UBound(yPassWord)

        ' A single-element seed counts as no seed, which the callers in modARMclients_2017 rely
        ' on.
        If UBound(ySeed) = 0 Then
            ReDim yTempArray(yPassUbound)
            ySeedUbound = yPassUbound
            For i = 0 To yPassUbound
                yTempArray(i) = yPassWord(i)
            Next i
        Else
            ySeedUbound = UBound(ySeed)
            ReDim yTempArray(ySeedUbound)
            For i = 0 To ySeedUbound
                yTempArray(i) = ySeed(i)
            Next i
        End If

        ySeedUbound = UBound(yTempArray)
        If yPassUbound > ySeedUbound Then
            yPassUbound = ySeedUbound
        End If

        If yPassUbound > 255 Then
            yPassUbound = 255
        End If

        For i = 0 To yPassUbound
            iEncrChar = yPassWord(i) Xor (yPassUbound + 1)   'shift ascii numbers as xor key more into middle of 0-255 range
            yTempArray(i) = CByte(iEncrChar)
        Next i

        j = 0   ' j represents position in seed key array
        For i = 0 To UBound(yTempArray)
            m_ySeedKey(j) = yTempArray(i)
            j = j + 1
        Next i

        ySeedKeyUbound = UBound(m_ySeedKey)  'pad to length 128 w/spaces 
        For j = i To ySeedKeyUbound
            m_ySeedKey(j) = 32    'pad to 128 length
        Next j

        status = 0
ExitHere:
        Exit Sub
ErrorLabel:
        status = Err.Number
        Resume ExitHere

    End Sub

    Public Sub wEncipher(ByRef yText() As Byte, ByRef ErrorFlag As Integer)
        ' XOR with the same key stream undoes itself, so enciphering and deciphering are one
        ' operation.
        wDecipher(yText, ErrorFlag)
    End Sub

    ''' <summary>
    ''' Produces one byte per character: Asc first, AscW if that is outside 0..255, otherwise 0 plus
    ''' a logged message. An empty string yields an empty array via ReDim yByte(-1).
    ''' </summary>
    Public Sub StringToByte(ByRef sString As String, ByRef yByte() As Byte)
        Dim iLen As Integer
        Dim i As Integer
        Dim iChar As Integer

        iLen = Len(sString)
        If UBound(yByte) <> (iLen - 1) Then
            ReDim yByte(iLen - 1)
        End If
        For i = 1 To iLen
            iChar = Asc(Mid(sString, i, 1))
            If iChar < 0 Or iChar > 255 Then
                iChar = AscW(Mid(sString, i, 1))
            End If
            If iChar < 0 Or iChar > 255 Then
                iChar = 0
                Dim sMsg As String = "Error converting string '" & sString & "' at character" & i & "'" & Mid(sString, i, 1) & "'"
                ARMValUp.MsgBoxWithLog(sMsg)
            End If
            yByte(i - 1) = CByte(iChar)
        Next i
    End Sub

    Public Function sByteToString(ByRef yByteArray() As Byte) As String
        'loop thru Byte array coverting to string
        Dim iLBound As Integer = yByteArray.GetLowerBound(0)
        Dim iLen As Integer = yByteArray.GetUpperBound(0) - iLBound + 1
        Dim yT As String = New String(" "c, iLen)
        For i As Integer = 1 To iLen
            Mid(yT, i, 1) = Chr(yByteArray(iLBound)).ToString
            iLBound += 1
        Next
        Return yT
    End Function

    Public Function sByteToHex(ByRef yByteArray() As Byte) As String
        Dim sTemp As String = ""
        Dim sHex As String = ""
        Dim i As Integer

        ' Hex drops leading zeros and LSet right-pads to two characters, so 255 gives "FF" and 10
        ' gives "A ".
        For i = yByteArray.GetLowerBound(0) To yByteArray.GetUpperBound(0) 'each byte in array
            sHex = LSet(Hex(yByteArray(i)), 2)
            sTemp = sTemp & sHex
        Next
        Return sTemp
    End Function

    Public Class FileEncryptor
        Private _key As Byte()

        Public Sub New()
        End Sub

        Public Sub SetKey(sPassword As String)
            ' The UTF-8 bytes are used directly as the AES key, so the password must encode to 16,
            ' 24 or 32 bytes, or assigning the key in Decrypt fails.
            _key = Encoding.UTF8.GetBytes(sPassword)
        End Sub

        Public Function Decrypt(path As String) As String
            ' Create instance of Aes for 
            ' symetric decryption of the data.
            Try
                Using aes As Aes = Aes.Create()
                    aes.Key = _key
                    aes.Mode = CipherMode.ECB

                    ' Create decryptor  
                    Dim dec As ICryptoTransform = aes.CreateDecryptor()

                    ' Create the streams used for decryption. 
                    Using sourceStream As New MemoryStream(File.ReadAllBytes(path))

                        ' Create a decrypto stream 
                        ' that passes data through 
                        ' the Aes algorithm. 
                        Using cryptoStream As New CryptoStream(sourceStream, dec, CryptoStreamMode.Read)

                            ' Read the decrypted bytes from  
                            ' the decrypting stream and  
                            ' place them in a string. 
                            Using reader As New BinaryReader(cryptoStream)
                                ' Return the string.
                                Dim yBuff() As Byte = reader.ReadBytes(sourceStream.Capacity)
                                ' A MemoryStream over the file bytes has capacity equal to the
                                ' file length, which bounds the plaintext, so the single ReadBytes
                                ' call gets all of it. ASCII decoding turns bytes above 127 into
                                ' '?'.
                                Return Encoding.ASCII.GetString(yBuff)
                            End Using
                        End Using
                    End Using
                End Using

            Catch ex As Exception
                Decrypt = ""
                ' Any failure, a wrong key size or bad padding included, reaches the caller as
                ' ArgumentNullException without the original exception.
                Throw New ArgumentNullException()

            End Try

        End Function
    End Class

End Module
