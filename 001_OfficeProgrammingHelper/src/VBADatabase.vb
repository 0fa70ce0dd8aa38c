' Stores program settings in the Setting table (columns Section, Key, Value) of a DAO database and
' offers helpers for querying that database and relinking its attached tables. SetDB, or the
' constructor that takes a database, must run first: it keeps the database in _db, and every
' public method calls dbFail before using it, so without a database they show a message and return
' an empty or fallback value. Setting, SettingGet and SettingSave all open the Setting table
' through OpenRecordset and find a row with FindFirst on Section and Key. RefreshLinkChooseDB asks
' the user for a file and hands it to RefreshLink, which rebuilds each linked table's Connect
' string through TabelConnect. Option Compare Text makes the string comparisons here ignore case,
' including the table and field name matches and the Like test.
Option Compare Text
Option Explicit On
Imports System.reflection
Imports System.Windows.Forms

'-------------------------------------------------------------------------------
' Module    : VBADatabase.cls
' Macro     : SetDB
' Macro     : SettingDelete
' Macro     : SettingGet
' Macro     : SettingSave
' Macro     : OpenRecordset
' Macro     : ListFields
' Macro     : NextValueOfFiendInTable
' Macro     : RefreshLink
' Macro     : RefreshLinkChooseDB
' Macro     : IsField
' Macro     : IsTableOrQuery
' Macro     : TabelConnect
'-------------------------------------------------------------------------------

