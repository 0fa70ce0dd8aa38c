Imports OfficeProgrammingHelper

' GARVEDOR's helpers, VBADatabase over the DAO stand-in, and the DateTimePicker control.
' VBADatabase's dbFail is left out: with no database, and in SetDB with a wrong object, it shows
' a MsgBox, which blocks.
Public Class MacroHelperTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new instance of the class for each test, so each test gets its own folder,
    ''' named with 32 hex digits because the "N" format drops the hyphens, and its database files
    ''' never meet another test's.
    ''' </summary>
    Private ReadOnly Temp As String = Path.Combine(Path.GetTempPath(), "MacroHelperTests" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Every letter lies outside ASCII and outside code page 1252, so the lossy cases below expect
    ''' one "?" per letter with the space kept: "???? ????".
    ''' </summary>
    Private Const Hebrew As String = "שלום עולם"

    Public Sub New()
        IO.Directory.CreateDirectory(Temp)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The delete is recursive, so it also removes the database files and nested folders that
        ' the tests leave behind.
        IO.Directory.Delete(Temp, True)
    End Sub

    ' A database file in Temp, made empty when missing, with the given tables and views added.
    Private Function OpenDb(sName As String, ParamArray sql() As String) As DAO.Database
        Dim sFile As String = Path.Combine(Temp, sName)
        ' A missing file is made as a zero-length file so that OpenDatabase has a file to open. A
        ' file that already exists is opened as it is, which lets the settings test reopen "s.db"
        ' with its saved rows.
        If Not IO.File.Exists(sFile) Then IO.File.Create(sFile).Close()
        Dim db As DAO.Database = New DAO.DBEngine().OpenDatabase(sFile)
        ' Empty strings are skipped, so a theory can pass "" when it wants no insert.
        For Each s As String In sql : If s <> "" Then db.Execute(s)
        Next
        Return db
    End Function

    <Fact>
    Public Sub Text_HashesTrimsAndConvertsHebrewThroughCodePage1255()
        Dim t As VBAText = New GARVEDOR().Text
        ' "abc" is the standard MD5 test vector. TrimAny strips the dash only at the two ends, so
        ' the inner one stays.
        Assert.Equal("900150983cd24fb0d6963f7d28e17f72", t.Md5Hash("abc"))
        Assert.Equal("a-b", t.TrimAny("--a-b--", "-"))
        Dim s1255 As String = t.EncodingConvertByCodePage(Hebrew, 65001, 1255)
        ' The test expects the round trip through code page 1255 to give back the same Hebrew
        ' text.
        Assert.Equal(Hebrew, t.EncodingConvertByCodePage(s1255, 1255, 65001))
    End Sub

    ' DrawText through the user32 stand-in. The collection runs any finalizer that GetTextHeight left
    ' behind, which must not end the test run.
    <Fact>
    Public Sub GetTextHeight_LongTextWrapsHigherThanOneLine()
        Dim t As New VBAText(), fon As New Drawing.Font("DejaVu Sans", 10)
        Dim nShort As Integer = t.GetTextHeight("one line", fon, 100, False)
        Dim nLong As Integer = t.GetTextHeight(String.Join(" ", Enumerable.Repeat("word", 40)), fon, 100, False)
        Dim nHebrew As Integer = t.GetTextHeight(Hebrew, fon, 100, True)
        GC.Collect() : GC.WaitForPendingFinalizers()
        Assert.InRange(nShort, 1, 1000)
        Assert.True(nLong > nShort, nLong & " > " & nShort)
        Assert.InRange(nHebrew, 1, 1000)
    End Sub

    ' The walk starts from FindWindow with two null strings; the stand-in's desktop has no window.
    <Fact>
    Public Sub CaptionSearch_NoWindowGivesZero()
        Assert.Equal(IntPtr.Zero, NativeMethods.GetHandleFromCaptionPartial("Word"))
        Assert.Equal(IntPtr.Zero, NativeMethods.GetHandleFromCaptionStart(""))
    End Sub

    <Theory>
    <InlineData(VBATextEncoding._UTF8, VBATextEncoding._UTF16, Hebrew)>
    <InlineData(VBATextEncoding._UTF8, VBATextEncoding._ASCII, "???? ????")>
    <InlineData(1255, 1252, "???? ????")>
    <InlineData(1255, 99999, "#Error#")>
    Public Sub EncodingConvert_ByNameAndByCodePage(nFrom As Integer, nTo As Integer, sExpected As String)
        ' The same two numbers go to both methods, so each case also checks that the enum path and
        ' the code-page path agree. This includes 1255 and 99999, which are cast into the enum by
        ' value. 99999 is no code page, and "#Error#" is the expected answer rather than an
        ' exception.
        Assert.Equal(sExpected, New VBAText().EncodingConvert(Hebrew, CType(nFrom, VBATextEncoding), CType(nTo, VBATextEncoding)))
        Assert.Equal(sExpected, New VBAText().EncodingConvertByCodePage(Hebrew, nFrom, nTo))
    End Sub

    <Fact>
    Public Sub DirectoryAndFile_CreateNestedCopyIntoNewFolderMoveOverExisting()
        Dim g As New GARVEDOR()
        Dim sNested As String = Path.Combine(Temp, "a", "b", "c")
        g.Directory.CreateDirectory(sNested)
        Assert.True(g.Directory.Exists(sNested))
        Dim sSource As String = Path.Combine(sNested, "source.txt")
        IO.File.WriteAllText(sSource, "data")
        Dim sCopy As String = Path.Combine(Temp, "new", "copy.txt")
        ' The "new" folder does not exist yet, so Copy is expected to create the folders it needs.
        g.File.Copy(sSource, sCopy)
        Assert.Equal("data", IO.File.ReadAllText(sCopy))
        Dim sTarget As String = Path.Combine(Temp, "target.txt")
        g.File.Create(sTarget)
        ' sTarget already exists because Create made it, so Move must replace the existing file
        ' rather than fail.
        g.File.Move(sCopy, sTarget)
        Assert.False(g.File.Exists(sCopy))
        Assert.Equal("data", IO.File.ReadAllText(sTarget))
        ' Folder "a" still holds b\c\source.txt, so this Delete is expected to remove a folder
        ' that is not empty, with its contents.
        g.Directory.Delete(Path.Combine(Temp, "a"))
        Assert.False(g.File.Exists(sSource))
    End Sub

    <Theory>
    <InlineData("file:///C:/Data/a.txt", "C:\Data\a.txt")>
    <InlineData("FILE://localhost/C:/Data/a.txt", "C:\Data\a.txt")>
    <InlineData("http://host/a.txt", "http://host/a.txt")>
    <InlineData("", "")>
    Public Sub GetLocalPathFromUrl_Forms(sUrl As String, sExpected As String)
        ' The scheme's case and a "localhost" host do not matter to the file forms. A URL that is
        ' not a file URL comes back unchanged, and "" gives "".
        Assert.Equal(sExpected, New VBAFile().GetLocalPathFromUrl(sUrl))
    End Sub

    <Fact>
    Public Sub Settings_SavedReadInNextSessionEmptyDeletes()
        ' The key and the section both hold an apostrophe, which would end a quoted SQL string, so
        ' the values must still round-trip. The second save to "it's" must replace the first,
        ' giving "red".
        Dim v As New VBADatabase(OpenDb("s.db", "CREATE TABLE Setting (Section TEXT, Key TEXT, Value TEXT)"))
        v.SettingSave("it's", "blue")
        v.SettingSave("it's", "red")
        v.SettingSave("size", "9", "Form's")
        ' The default property with a section stores the value just as SettingSave with that
        ' section does.
        v("width", "Form's") = "20"
        ' A second VBADatabase on the reopened file proves the values were written to the table,
        ' not kept in the first object.
        Dim v2 As New VBADatabase(OpenDb("s.db"))
        Assert.Equal("red", v2.SettingGet("it's"))
        Assert.Equal("9", v2("size", "Form's"))
        Assert.Equal("20", v2.SettingGet("width", "", "Form's"))
        ' "size" was saved only under "Form's", so the lookup in the default section misses and
        ' returns the given default "none".
        Assert.Equal("none", v2.SettingGet("size", "none"))
        ' Saving an empty value is expected to delete the key, so the next lookup falls back to
        ' its default.
        v2.SettingSave("it's", "")
        Assert.Equal("none", v2.SettingGet("it's", "none"))
        ' Deleting by section name removes every key of that section, here "width".
        v2.SettingDelete("Form's")
        Assert.Equal("", v2.SettingGet("width", Section:="Form's"))
    End Sub

    ' A linked table is linked to the chosen file, whose extension may be upper case. (A file refused
    ' shows a MsgBox, which blocks: the call runs apart, in a time limit.)
    <Fact(Timeout:=20000)>
    Public Async Function RefreshLink_RelinksToUpperCaseMdb() As Task
        Dim db As DAO.Database = OpenDb("t.db", "CREATE TABLE T (n INTEGER)")
        db.TableDefs("T").Connect = ";DATABASE=" & Path.Combine(Temp, "t.db")
        Dim sFile As String = Path.Combine(Temp, "NEW.MDB")
        IO.File.Create(sFile).Close()
        Dim v As New VBADatabase(db)
        ' xUnit enforces Timeout only on async tests, which is why the test is an Async Function
        ' that awaits the call.
        Await Task.Run(Sub() v.RefreshLink(sFile, ""))
        Assert.Equal(";DATABASE=" & sFile, db.TableDefs("T").Connect)
    End Function

    <Theory>
    <InlineData("", "", 1)>
    <InlineData("", "n > 0 GROUP BY n", 1)>
    <InlineData("INSERT INTO T VALUES (41)", "", 42)>
    <InlineData("INSERT INTO T VALUES (2147483647)", "", 0)>
    Public Sub NextValueOfFiendInTable_EmptyNullAndNext(sInsert As String, sWhere As String, nExpected As Integer)
        Dim v As New VBADatabase(OpenDb("t.db", "CREATE TABLE T (n INTEGER)", sInsert))
        Assert.Equal(nExpected, v.NextValueOfFiendInTable("T", "n", sWhere))
    End Sub

    <Theory>
    <InlineData("T", "Table", True)>
    <InlineData("Q", "Query", True)>
    <InlineData("Missing", "", False)>
    Public Sub IsTableOrQuery_AndIsField(sName As String, sExpected As String, bField As Boolean)
        ' The view Q selects the same columns, so the checks on field "n" hold for both a table
        ' and a query. A name that is neither gives "" and has no fields.
        Dim v As New VBADatabase(OpenDb("t.db", "CREATE TABLE T (n INTEGER, m TEXT)", "CREATE VIEW Q AS SELECT m, n FROM T"))
        Assert.Equal(sExpected, v.IsTableOrQuery(sName))
        Assert.Equal(bField, v.IsField(sName, "n"))
        Assert.False(v.IsField(sName, "x"))
    End Sub

    <Fact>
    Public Sub DateTimePicker_RaisesChangedWhenValueChanges()
        Using d As New DateTimePicker()
            Dim nChanged As Integer = 0
            AddHandler d.Changed, Sub() nChanged += 1
            d.Value = d.Value.AddDays(1)
            ' The test checks for more than zero, not exactly one, so raising Changed more than
            ' once for a single change still passes.
            Assert.True(nChanged > 0)
        End Using
    End Sub
End Class
