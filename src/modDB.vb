Imports ADODB
Module modDB
    Public Sub ConnectToDatabaseViaADO(Optional ByVal sConnect As String = "GDMclients")
        ' Each call replaces ado_Conn. On failure it stays unopened, the error is logged and
        ' iErrorFlag becomes -1 for callers to check.
        ado_Conn = New ADODB.Connection

        Try
            ado_Conn.ConnectionString = sConnect

            ado_Conn.Open()
        Catch ex As Exception
            Dim sMsg = "Connection to Database Failed due to " + Err.Number.ToString + vbNewLine + Err.Description
            ARMValUp.MsgBoxWithLog(sMsg)
            iErrorFlag = -1
        End Try
    End Sub

    ''' <summary>
    ''' Null gives ""; other values go through CStr and are trimmed unless DoNotTrim is set.
    ''' </summary>
    Public Function sGetdbString(ByVal rs As Recordset, ByVal sColumnName As String, Optional ByVal DoNotTrim As Boolean = False) As String
        Dim yres As Object
        Dim sResult As String

        yres = rs.Fields(sColumnName).Value()
        If IsDBNull(yres) Then
            sResult = ""
        Else
            sResult = CStr(yres)
        End If
        If DoNotTrim Then
            Return sResult
        Else
            Return sResult.Trim
        End If
    End Function

    Public Function GetdbInteger(ByVal rs As Recordset, ByVal sColumnName As String) As Integer
        Dim yres As Object
        Dim iResult As Integer

        yres = rs.Fields(sColumnName).Value()
        If IsDBNull(yres) Then
            iResult = 0
        Else
            ' Val reads the leading number, so "12abc" gives 12 and plain text gives 0. CInt then
            ' rounds half to even, so 2.5 becomes 2.
            iResult = CInt(Val(yres))
        End If
        Return iResult

    End Function
End Module