<System.Runtime.InteropServices.ComVisible(True), System.Runtime.InteropServices.Guid("AAA00961-7605-8392-AAAA-000000000024"), System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> Public Class VBADatabase

    ''' <summary>
    ''' Default section for Setting, SettingGet and SettingSave, so a setting saved without a
    ''' section is found by a read without one.
    ''' </summary>
    Const m_sStarter As String = "-"
    Const m_sCurrent As String = "{Current}"
    ''' <summary>
    ''' The DAO Database set by SetDB; it stays Nothing until then, and dbFail checks it.
    ''' </summary>
    Private _db As Object

    ''' <summary>
    ''' Returns True, after telling the user, when no database has been set; callers exit at once on
    ''' True, and any exception here yields False.
    ''' </summary>
    Private Function dbFail() As Boolean
        Try
            If _db Is Nothing Then
                MsgBox("Please SetDB before using this class")

                Return True

            End If
            Return False
        Catch ex As Exception
            ' Catch blocks throughout pass the exception to ErrMsg and break into the debugger
            ' with Stop when it returns True; the method then returns its fallback value.
            If (ErrMsg(ex)) Then Stop
            Return False
        End Try
    End Function
    'sSection:      section of your records to delete.
    Sub SettingDelete(Section As String)
        Try
            If dbFail() Then Exit Sub
            ' Removes every key under the section; doubling single quotes keeps a section name
            ' with an apostrophe inside the SQL literal.
            _db.Execute("DELETE * FROM Setting WHERE Section ='" & Replace(Section, "'", "''") & "'")
        Catch ex As Exception
            If (ErrMsg(ex)) Then Stop
        End Try
    End Sub
    'this method was made for save and retrieve the settings of a program when the application run first time.
    'for prevent of booting the system be saved in db, database is passed to this class.
    'and then, using 'Setting' table, the functionality is made.
    Sub SetDB(db As Object)
        Try
            ' Only an object whose TypeName is Database is accepted; any other object leaves _db
            ' unchanged, so a database set earlier stays in use.
            If TypeName(db) <> "Database" Then
                MsgBox("Please choose Dao.Database")
                Exit Sub
            End If
            _db = db
        Catch ex As Exception
            If (ErrMsg(ex)) Then Stop
        End Try
    End Sub
    Sub New(db As Object)
        SetDB(db)
    End Sub
    ''' <summary>
    ''' Leaves _db as Nothing, so SetDB must be called before any other member.
    ''' </summary>
    Sub New()
    End Sub

    'Key:           key field of record. it will always unique.
    'Section:       section of your records to read.
    'DefaultValue:  default value in case of record not exists.
    Default Public Property Setting(Key As String, Optional ByVal Section As String = m_sStarter, Optional ByVal DefaultValue As String = "") As String
        Get
            ' Being the Default property lets callers write obj("Key"); note the order Key,
            ' Section, DefaultValue, which differs from SettingGet.
            Try
                If dbFail() Then Return ""
                Dim oRs As Object
                oRs = OpenRecordset("Setting")
                oRs.FindFirst("Section = '" & Replace(Section, "'", "''") & "' AND Key = '" & Replace(Key, "'", "''") & "'")
                ' A missing row and a Null Value both give DefaultValue, so a key never saved
                ' returns "" unless a default is passed.
                If oRs.NoMatch Then
                    oRs.Close()
                    Return DefaultValue
                ElseIf IsDBNull(oRs.Fields("Value").Value) Then
                    oRs.Close()
                    Return DefaultValue
                End If
                Setting = oRs.Fields("Value").Value.ToString
                oRs.Close()
            Catch ex As Exception
                If (ErrMsg(ex)) Then Stop
                Return ""
            End Try
        End Get
        Set(value As String)
            ' Assignment goes through SettingSave, so assigning "" deletes the row instead of
            ' storing an empty value.
            SettingSave(Key, value, Section)
        End Set
    End Property
    ' Same as Setting(Key, Section, DefaultValue)
    Function SettingGet(Key As String, Optional DefaultValue As String = "", Optional Section As String = m_sStarter) As String
        ' Same lookup as the Setting getter but with DefaultValue second: SettingGet("Width",
        ' "100") reads key Width in section "-" and returns "100" if it is absent.
        Try
            If dbFail() Then Return ""
            Dim oRs As Object
            oRs = OpenRecordset("Setting")
            oRs.FindFirst("Section = '" & Replace(Section, "'", "''") & "' AND Key = '" & Replace(Key, "'", "''") & "'")
            If oRs.NoMatch Then
                oRs.Close()
                Return DefaultValue
            ElseIf IsDBNull(oRs.Fields("Value").Value) Then
                oRs.Close()
                Return DefaultValue
            End If
            SettingGet = oRs.Fields("Value").Value.ToString
            oRs.Close()
        Catch ex As Exception
            If (ErrMsg(ex)) Then Stop
            Return ""
        End Try
    End Function

    Sub SettingSave(Key As String, Value As String, Optional Section As String = m_sStarter)
        Try
            If dbFail() Then Exit Sub
            Dim stmt As String
            Dim oRs As Object
            ' An empty value deletes the row, so later reads return their default rather than "".
            If Value = "" Then
                stmt = "DELETE * FROM Setting WHERE (Section ='" & Replace(Section, "'", "''") & "') AND (Key = '" & Replace(Key, "'", "''") & "')"
                _db.Execute(stmt)

                Exit Sub
            End If
            oRs = OpenRecordset("Setting")
            oRs.FindFirst("Section = '" & Replace(Section, "'", "''") & "' AND Key = '" & Replace(Key, "'", "''") & "'")
            ' Adds a row when the key is absent and edits the found row otherwise; writing all
            ' three fields then works for both cases, and Update commits them.
            If oRs.NoMatch Then
                oRs.AddNew()
            Else
                oRs.Edit()
            End If
            oRs.Fields("Section").Value = Section
            oRs.Fields("Key").Value = Key
            oRs.Fields("Value").Value = Value
            oRs.Update()
            oRs.Close()
        Catch ex As Exception
            If (ErrMsg(ex)) Then Stop
        End Try
    End Sub

    Function OpenRecordset(SQL As String) As Object
        Try
            If dbFail() Then Return Nothing
            ' 2 is dbOpenDynaset, an updatable recordset that supports the FindFirst, AddNew and
            ' Edit calls used by the setting methods.
            OpenRecordset = _db.OpenRecordset(SQL, 2)
        Catch ex As Exception
            If (ErrMsg(ex)) Then Stop
            Return Nothing
        End Try
    End Function

    'SQL:           simple query like 'Select * From...'
    Function ListFields(SQL As String) As String
        Try
            If dbFail() Then Return ""
            Dim oRs As Object
            Dim i As Integer
            Dim s As String = ""
            oRs = OpenRecordset(SQL)
            ' Names are joined by newlines with none at the end: fields ID and Name give "ID", a
            ' newline, then "Name".
            For i = 0 To oRs.Fields.Count - 1
                If s <> "" Then s = s & vbNewLine
                s = s & oRs.Fields(i).Name
            Next
            Return s
        Catch ex As Exception
            If (ErrMsg(ex)) Then Stop
            Return Nothing
        End Try
    End Function

    'TableName:     name of table which we want to select specific query
    'FieldName:     the name of field in that query
    'Where:         if you need a condition for those query to find the value
    Function NextValueOfFiendInTable(ByVal TableName As String, ByVal FieldName As String, Optional ByVal Where As String = "") As Integer
        Try
            If dbFail() Then Return -1
            Dim sSql As String
            ' TableName, FieldName and Where go into the SQL as given: ("Orders", "ID",
            ' "Status=1") builds SELECT MAX (ID) From Orders WHERE Status=1.
            sSql = "SELECT MAX (" & FieldName & ") From " & TableName
            If Where <> "" Then sSql = sSql & " WHERE " & Where
            Dim rs As Object = Nothing
            rs = OpenRecordset(sSql)
            ' MAX over no rows gives Null, so the first value is 1; a current maximum of 41 gives
            ' 42. The method returns -1 when no database is set and 0 on an error.
            If rs.EOF Then
                NextValueOfFiendInTable = 1
            ElseIf IsDBNull(rs.Fields(0).Value) Then
                NextValueOfFiendInTable = 1
            Else
                NextValueOfFiendInTable = CInt(rs.Fields(0).Value) + 1
            End If
            rs.Close()
            rs = Nothing
        Catch ex As Exception
            If (ErrMsg(ex)) Then Stop
            Return 0
        End Try
    End Function

    ' sPwd:        is a password of database if it's needed
    ' sFile:       database file name that contains your tables
    Sub RefreshLink(sFile As String, Optional sPwd As String = "0")
        Try
            If dbFail() Then Exit Sub
            Dim sFilename As String
            Dim dbTable As Object
            '-- select mdb or accdb file if user select data path not a file
            If Dir(sFile) = "" And Dir(sFile, vbDirectory) <> "" Then
                sFilename = Dir(sFile & "\*data*.mdb")
                If sFilename <> "" Then
                    sFile = sFile & "\" & sFilename
                End If
            End If
            '-- check if the file is a database file
            If Not sFile.EndsWith(".mdb", StringComparison.OrdinalIgnoreCase) AndAlso Not sFile.EndsWith(".accdb", StringComparison.OrdinalIgnoreCase) Then
                MsgBox("database file should be with .mdb or .accdb formats")
                Exit Sub
            End If
            For Each dbTable In _db.TableDefs
                ' Only linked tables have a non-empty Connect string, so local tables are left
                ' alone.
                If dbTable.Connect <> "" Then
                    ' Tables already pointing at sFile are skipped; the match ignores case because
                    ' of Option Compare Text.
                    If Not dbTable.Connect Like "*;DATABASE=" & sFile Then
                        dbTable.Connect = TabelConnect(sFile, sPwd)
                        dbTable.RefreshLink()
                    End If
                End If
            Next
        Catch ex As Exception
            If (ErrMsg(ex)) Then Stop
        End Try
    End Sub

    Sub RefreshLinkChooseDB(Optional sPwd As String = "0")
        Try
            If dbFail() Then Exit Sub
            Dim dlg As New OpenFileDialog
            dlg.Filter = "*.mdb;*.accdb|*.mdb;*.accdb"
            dlg.ShowDialog()
            Dim sFile As String = dlg.FileName
            ' Cancelling the dialog leaves FileName empty, so nothing is relinked.
            If Err.Number <> 0 Or sFile = "" Then
                sFile = ""
                Exit Sub
            End If

            If Dir(sFile) = "" Then Exit Sub
            If Not sFile.EndsWith(".mdb", StringComparison.OrdinalIgnoreCase) AndAlso Not sFile.EndsWith(".accdb", StringComparison.OrdinalIgnoreCase) Then
                MsgBox("database file should be with .mdb or .accdb formats")
                Exit Sub
            End If
            ' sPwd defaults to "0" here and in RefreshLink, so TabelConnect builds the password
            ' form unless the caller passes "".
            RefreshLink(sFile, sPwd)
        Catch ex As Exception
            If (ErrMsg(ex)) Then Stop
        End Try
    End Sub

    Function IsField(sQuery As String, sField As String) As Boolean
        Try
            If dbFail() Then Return False
            Dim oIdx As Integer
            Dim sObject As String
            ' Decides which collection to scan; a name that is neither a table nor a query gives
            ' False.
            sObject = IsTableOrQuery(sQuery)
            If sObject = "" Then
                IsField = False
                Exit Function
            End If
            If sObject = "Table" Then
                ' Field names are compared without regard to case; with no match the loop ends and
                ' IsField keeps its default False.
                For oIdx = 0 To _db.TableDefs(sQuery).Fields.Count - 1 Step 1
                    If _db.TableDefs(sQuery).Fields(oIdx).Name = sField Then
                        IsField = True
                        Exit Function
                    End If
                Next
            ElseIf sObject = "Query" Then
                For oIdx = 0 To _db.QueryDefs(sQuery).Fields.Count - 1 Step 1
                    If _db.QueryDefs(sQuery).Fields(oIdx).Name = sField Then
                        IsField = True
                        Exit Function
                    End If
                Next
            End If
        Catch ex As Exception
            If (ErrMsg(ex)) Then Stop
            Return False
        End Try
    End Function

    Function IsTableOrQuery(sQuery As String) As String
        Try
            If dbFail() Then Return ""
            Dim oIdx As Integer
            Dim sIsTableQuery As String
            sIsTableQuery = ""
            ' Tables are searched first and a match ends the search; queries are searched only
            ' when no table matched. The result is "Table", "Query" or "".
            For oIdx = 0 To _db.TableDefs.Count - 1 Step 1
                If _db.TableDefs(oIdx).Name = sQuery Then
                    sIsTableQuery = "Table"
                    Exit For
                End If
            Next
            If sIsTableQuery = "" Then
                For oIdx = 0 To _db.QueryDefs.Count - 1 Step 1
                    If _db.QueryDefs(oIdx).Name = sQuery Then
                        sIsTableQuery = "Query"
                        Exit For
                    End If
                Next
            End If
            Return sIsTableQuery
        Catch ex As Exception
            If (ErrMsg(ex)) Then Stop
            Return Nothing
        End Try
    End Function

    Private Function TabelConnect(ByVal dbFile As String, ByVal sPwd As String) As String
        Try
            If dbFail() Then Return ""
            ' An empty password gives ";DATABASE=file", otherwise "MS
            ' Access;PWD=pwd;DATABASE=file"; both end in ";DATABASE=" plus the file, which is what
            ' RefreshLink's Like test matches.
            If sPwd = "" Then
                Return ";DATABASE=" & dbFile
            End If
            Return "MS Access;PWD=" & sPwd & ";DATABASE=" & dbFile
        Catch ex As Exception
            If (ErrMsg(ex)) Then Stop
            Return Nothing
        End Try
    End Function
End Class
