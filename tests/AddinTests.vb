Imports Extensibility
Imports Microsoft.Office.Core
Imports Microsoft.Vbe.Interop
Imports OfficeProgrammingHelper.Addin

' OfficeSharedAddin and VBAAddin connect once per process (Shared Connected), so only the first test
' here connects them; the rewrite tests run AddErrorHandler on an unconnected VBAAddin, as Module1 does.
Public Class AddinTests

    ' Word loads the Office add-in: it boots its VBAAddin on Word's editor, whose Add-Ins bar gets the two
    ' buttons; disconnecting takes them away. (InsertMWC/InsertDBFunctions read beside the program, which
    ' under dotnet test is the test host's folder: the example shows them.)
    <Fact>
    Public Sub OfficeAddinBootsEditorAddin()
        Dim Word As New Microsoft.Office.Interop.Word.Application
        Try
            Dim Office As New OfficeSharedAddin
            CType(Office, IDTExtensibility2).OnConnection(Word, ext_ConnectMode.ext_cm_Startup, Nothing, Nothing)
            Dim Bar As CommandBarControls = Word.VBE.CommandBars("Add-Ins").Controls
            Assert.Equal({"Add error handler to current file", "Add error handler to project"}, (From C As CommandBarControl In Bar Select C.Caption).ToArray)
            CType(Office, IDTExtensibility2).OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, Nothing)
            Assert.Equal(0, Bar.Count)
        Finally
            Word.Quit()
        End Try
    End Sub

    <Theory>
    <InlineData("Microsoft Word", "TabHome")>
    <InlineData("Microsoft Access", "TabHomeAccess")>
    <InlineData("Outlook", "TabAddIns")>
    Public Sub RibbonTabPerApplication(App As String, Tab As String)
        Dim Office As New OfficeSharedAddin With {.Application = New With {.Name = App}}
        Dim UI As String = CType(Office, IRibbonExtensibility).GetCustomUI("")
        Assert.Contains("<tab idMso=""" & Tab & """>", UI)
        Assert.Contains("onAction=""OpenVBAEditor""", UI)
    End Sub

    ' Module "M" with these lines, after AddErrorHandler(module, False).
    Private Shared Function Rewrite(ParamArray Code() As String) As String()
        Dim F As String = Path.GetTempFileName
        File.WriteAllText(F, "Attribute VB_Name = ""M""" & vbCrLf & String.Join(vbCrLf, Code))
        Dim M As CodeModule = New VBE().ActiveVBProject.VBComponents.Import(F).CodeModule
        File.Delete(F)
        Call New VBAAddin().AddErrorHandler(M, False)
        Return Split(M.Lines(1, M.CountOfLines), vbCrLf)
    End Function

    Private Shared Function Handler(Proc As String) As String()
        Dim Msg As String = """Error in: M." & Proc & "."" & Erl & vbNewLine & Err.Description"
        Return {"ErrorHandler:", "        Debug.Print " & Msg, "        Debug.Assert False", "        MsgBox " & Msg}
    End Function

    ' Numbers from 11 on executable lines only; each keyword's indent; continuation one tab deeper.
    <Fact>
    Public Sub NumbersAndIndents()
        Dim Expected As String() = {
            "Function F(a) As Long",
            "        On Error GoTo ErrorHandler",
            "        Dim i As Integer",
            "        ' count",
            "        For i = 1 To a",
            "11          If i > 2 Then",
            "                Select Case i",
            "                Case 3",
            "12                  F = F + _",
            "                        1",
            "                Case Else",
            "                    Debug.Print i",
            "                End Select",
            "            ElseIf i = 1 Then",
            "                With Me",
            "13                  .x = 1",
            "                End With",
            "            Else",
            "                Do",
            "                Loop",
            "            End If",
            "        Next i",
            "Retry:",
            "        Exit Function"}
        Assert.Equal(Expected.Concat(Handler("F")).Concat({"End Function"}), Rewrite("Function F(a) As Long", "Dim i As Integer", "' count",
            "For i = 1 To a", "If i > 2 Then", "Select Case i", "Case 3", "F = F + _", "1", "Case Else", "Debug.Print i", "End Select",
            "ElseIf i = 1 Then", "With Me", ".x = 1", "End With", "Else", "Do", "Loop", "End If", "Next i", "Retry:", "End Function"))
    End Sub

    ' An existing "On Error GoTo EH" handler is renamed and filled in, not doubled; a stale report is renamed;
    ' a longer label is kept whole and filled in; a procedure marked 'NEH is left as it is.
    <Fact>
    Public Sub ExistingHandlerKeptAndFilledIn()
        Dim Expected As String() = {"Sub S()", "        On Error GoTo ErrorHandler", "11      x = 1", "        Exit Sub"}
        Assert.Equal(Expected.Concat(Handler("S")).Concat({"12      MsgBox Err.Description", "End Sub"}),
                     Rewrite("Sub S()", "On Error GoTo EH", "x = 1", "Exit Sub", "EH:", "MsgBox Err.Description", "End Sub"))
        Assert.Equal(Expected.Concat({"ErrorHandler:", "        Debug.Assert False", Handler("S")(3), Handler("S")(1), "End Sub"}),
                     Rewrite("Sub S()", "On Error GoTo EH", "x = 1", "Exit Sub", "EH:", "Debug.Print ""Error in: Old.S."" & Erl", "End Sub"))
        Dim Longer As String() = Rewrite("Sub S()", "On Error GoTo EHandler", "x = 1", "Exit Sub", "EHandler:", "MsgBox Err.Description", "End Sub")
        Assert.Equal({"Sub S()", "        On Error GoTo EHandler", "11      x = 1", "        Exit Sub", "EHandler:"}.Concat(Handler("S").Skip(1)).Concat({"12      MsgBox Err.Description", "End Sub"}), Longer)
        Assert.Equal({"Sub N() 'No Error Handler", "x = 1", "End Sub"}, Rewrite("Sub N() 'NEH", "x = 1", "End Sub"))
    End Sub

    <Theory>
    <InlineData("Set rs = db.OpenRecordset(sql)", "Set rs = db.OpenRecordset(sql, dbOpenDynaset)")>
    <InlineData("Set rs = NP.OpenRecordset(db, ""SELECT a, b FROM t"")", "Set rs = db.OpenRecordset(""SELECT a, b FROM t"", dbOpenDynaset)")>
    <InlineData("Set rs = db.OpenRecordset(sql, dbOpenSnapshot)", "Set rs = db.OpenRecordset(sql, dbOpenSnapshot)")>
    Public Sub OpenRecordsetGetsDynaset(Line As String, Expected As String)
        Assert.Equal("11      " & Expected, Rewrite("Sub S()", Line, "End Sub")(2))
    End Sub

    ' A processed module comes back unchanged ("No Change"): comments above and after procedures, blank
    ' lines, a module that starts with its first procedure. Empty procedures stay as they are.
    <Theory>
    <InlineData("Option Explicit||' Adds one.|Function F(x)|F = x + 1|End Function||Sub E()|End Sub||Sub D()|Dim a||End Sub|' end")>
    <InlineData("Sub S()|x = 1|End Sub")>
    Public Sub SecondRunChangesNothing(Code As String)
        Dim Once As String() = Rewrite(Code.Split("|"c))
        Assert.Contains("ErrorHandler:", Once)
        Assert.Equal(Code.Split("|"c).Where(Function(L) Not L.Contains("=")),
                     Once.Where(Function(L) Not L.StartsWith(" ") AndAlso Not L.StartsWith("1") AndAlso L <> "ErrorHandler:"))
        Assert.Equal(Once, Rewrite(Once))
    End Sub

    ' A header inside a body (the split missed it) goes to column 0 and numbering starts over.
    <Fact>
    Public Sub MixedProcedures()
        Assert.Equal({"Sub A()", "        On Error GoTo ErrorHandler", "11      x = 1", "Private  Sub B()", "11      y = 2", "        Exit Sub"}.Concat(Handler("A")).Concat({"End Sub"}),
                     Rewrite("Sub A()", "x = 1", "Private  Sub B()", "y = 2", "End Sub"))
    End Sub
End Class
