''' <summary>
''' Reads, writes and deletes string values in the Windows registry through
''' Microsoft.Win32.Registry, picking the hive from the HKEY constants declared here. The read and
''' write functions return an Integer status: 0 on success, or Err.Number after an exception.
''' lGetRegistryString also returns -1 when it finds nothing usable. The delete routines report
''' nothing.
''' </summary>
Module modReg
    Public Const HKEY_CURRENT_USER As Integer = &H80000001
    Public Const HKEY_LOCAL_MACHINE As Integer = &H80000002
    Public Const HKEY_USERS As Integer = &H80000003
    Public Const READ_CONTROL As Integer = &H20000
    Public Const SYNCHRONIZE As Integer = &H100000
    Public Const STANDARD_RIGHTS_READ As Integer = &H20000
    Public Const KEY_ENUMERATE_SUB_KEYS As Short = &H8
    Public Const KEY_NOTIFY As Short = &H10
    Public Const KEY_QUERY_VALUE As Short = &H1
    ''' <summary>
    ''' Works out to &amp;H20019, from &amp;H20000 Or &amp;H1 Or &amp;H8 Or &amp;H10; masking off
    ''' SYNCHRONIZE changes nothing because none of the parts has bit &amp;H100000 set.
    ''' </summary>
    Public Const KEY_READ As Integer = (STANDARD_RIGHTS_READ Or KEY_QUERY_VALUE Or KEY_ENUMERATE_SUB_KEYS Or KEY_NOTIFY) And Not SYNCHRONIZE

    Public Function lGetRegistryString(lMasterKey As Integer, ByRef sKeyToOpen As String, ByRef sKey As String,
        ByRef sValue As String) As Integer

        Dim oRegKey As Microsoft.Win32.RegistryKey = Nothing
        Dim lRC As Integer = -1

        Try

            ' Padding is put in before any lookup, so on a missing key or value the caller gets
            ' 255 spaces back with -1, not its old contents.
            sValue = Space(255)

            ' An lMasterKey other than these three hives leaves oRegKey as Nothing, so the result
            ' is -1 without touching the registry.
            If lMasterKey = HKEY_USERS Then
                oRegKey = Microsoft.Win32.Registry.Users.OpenSubKey(sKeyToOpen)
            ElseIf lMasterKey = HKEY_CURRENT_USER Then
                oRegKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(sKeyToOpen)
            ElseIf lMasterKey = HKEY_LOCAL_MACHINE Then
                oRegKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(sKeyToOpen)
            End If


            If Not oRegKey Is Nothing Then
                ' The first GetValue only tests that the value exists, since calling ToString on
                ' Nothing would throw.
                If Not oRegKey.GetValue(sKey) Is Nothing Then
                    sValue = oRegKey.GetValue(sKey).ToString()
                    ' A value that fails the IsNullString check is still returned in sValue, but
                    ' with -1.
                    If Not IsNullString(sValue) Then
                        lRC = 0
                    End If
                End If
                oRegKey.Close()
            End If

        Catch ex As Exception
            lRC = Err.Number
            If Not oRegKey Is Nothing Then oRegKey.Close()
        End Try
        lGetRegistryString = lRC

    End Function

    Public Function lSetRegistryString(lMasterKey As Integer, sKeyLocation As String, sKey As String, sValue As String) As Integer

        Dim oRegKey As Microsoft.Win32.RegistryKey = Nothing
        Dim lRC As Integer = -1

        Try

            ' For these two hives Registry.SetValue takes the full path prefixed by the hive name
            ' and creates the key if needed.
            If lMasterKey = HKEY_USERS Then
                Microsoft.Win32.Registry.SetValue("HKEY_USERS\" & sKeyLocation, sKey, sValue, Microsoft.Win32.RegistryValueKind.String)
            ElseIf lMasterKey = HKEY_CURRENT_USER Then
                Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\" & sKeyLocation, sKey, sValue, Microsoft.Win32.RegistryValueKind.String)
            ElseIf lMasterKey = HKEY_LOCAL_MACHINE Then
                ' The key is written through and closed at once, so an installer started next reads and writes the same values.
                oRegKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(sKeyLocation)
                oRegKey.SetValue(sKey, sValue, Microsoft.Win32.RegistryValueKind.String)
                oRegKey.Flush()
                oRegKey.Close()
            End If

            ' Also reached when lMasterKey matches no hive and nothing was written, so 0 only
            ' means no exception occurred.
            lRC = 0

        Catch ex As Exception
            lRC = Err.Number
        End Try

        lSetRegistryString = lRC

    End Function

    Public Sub DeleteHKLMRegistryString(sKey As String, sValue As String)

        Try

            ' Opened writable (second argument True) because DeleteValue needs write access; a
            ' missing key yields Nothing and nothing is deleted.
            Using regKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(sKey, True)
                If Not regKey Is Nothing Then
                    regKey.DeleteValue(sValue)
                End If
            End Using

        Catch ex As Exception
            'Just swollow the error
        End Try

    End Sub

    Public Sub DeleteHKLMRegistryKey(sKey As String)

        Try
            ' Opened read-only just to test that the key exists, and closed before
            ' DeleteSubKeyTree removes it with all its subkeys.
            Dim oRegKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(sKey)
            If oRegKey IsNot Nothing Then
                oRegKey.Close()
                Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree(sKey)
            End If

        Catch ex As Exception
            'Just swollow the error
        End Try

    End Sub

End Module
