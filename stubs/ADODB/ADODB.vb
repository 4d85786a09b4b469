' Stand-in for the ADODB COM library (with the Jet engine), which cannot be had here.
' Only the members the program calls: the file named by "data source=" in the connection
' string is opened with SQLite (Mono.Data.Sqlite), and the program's own SQL runs on it.
Imports System.Collections.Generic
Imports Mono.Data.Sqlite

Public Enum CursorTypeEnum
    adOpenStatic = 3
End Enum

Public Enum LockTypeEnum
    adLockBatchOptimistic = 4
End Enum

Public Enum CommandTypeEnum
    adCmdText = 1
End Enum

Public Class Connection
    Public Property ConnectionString As String = ""
    Friend Db As SqliteConnection

    ''' <summary>1 (adStateOpen) while open, 0 when closed.</summary>
    Public ReadOnly Property State As Integer
        Get
            If Db IsNot Nothing AndAlso Db.State = System.Data.ConnectionState.Open Then Return 1
            Return 0
        End Get
    End Property

    Public Sub Open()
        Dim sFile As String = ""
        For Each sPart As String In ConnectionString.Split(";"c)
            Dim i As Integer = sPart.IndexOf("="c)
            If i > 0 AndAlso String.Compare(sPart.Substring(0, i).Trim(), "data source", True) = 0 Then
                sFile = sPart.Substring(i + 1).Trim()
            End If
        Next
        If Not System.IO.File.Exists(sFile) Then
            Throw New System.IO.FileNotFoundException("Could not find file '" & sFile & "'.", sFile)
        End If
        Db = New SqliteConnection("Data Source=" & sFile)
        Db.Open()
    End Sub

    Public Sub Close()
        If Db IsNot Nothing Then Db.Close()
    End Sub
End Class

Public Class Field
    Private ReadOnly m_Owner As Recordset
    Private ReadOnly m_Index As Integer

    Friend Sub New(owner As Recordset, index As Integer)
        m_Owner = owner
        m_Index = index
    End Sub

    ''' <summary>Raises an error at BOF or EOF, as ADO does.</summary>
    Public ReadOnly Property Value As Object
        Get
            If m_Owner.EOF Then
                Throw New InvalidOperationException("Either BOF or EOF is True, or the current record has been deleted.")
            End If
            Return m_Owner.Rows(m_Owner.Position)(m_Index)
        End Get
    End Property
End Class

Public Class Fields
    Private ReadOnly m_Owner As Recordset

    Friend Sub New(owner As Recordset)
        m_Owner = owner
    End Sub

    Default Public ReadOnly Property Item(ByVal Name As String) As Field
        Get
            For i As Integer = 0 To m_Owner.Names.Count - 1
                If String.Compare(m_Owner.Names(i), Name, True) = 0 Then Return New Field(m_Owner, i)
            Next
            Throw New IndexOutOfRangeException("Item cannot be found in the collection corresponding to the requested name or ordinal: " & Name)
        End Get
    End Property
End Class

''' <summary>A static recordset: every row of the query is read when it opens.</summary>
Public Class Recordset
    Friend ReadOnly Names As New List(Of String)
    Friend ReadOnly Rows As New List(Of Object())
    Friend Position As Integer

    ''' <summary>
    ''' CursorType, LockType and Options are ignored here, unlike ADO; the SQL runs on SQLite and
    ''' every row is copied.
    ''' </summary>
    Public Sub Open(ByVal Source As String, ByVal ActiveConnection As Connection, ByVal CursorType As CursorTypeEnum,
                    ByVal LockType As LockTypeEnum, ByVal Options As CommandTypeEnum)
        Names.Clear()
        Rows.Clear()
        Position = 0
        Using cmd As New SqliteCommand(Source, ActiveConnection.Db)
            Using reader = cmd.ExecuteReader()
                For i As Integer = 0 To reader.FieldCount - 1
                    Names.Add(reader.GetName(i))
                Next
                While reader.Read()
                    Dim row(reader.FieldCount - 1) As Object
                    reader.GetValues(row)
                    Rows.Add(row)
                End While
            End Using
        End Using
    End Sub

    Public ReadOnly Property EOF As Boolean
        Get
            Return Position >= Rows.Count
        End Get
    End Property

    Public ReadOnly Property Fields As Fields
        Get
            Return New Fields(Me)
        End Get
    End Property

    Public Sub MoveFirst()
        Position = 0
    End Sub

    Public Sub MoveNext()
        ' At EOF this does nothing, where ADO raises an error.
        If Position < Rows.Count Then Position += 1
    End Sub

    Public Sub Close()
        ' Only the rows are cleared, so a later field read gives the BOF/EOF error, where ADO
        ' refuses any use of a closed recordset.
        Rows.Clear()
    End Sub
End Class
