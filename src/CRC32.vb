''' <summary>
''' Reflected CRC-32 with polynomial &amp;HEDB88320. For example, the ASCII bytes of "123456789"
''' with seed 0 give &amp;HCBF43926.
''' </summary>
Public Class CRC32
   Private crc32Table() As Integer

    ' /* Crc32 - This routine calculates the CRC for a block of data using the
    '* table lookup method. It accepts an original crc value and returns
    '* the updated value.
    '* Arguments: SeedValue - This parameter specifies the initial
    '* value of the register to use
    '* For a new CRC this should be
    '* zero. If the CRC is being
    '* checked this should be
    '* specified as the CRC value.
    '*/
    Public Function GetByteArrayCrc32(ByRef buffer() As Byte, ByVal SeedValue As Integer) As Integer
        Dim crc32Result As Integer   '/* The CRC result */
        Dim i As Integer, iLook As Integer   '/* The table lookup index */
        crc32Result = -1

        ' A zero seed starts a new CRC. A nonzero seed is inverted back, so passing a previous
        ' result continues over the next block.
        If SeedValue Then crc32Result = (Not (SeedValue))

        ' An empty array skips the loop, and with seed 0 the result is 0.
        For i = LBound(buffer) To UBound(buffer)
            ' /* For each byte */
                iLook = crc32Result And &HFF Xor buffer(i)
            ' /* Do the table lookup based on the low order byte of the result
            '           * Xor'ed with the new byte. The result is then Xor'ed with the
            '           * CRC value shifted right a byte to give the new CRC value
            '           * Note: We need to mask off the unwanted bytes that result from
            '           *       the shifting of a negative number.
            ' */
            crc32Result = ((crc32Result And &HFFFFFF00) \ &H100) And &HFFFFFF
            crc32Result = crc32Result Xor crc32Table(iLook)
        Next i

        Return (Not crc32Result)
    End Function
    Private Sub Class_Initialize_Renamed()
        Dim crc As Integer
        Const Polynomial As Integer = &HEDB88320
        Dim i As Short, j As Short

        ' Indices run 0 to 256, but only 0 to 255 are filled. iLook is masked to a byte, so it
        ' never exceeds 255.
        ReDim crc32Table(256)
        '/* 256 values representing ASCII character codes. */
        For i = 0 To 256 - 1
           
            crc = i
            For j = 8 To 1 Step -1
                If crc And 1 Then
                    ' Clearing bit 0 makes the division exact. The mask then clears the sign bit
                    ' that \ keeps, which gives an unsigned shift. Example: &HFFFFFFFE becomes
                    ' &H7FFFFFFF.
                    crc = (crc And &HFFFFFFFE) \ 2
                    crc = crc And &H7FFFFFFF
                    crc = crc Xor Polynomial
                Else
                    crc = (crc And &HFFFFFFFE) \ 2
                    crc = crc And &H7FFFFFFF
                End If
            Next j
            crc32Table(i) = crc


        Next i
     End Sub
    Public Sub New()
        Class_Initialize_Renamed()
    End Sub
End Class
