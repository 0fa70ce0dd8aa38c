' Stand-in for DAO (Microsoft Data Access Objects: DBEngine.OpenDatabase, Database, Recordset,
' Fields, TableDefs, QueryDefs) with only the members VBADatabase and the macro example call.
' The database is an SQLite file, reached through Mono's Mono.Data.Sqlite: tables are SQLite
' tables and queries are its views. A table's Connect lives only in the open Database.
Imports System.Collections
Imports System.Linq
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace DAO

    <Runtime.InteropServices.ProgId("DAO.DBEngine.120")>
    Public Class DBEngine
        ''' <summary>Opens an existing database file; a missing one throws, as in DAO.</summary>
        Public Function OpenDatabase(Name As String) As Database
            Return New Database(Name)
        End Function
    End Class

    Public Class Database
        Friend ReadOnly Conn As SqliteConnection
        Friend ReadOnly Connects As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(Name As String)
            Conn = New SqliteConnection("Data Source=" & Name & ";FailIfMissing=True")
            Conn.Open()
        End Sub

        ''' <summary>Runs an action query; Access's "DELETE * FROM" is sent as "DELETE FROM".</summary>
        Public Sub Execute(Query As String)
            Using cmd As New SqliteCommand(Regex.Replace(Query, "^\s*DELETE\s+\*\s+FROM\b", "DELETE FROM", RegexOptions.IgnoreCase), Conn)
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        ''' <summary>A bare table or query name opens all its rows; anything else is run as SQL. Every
        ''' recordset acts as a dynaset, whatever Type asks.</summary>
        Public Function OpenRecordset(Name As String, Optional Type As Object = Nothing) As Recordset
            Return New Recordset(Me, Name)
        End Function

        Public ReadOnly Property TableDefs As TableDefs
            Get
                Return New TableDefs(Me, "table")
            End Get
        End Property

        ''' <summary>The views, in the same classes as the tables.</summary>
        Public ReadOnly Property QueryDefs As TableDefs
            Get
                Return New TableDefs(Me, "view")
            End Get
        End Property

        Friend Function Kind(Name As String) As String
            Using cmd As New SqliteCommand("SELECT type FROM sqlite_master WHERE type IN ('table', 'view') AND name = @name COLLATE NOCASE", Conn)
                cmd.Parameters.AddWithValue("@name", Name)
                Return TryCast(cmd.ExecuteScalar(), String)
            End Using
        End Function
    End Class

    ''' <summary>Holds the current record only: the first row on opening, the row FindFirst finds, or the
    ''' new row AddNew starts. A bare table name also reads the rowid, which Update writes back by.</summary>
    Public Class Recordset
        Private ReadOnly Db As Database
        Private ReadOnly Table As String
        Private ReadOnly Source As String
        Private RowId As Object
        Friend ReadOnly Names As New List(Of String)
        Friend Values As Object()
        Public ReadOnly Property NoMatch As Boolean
        Public ReadOnly Property Fields As Fields

        Friend Sub New(db As Database, Name As String)
            Me.Db = db
            Fields = New Fields(Me)
            Dim sKind As String = db.Kind(Name)
            If sKind = "table" Then Table = Name
            Source = If(sKind Is Nothing, Name, "SELECT " & If(Table Is Nothing, "", "rowid, ") & "* FROM " & Quote(Name))
            Read(Source)
        End Sub

        Private Shared Function Quote(Name As String) As String
            Return """" & Name.Replace("""", """""") & """"
        End Function

        Private Sub Read(Sql As String)
            Dim first As Integer = If(Table Is Nothing, 0, 1)
            Using cmd As New SqliteCommand(Sql, Db.Conn), r As SqliteDataReader = cmd.ExecuteReader()
                Names.Clear()
                For i As Integer = first To r.FieldCount - 1 : Names.Add(r.GetName(i)) : Next
                Values = Nothing
                If Not r.Read() Then Return
                If first = 1 Then RowId = r.GetValue(0)
                Values = Enumerable.Range(first, Names.Count).Select(Function(i) r.GetValue(i)).ToArray()
            End Using
        End Sub

        Public ReadOnly Property EOF As Boolean
            Get
                Return Values Is Nothing
            End Get
        End Property

        ''' <summary>Criteria is an SQL condition on the recordset's fields, e.g. "Key = 'a'".</summary>
        Public Sub FindFirst(Criteria As String)
            Read("SELECT * FROM (" & Source & ") WHERE " & Criteria & " LIMIT 1")
            _NoMatch = Values Is Nothing
        End Sub

        Public Sub AddNew()
            Values = Enumerable.Repeat(Of Object)(DBNull.Value, Names.Count).ToArray()
            RowId = Nothing
        End Sub

        Public Sub Edit()
            If Values Is Nothing Then Throw New InvalidOperationException("No current record.")
        End Sub

        ''' <summary>Writes the current record to the table: a new row after AddNew, else the row read.</summary>
        Public Sub Update()
            Dim cols As IEnumerable(Of String) = Names.Select(Function(n) Quote(n))
            Dim pars As IEnumerable(Of String) = Names.Select(Function(n, i) "@p" & i)
            Dim sql As String = If(RowId Is Nothing,
                "INSERT INTO " & Quote(Table) & " (" & String.Join(", ", cols) & ") VALUES (" & String.Join(", ", pars) & ")",
                "UPDATE " & Quote(Table) & " SET " & String.Join(", ", cols.Zip(pars, Function(c, p) c & " = " & p)) & " WHERE rowid = @id")
            Using cmd As New SqliteCommand(sql, Db.Conn)
                For i As Integer = 0 To Names.Count - 1 : cmd.Parameters.AddWithValue("@p" & i, Values(i)) : Next
                cmd.Parameters.AddWithValue("@id", RowId)
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        Public Sub Close()
            Values = Nothing
        End Sub
    End Class

    Public Class Fields
        Private ReadOnly Rs As Recordset

        Friend Sub New(rs As Recordset)
            Me.Rs = rs
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Rs.Names.Count
            End Get
        End Property

        ''' <summary>A field by position or by name.</summary>
        Default Public ReadOnly Property Item(Index As Object) As Field
            Get
                Dim i As Integer = If(TypeOf Index Is String, Rs.Names.FindIndex(Function(n) String.Equals(n, CStr(Index), StringComparison.OrdinalIgnoreCase)), CInt(Index))
                If i < 0 OrElse i >= Count Then Throw New IndexOutOfRangeException("Item not found in this collection.")
                Return New Field(Rs, i)
            End Get
        End Property
    End Class

    Public Class Field
        Private ReadOnly Rs As Recordset
        Private ReadOnly Index As Integer

        Friend Sub New(rs As Recordset, index As Integer)
            Me.Rs = rs
            Me.Index = index
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return Rs.Names(Index)
            End Get
        End Property

        Public Property Value As Object
            Get
                If Rs.Values Is Nothing Then Throw New InvalidOperationException("No current record.")
                Return Rs.Values(Index)
            End Get
            Set(value As Object)
                If Rs.Values Is Nothing Then Throw New InvalidOperationException("No current record.")
                Rs.Values(Index) = value
            End Set
        End Property
    End Class

    ''' <summary>The tables (or the views) of the database, by position or by name.</summary>
    Public Class TableDefs
        Implements IEnumerable
        Private ReadOnly Items As New List(Of TableDef)

        Friend Sub New(db As Database, sKind As String)
            Using cmd As New SqliteCommand("SELECT name FROM sqlite_master WHERE type = @kind AND name NOT LIKE 'sqlite!_%' ESCAPE '!' ORDER BY name", db.Conn)
                cmd.Parameters.AddWithValue("@kind", sKind)
                Using r As SqliteDataReader = cmd.ExecuteReader()
                    While r.Read() : Items.Add(New TableDef(db, r.GetString(0))) : End While
                End Using
            End Using
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As TableDef
            Get
                If Not TypeOf Index Is String Then Return Items(CInt(Index))
                Dim t As TableDef = Items.Find(Function(d) String.Equals(d.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                If t Is Nothing Then Throw New KeyNotFoundException("Item not found in this collection.")
                Return t
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.GetEnumerator()
        End Function
    End Class

    Public Class TableDef
        Private ReadOnly Db As Database
        Public ReadOnly Property Name As String

        Friend Sub New(db As Database, Name As String)
            Me.Db = db
            Me.Name = Name
        End Sub

        Public ReadOnly Property Fields As Fields
            Get
                Return New Recordset(Db, Name).Fields
            End Get
        End Property

        ''' <summary>"" unless set, e.g. to ";DATABASE=C:\Data\Data.mdb".</summary>
        Public Property Connect As String
            Get
                Dim s As String = ""
                Db.Connects.TryGetValue(Name, s)
                Return s
            End Get
            Set(value As String)
                Db.Connects(Name) = value
            End Set
        End Property

        ''' <summary>Fails, as DAO does, when the file named after DATABASE= in Connect is missing.</summary>
        Public Sub RefreshLink()
            Dim sFile As String = Regex.Match(Connect, "DATABASE=(.*)$", RegexOptions.IgnoreCase).Groups(1).Value
            If Not IO.File.Exists(sFile) Then Throw New IO.FileNotFoundException("Could not find file '" & sFile & "'.", sFile)
        End Sub
    End Class

End Namespace
