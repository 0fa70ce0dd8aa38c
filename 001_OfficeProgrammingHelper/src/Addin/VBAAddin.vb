' Adds line-numbered error handling to the VBA code of the active VBA project and re-indents that
' code, offered as two add-in commands. A command reads a whole code module. GetProcedures cuts
' the module into one piece per procedure, and each piece goes through the string overload of
' AddErrorHandlerToProcedure, which settles the handler label and matches the procedure's parts,
' and then through the Match overload, which rebuilds the body line by line. The field
' ErrorHandlerLabel carries the label from the first overload to the second, so for each procedure
' they must run in that order. A "-" result from either overload returns the module text
' unchanged, and a module is rewritten only when its new text differs. Option Compare Text makes
' the = and Select Case string tests case-insensitive, so "end if" still reaches the "End If"
' case.
Option Compare Text
Option Explicit On
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System
Imports System.Text.RegularExpressions
Imports OfficeProgrammingHelper.Addin
Imports Microsoft.Vbe.Interop
Imports System.Windows.Forms
Imports Microsoft.Office.Core
Imports Extensibility

Namespace Addin

    ''' <summary>
    ''' The Guid attribute reads the Guid constant below, so the COM identity is set in one place,
    ''' and AutoDual exposes the public members to COM callers.
    ''' </summary>
    <ClassInterface(ClassInterfaceType.AutoDual), _
     Guid(VBAAddin.Guid)> _
    <ComVisible(True)> _
    <Category("VBAAddin")> _
    <DisplayName(VBAAddin.DisplayName)> _
    <Description(VBAAddin.Description)> _
    <Addin(Addin.VBAx64)> _
    Public Class VBAAddin
        Inherits VBAAddinBase
        Public Const Guid As String = "AAA00961-7605-8392-AAAA-000000000030"
        Public Const Description As String = "VBA code formater & error handler"
        Public Const DisplayName As String = "VBA code formater & error handler"
        ''' <summary>
        ''' Shared by all instances: once the first OnConnection sets it, every later OnConnection
        ''' returns before connecting again.
        ''' </summary>
        Private Shared Connected As Boolean

        Public Overrides Sub OnConnection(ByVal vApplication As Object, ByVal ConnectMode As ext_ConnectMode, ByVal addInInst As Object, ByRef custom As System.Array)
            Try
                If Connected Then Exit Sub
                Connected = True
                MyBase.OnConnection(vApplication, ConnectMode, addInInst, custom)
                Delete("Add error")
            Catch ex As Exception
                ' _ErrMsg.ErrMsg reports the exception, and a True result halts at Stop; every
                ' catch block below uses this same pattern.
                If _ErrMsg.ErrMsg(ex) Then Stop
            End Try
        End Sub

        ''' <summary>
        ''' Returns "" both when no shared add-in instance exists and when asking it throws, so
        ''' callers get no exception.
        ''' </summary>
        Public Function ApplicationName() As String
            Try
                If OfficeSharedAddin.Instance Is Nothing Then Return ""
                Return OfficeSharedAddin.Instance.ApplicationName()
            Catch ex As Exception
                Return ""
            End Try
        End Function

        Private Const scOption As String = "Option"
        Private Const TabSize As Byte = 4
        Private Const StartTabs As Byte = 2
        Private Function PreSpaces(ByVal CurrentPreCodeTabs As Integer, Optional ByVal CurrentLineNumber As Integer = 0) As String
            If CurrentPreCodeTabs < 0 Then CurrentPreCodeTabs = 0
            If CurrentLineNumber > 0 Then
                Dim sLN As String = Trim(CurrentLineNumber)
                Return sLN & Space(TabSize * CurrentPreCodeTabs - Len(sLN))
            End If
            Return Space(CurrentPreCodeTabs * TabSize)
        End Function
        ''' <summary>
        ''' The first property feeds GetProcedures and the second feeds the line splitter. Each is
        ''' read only when its Static regex is first built, so changing either one later leaves that
        ''' regex as it was.
        ''' </summary>
        Private Property CompileManyMatchesRegex As Boolean = True
        Private Property CompileManyTimesCalledWithManyMatchesRegex As Boolean = False
        ''' <summary>
        ''' Splits module text into pieces that each start at a procedure declaration. The first
        ''' piece holds whatever comes before the first procedure, and it is "" when the text starts
        ''' with one. Comment lines directly above a declaration are kept with that procedure.
        ''' </summary>
        Private Function GetProcedures(ByVal ModuleOrClassText As String) As String()
            Try
                Dim RegOptions As RegexOptions = RegexOptions.Multiline Or _
                    RegexOptions.ExplicitCapture
                If CompileManyMatchesRegex Then RegOptions = RegOptions Or RegexOptions.Compiled
                ' Static, so the regex is built on the first call with the options of that moment.
                ' The Spliter group covers the comment lines above a declaration together with the
                ' optional Public/Private/Friend and Static words and the Sub/Function/Property
                ' keyword.
                Static PrepareRegex As New Regex("(?<Spliter>(^\s*\'.*\r\n)*" & _
                     "^\s*((Public|Private|Friend)\s)?(Static\s)?" & _
 "(Sub|Function|Property)\s)", _
 RegOptions)

                ' Each procedure start is marked by putting CrLf plus "..." in front of it, and
                ' the text is then split on that marker, which removes the marker again.
                Dim Procedures() As String = Split( _
                    PrepareRegex.Replace(ModuleOrClassText, _
                     vbCrLf & "..." & "${Spliter}"), _
                    vbCrLf & "...")
                ' Joining the pieces must give back the exact input. If the input already held a
                ' CrLf followed by "...", the split removes it too, the join then differs, and
                ' Nothing is returned.
                If Not Join(Procedures, "") = ModuleOrClassText Then
                    _ErrMsg.ErrMsg("Error in spliting procedures", True, "", False)
                    Return Nothing
                End If
                Return Procedures
            Catch ex As Exception
                If _ErrMsg.ErrMsg(ex) Then Stop
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Rebuilds a module procedure by procedure. If GetProcedures gives Nothing, the For Each
        ''' throws, and the catch returns the original text.
        ''' </summary>
        Private Function AddErrorHandlerToModuleOrClass(ByVal ModuleOrClassName As String, ByVal ModuleOrClassText As String) As String
            Try
                Dim Procedures() As String = GetProcedures(ModuleOrClassText)
                Dim sReturn As String = ""
                For Each Procedure As String In Procedures
                    Dim NewProcedure As String = If(Procedure = "", "", AddErrorHandlerToProcedure(ModuleOrClassName, Procedure))
                    ' A "-" marks a procedure that failed, and the whole module is then returned
                    ' unchanged, so a partly rewritten module is never produced.
                    If NewProcedure = "-" Then Return ModuleOrClassText
                    sReturn &= NewProcedure
                    System.Windows.Forms.Application.DoEvents()
                Next
                ' Trailing spaces and line breaks are removed so that the result compares equal to
                ' the trimmed OldCode in AddErrorHandler when nothing else changed.
                Return sReturn.TrimEnd((" " & vbCrLf).ToCharArray)
            Catch ex As Exception
                If _ErrMsg.ErrMsg(ex) Then Stop
            End Try
            Return ModuleOrClassText
        End Function
        ''' <summary>
        ''' Shared state between the two overloads of AddErrorHandlerToProcedure: the string
        ''' overload sets it for each procedure, and the Match overload and its templates read it.
        ''' </summary>
        Private ErrorHandlerLabel As String = "ErrorHandler"
        Private Function AddErrorHandlerToProcedure(ByVal sCodeModuleName As String, ByVal ProcedureText As String) As String
            Try
                ' The short forms are expanded first so the matching below only has to deal with
                ' the long names. Only the whole label EH is expanded; the GoTo line ignores case.
                ProcedureText = Replace(ProcedureText, " 'NEH", " 'No Error Handler", , , CompareMethod.Binary)
                ProcedureText = Regex.Replace(ProcedureText, "On Error GoTo EH\b", "On Error GoTo ErrorHandler", RegexOptions.IgnoreCase)
                ProcedureText = Regex.Replace(ProcedureText, "\bEH:", "ErrorHandler:")

                ' The first On Error GoTo line to a named label gives this procedure's label;
                ' without one the default is used.
                ErrorHandlerLabel = "ErrorHandler"
                ' An optional leading line number and colon are allowed, as in "12: On Error GoTo
                ' Fail_Err". The label must start with a letter, so "On Error GoTo 0" keeps the
                ' default label.
                Dim ErrThrough As Match = Regex.Match(ProcedureText, _
    "^\d*:?\s*On\sError\sGoTo\s(?<EH>[A-Za-z]\w*)", RegexOptions.Multiline)
                If ErrThrough IsNot Nothing AndAlso ErrThrough.Success AndAlso _
                    ErrThrough.Groups("EH") IsNot Nothing AndAlso _
                    Not String.IsNullOrEmpty(ErrThrough.Groups("EH").Value) Then
                    ErrorHandlerLabel = ErrThrough.Groups("EH").Value

                End If

                ' Pattern groups: Pre is the text before the declaration; Declaration runs to the
                ' first line end that is not a continuation; Code is an optional block of header
                ' lines (On Error GoTo, comments, Dim, CLog, label, Exit, Debug), then ActiveCode,
                ' then an optional old handler made of an Exit line, the label or a name ending in
                ' _Err, and the generated Debug.Print and MsgBox lines; End is the End
                ' Sub/Function/Property line; and Footer is the rest.
                Dim sPattern As String = "\A(?<Pre>.*)" & vbCrLf & _
                    "^(?-s:\s*)?(?<Declaration>" & _
                 "((Public|Private|Friend)\s)?(Static\s)?" & vbCrLf & _
                "(?<Type>Sub|Function|Property)" & _
                    "(\s(?<SubType>Get|Let|Set))?" & vbCrLf & _
                    "\s(?<Name>\S+?)\(.*?(?<!_))\r\n" & _
                    vbCrLf & "((?<Code>" & vbCrLf & _
                    "   (^\d*:?(?-s:\s*)(On\sError\sGoTo\s|'|Dim|CLog|" & _
                    ErrorHandlerLabel & ":|Exit|Debug)\b.*?(?<!_)\r\n)*" & vbCrLf & _
                    "   (?<ActiveCode>.*?)" & vbCrLf & _
                    "   (?<EH>^\d*:?(?-s:\s*)?Exit\s\S+\s+(" & _
                 ErrorHandlerLabel & "|\S+_Err):(?-s:\s*)?\r\n" & vbCrLf & _
                    "       (?<EHCode>.*?)" & vbCrLf & _
                    "       ((?<ErrPrint>^\d*:?(?-s:\s*)?Debug.Print\s" & _
                 """Error\sin.*?)\r\n)?" & vbCrLf & _
                    "       ((?<ErrMsgBox>^\d*:?(?-s:\s*)?(Call\s)?MsgBox(\(|\s)?" & _
                 """Error\sin.*?)\r\n)?" & vbCrLf & _
                    "   )?" & vbCrLf & _
                    ")\r\n)?" & vbCrLf & _
                    "\s*(?<End>End\s(Sub|Property|Function)).*?((?<!_)\r\n|\z)" & vbCrLf & _
                    "(?<Footer>.*)\z"
                ' IgnorePatternWhitespace makes the CrLfs and indentation inside sPattern layout
                ' only, which is why real spaces and line ends are written as \s and \r\n.
                ' Singleline lets .* cross lines, and (?-s:...) turns that off locally.
                Dim RegOptions As RegexOptions = RegexOptions.Multiline Or _
                            RegexOptions.IgnoreCase Or _
                            RegexOptions.ExplicitCapture Or _
                            RegexOptions.Singleline Or _
                            RegexOptions.IgnorePatternWhitespace
                ' Static: the pattern is compiled on the first call and reused by every later
                ' call.
                Static prepRegex As New Regex(sPattern, RegOptions)
                Dim ProcedureMatch As Match = prepRegex.Match(ProcedureText)

                ' Text that does not look like a single procedure, such as the module header
                ' piece, passes through unchanged.
                If ProcedureMatch Is Nothing OrElse Not ProcedureMatch.Success Then
                    Return ProcedureText
                End If
                If ProcedureText <> ProcedureMatch.Groups(0).Value Then
                    _ErrMsg.ErrMsg("ProcedureText <> ProcedureMatch.Groups(0).Value", True, "", False)
                End If
                Return AddErrorHandlerToProcedure(sCodeModuleName, ProcedureMatch)
            Catch ex As Exception
                If _ErrMsg.ErrMsg(ex) Then Stop
                ' "-" tells AddErrorHandlerToModuleOrClass to abandon the whole module.
                Return "-"
            End Try

        End Function

        ''' <summary>
        ''' Rebuilds one matched procedure: it renumbers and re-indents its code lines, makes sure
        ''' the handler block and the On Error line exist, and reassembles the text. It returns the
        ''' original text when the result differs only in trailing whitespace.
        ''' </summary>
        Private Function AddErrorHandlerToProcedure(ByVal sCodeModuleName As String, ByVal ProcedureMatch As Match) As String
            Try
                Dim RegOptions As RegexOptions = RegexOptions.IgnoreCase Or _
        RegexOptions.ExplicitCapture

                Static GoToDetect As New Regex("\bGoTo\s\d+", RegOptions)
                Static ErrThroughDetect As New Regex("On\sError\sGoTo", RegOptions)


                ' Groups(0) is the whole match, which with the \A and \z anchors is the full
                ' procedure text.
                Dim sInputPre As String = ProcedureMatch.Groups(0).Value
                If Not String.IsNullOrEmpty(sInputPre) Then
                    ' Opt-out rule: non-blank text with no numeric GoTo and no On Error GoTo that
                    ' contains the "'No Error Handler" comment is returned as it was.
                    If sInputPre.Trim(" " & vbCrLf) <> Nothing AndAlso _
                    Not GoToDetect.IsMatch(sInputPre) AndAlso _
                    Not ErrThroughDetect.IsMatch(sInputPre) Then
                        If sInputPre.Contains("'No Error Handler") Then
                            Return sInputPre
                        End If
                    End If
                End If


                Dim ActiveCodeG As Group = ProcedureMatch.Groups("ActiveCode")
                Dim CodeG As Group = ProcedureMatch.Groups("Code")

                ' With no Code block or an empty ActiveCode there is nothing to wrap, so the
                ' procedure is returned unchanged.
                If CodeG Is Nothing OrElse String.IsNullOrEmpty(CodeG.Value) Then
                    Return sInputPre
                End If

                If ActiveCodeG Is Nothing OrElse String.IsNullOrEmpty(ActiveCodeG.Value) Then
                    Return sInputPre
                End If

                Dim sExitProcedure As String = "Exit " & ProcedureMatch.Groups("Type").Value
                Dim sProcedureName As String = ProcedureMatch.Groups("Name").Value

                Dim RegOptions2 As RegexOptions = RegexOptions.None
                If CompileManyTimesCalledWithManyMatchesRegex Then RegOptions2 = RegOptions2 Or RegexOptions.Compiled

                Static LineRegex As New Regex("(?<!_)\r\n", RegOptions2)
                ' The whole Code group is split, including the old header and handler lines, not
                ' just ActiveCode. A line end after "_" is not a split point, so each continued
                ' statement stays one element.
                Dim ActiveLines As String() = LineRegex.Split(CodeG.Value)
                If ActiveLines Is Nothing OrElse _
                    ActiveLines.Length = 0 Then
                    _ErrMsg.ErrMsg("Matches Is Nothing OrElse Matches.Count = 0", False, "", False)
                    Return sInputPre
                End If

                ' VBA line numbers for Erl start at 11 and rise by one for each numbered
                ' statement.
                Dim LineNumber As Integer = 11

                ' A VBA expression for the message. For module Mod1 and procedure Foo it reads
                ' "Error in: Mod1.Foo." & Erl & vbNewLine & Err.Description.
                Dim OnErrorMsgBox As String = """Error in: " & sCodeModuleName & _
                    "." & sProcedureName & ".""" & _
                    " & Erl & vbNewLine & Err.Description"
                Dim ErrorMsgBoxLine As String = Space(8) & "MsgBox " & OnErrorMsgBox
                Dim ErrorPrintLine As String = Space(8) & "Debug.Print " & OnErrorMsgBox
                Dim OnErrorRow As String = "On Error GoTo " & ErrorHandlerLabel
                ' The handler appended when none exists: an Exit for the procedure's kind, the
                ' label, then the print, assert and message box lines.
                Dim sNewEHCode As String = _
                    Space(8) & sExitProcedure & vbNewLine & _
                    ErrorHandlerLabel & ":" & vbNewLine & _
                    ErrorPrintLine & vbNewLine & _
                    Space(8) & "Debug.Assert False" & vbNewLine & _
                    ErrorMsgBoxLine

                ' Indent is counted in tabs of TabSize spaces. StartTabs 2 is 8 columns, the same
                ' width as the Space(8) used on the handler lines.
                Dim PreSp As Integer = StartTabs
                RegOptions = RegOptions Or RegexOptions.Multiline Or RegexOptions.Singleline

                For ALC As Integer = 0 To ActiveLines.Length - 1
                    ' Strips an existing line number, colon and leading blanks: "15:   x = 1"
                    ' becomes "x = 1", so all numbers are assigned afresh.
                    Static GlobalLineMode As New Regex("^\d*:?\s*(?<Line>.*)\s*$", RegOptions)
                    Dim LineOutString As String
                    LineOutString = GlobalLineMode.Replace(ActiveLines(ALC), "${Line}", RegOptions)
                    If String.IsNullOrEmpty(LineOutString) Then
                        LineOutString = ""
                    End If

                    ' Takes the deciding word of a line after skipping "Call" and any dotted
                    ' prefix. "Debug.Print x" gives Print, "End If" gives End If, "On Error GoTo
                    ' X" gives On Error, and "x = 1" gives x.
                    Static KeyWordRegex As New Regex("^(Call\s)?\.?([_A-Za-z]\w*\.)*" & _
                                             "(?<KeyWord>REM\b|'|(End\s|On\s)?" & _
                    "[_A-Za-z]\w*)?.*$", RegOptions)
                    Dim KeyWord As String
                    KeyWord = KeyWordRegex.Replace(LineOutString, "${KeyWord}", RegOptions)
                    If KeyWord Is Nothing Then
                        KeyWord = ""
                    End If
                    Dim CurrentPreCodeTabs As Integer = 0
                    Dim CurrentLineNumber As Integer = 0
                    Select Case KeyWord
                        ' Blank lines stay bare. Non-blank lines without a recognised word are
                        ' indented and numbered.
                        Case ""
                            If LineOutString = "" Then
                                CurrentPreCodeTabs = 0
                                CurrentLineNumber = 0
                            Else
                                CurrentPreCodeTabs = PreSp
                                CurrentLineNumber = LineNumber
                                LineNumber += 1
                            End If
                        Case ErrorHandlerLabel & ":"
                            CurrentPreCodeTabs = 0
                            CurrentLineNumber = 0
                        ' Comments, declarations, exits and On Error lines keep the indent but get
                        ' no line number.
                        Case "'", "Dim", "Exit", "On Error"
                            CurrentPreCodeTabs = PreSp
                            CurrentLineNumber = 0
                        ' Set lines are numbered. A recordset opened without an option gets
                        ' dbOpenDynaset: "Set rs = db.OpenRecordset(q)" becomes "Set rs =
                        ' db.OpenRecordset(q, dbOpenDynaset)", and so does the
                        ' NP.OpenRecordset(db, q) form.
                        Case "Set"
                            CurrentPreCodeTabs = PreSp
                            CurrentLineNumber = LineNumber
                            LineNumber += 1
                            Dim LineRegex2 As Regex = New Regex("^Set\s(?<rs>\w+)\s=\s" & _
                                "(NP\.OpenRecordset\(((?<db>\w+)\,\s)" & _
                  "|((?<db>\w+)\.OpenRecordset\())(?<SQL>.*?)" & _
                    "(,\s(?<Option>\S+))?\)$", _
                RegexOptions.ExplicitCapture Or RegexOptions.IgnoreCase Or _
                RegexOptions.IgnorePatternWhitespace)
                            Dim LineMatch As Match = LineRegex2.Match(LineOutString)
                            If LineMatch IsNot Nothing AndAlso LineMatch.Success Then
                                If LineMatch.Groups(scOption) Is Nothing OrElse _
                                    String.IsNullOrEmpty(LineMatch.Groups(scOption).Value) Then
                                    LineOutString = LineRegex2.Replace(LineOutString, _
                                    "Set ${rs} = ${db}.OpenRecordset(${SQL}, dbOpenDynaset)")
                                End If
                            End If
                        Case "MsgBox"
                            ' A generated error message line is replaced by the freshly built one,
                            ' which carries its own 8 spaces, so no tabs or number are added.
                            ' Other MsgBox calls are numbered like normal statements.
                            If LineOutString.Contains("""Error in:") Then
                                CurrentPreCodeTabs = 0
                                CurrentLineNumber = 0
                                LineOutString = ErrorMsgBoxLine
                            Else
                                CurrentPreCodeTabs = PreSp
                                CurrentLineNumber = LineNumber
                                LineNumber += 1
                            End If
                        Case "Print", "Assert"
                            ' Debug.Print and Debug.Assert both give these words. Only the
                            ' generated error print is rebuilt, and the other lines are indented
                            ' without a number.
                            If LineOutString.StartsWith("Debug.Print ""Error in:") Then
                                CurrentPreCodeTabs = 0
                                CurrentLineNumber = 0
                                LineOutString = ErrorPrintLine
                            Else
                                CurrentPreCodeTabs = PreSp
                                CurrentLineNumber = 0
                            End If
                        ' A closer moves the indent back one level before it is written, but never
                        ' below StartTabs.
                        Case "End If", "End Select", "End With", "Next", "Loop", "Wend"
                            If PreSp > StartTabs Then PreSp -= 1
                            CurrentPreCodeTabs = PreSp
                            CurrentLineNumber = 0
                        ' The indent is already raised by the opener, so these lines sit one level
                        ' back. After "Select Case x" at 2 tabs, PreSp is 3, each Case is at 2 and
                        ' its body at 3, and End Select brings PreSp back to 2.
                        Case "Case", "Else", "ElseIf"
                            CurrentPreCodeTabs = PreSp - 1
                            CurrentLineNumber = 0
                        ' Loop and block openers are written at the current level, and the lines
                        ' after them go one level deeper.
                        Case "Do", "Select", "For", "With", "While"
                            CurrentPreCodeTabs = PreSp
                            CurrentLineNumber = 0
                            PreSp += 1

                        ' Calls to LogMessage are placed at a fixed 7 tabs (28 columns) without a
                        ' number.
                        Case "LogMessage"
                            CurrentPreCodeTabs = 7
                            CurrentLineNumber = 0
                        ' A declaration or End line inside the body is reported, left at column 0,
                        ' and numbering restarts at 11.
                        Case "End Sub", "End Function", "End Property", _
                    "Private", "Public", "Friend", _
                    "Sub", "Function", "Property"
                            _ErrMsg.ErrMsg("Mixed Procedures", False, "", False)
                            CurrentPreCodeTabs = 0
                            CurrentLineNumber = 0
                            LineNumber = 11
                        Case Else
                            ' Only a line ending in Then opens a level, so "If a Then" indents the
                            ' lines after it, while the single-line "If a Then b" does not. A line
                            ' ending in ":" is a label and goes to column 0.
                            If LineOutString.EndsWith("Then") Then
                                CurrentPreCodeTabs = PreSp
                                CurrentLineNumber = LineNumber
                                PreSp += 1
                                LineNumber += 1
                            ElseIf LineOutString.EndsWith(":") Then
                                CurrentPreCodeTabs = 0
                                CurrentLineNumber = 0
                            Else
                                CurrentPreCodeTabs = PreSp
                                CurrentLineNumber = LineNumber
                                LineNumber += 1
                            End If
                    End Select

                    If CurrentPreCodeTabs <> -1 OrElse _
                    String.IsNullOrEmpty(ActiveLines(ALC)) Then
                        ActiveLines(ALC) = PreSpaces(CurrentPreCodeTabs, CurrentLineNumber) & _
                            LineOutString
                    End If

                    ' Continuation lines inside a statement are re-indented one tab deeper than
                    ' the statement itself.
                    Static InLineRegex As New Regex("_\r\n(?<s>\s*)")
                    ActiveLines(ALC) = InLineRegex.Replace(ActiveLines(ALC), _
                    "_" & vbCrLf & PreSpaces(CurrentPreCodeTabs + 1))
                Next
                ' The handler template is added after the last line only when the label with its
                ' colon appears nowhere in the original procedure.
                If Not sInputPre.Contains(ErrorHandlerLabel & ":") Then
                    ActiveLines(UBound(ActiveLines)) &= vbCrLf & sNewEHCode
                End If

                ' Finds the last line that is exactly the label, which labels are because they get
                ' no margin. The missing handler lines are attached after it, and the last line is
                ' used when there is none.
                Dim ErrRowNumber As Integer = UBound(ActiveLines)
                For RowLC As Integer = UBound(ActiveLines) To 0 Step -1
                    If ActiveLines(RowLC) = ErrorHandlerLabel & ":" Then
                        ErrRowNumber = RowLC
                        Exit For
                    End If
                Next
                Dim CodeString As String = Join(ActiveLines, vbNewLine)

                ' These checks use the text from before any additions. Each of the print, assert
                ' and message lines is added only if it is not already present.
                If CodeString.Contains(vbNewLine & ErrorHandlerLabel & ":") Then
                    If Not CodeString.Contains(ErrorPrintLine.Trim) Then
                        ActiveLines(ErrRowNumber) &= vbNewLine & ErrorPrintLine
                    End If

                    If Not CodeString.Contains("Debug.Assert False") Then
                        ActiveLines(ErrRowNumber) &= vbNewLine & _
                            Space(8) & "Debug.Assert False"
                    End If

                    If Not CodeString.Contains(ErrorMsgBoxLine.Trim) Then
                        ActiveLines(ErrRowNumber) &= vbNewLine & ErrorMsgBoxLine
                    End If
                    ' The On Error GoTo line goes in front of the first code line, at the
                    ' StartTabs margin, unless the code already has it or uses On Error Resume
                    ' Next.
                    If Not CodeString.Contains(OnErrorRow) AndAlso _
        Not CodeString.Contains("On Error Resume Next") Then
                        ActiveLines(0) = PreSpaces(StartTabs) & OnErrorRow & vbNewLine & ActiveLines(0)
                    End If
                End If

                ' Reassembly order: Pre, Declaration, the rebuilt lines, End, then Footer, each
                ' followed by a line break.
                CodeString = ""
                If ProcedureMatch.Groups("Pre") IsNot Nothing AndAlso _
                    Not String.IsNullOrEmpty(ProcedureMatch.Groups("Pre").Value) Then
                    CodeString = ProcedureMatch.Groups("Pre").Value
                End If
                CodeString &= ProcedureMatch.Groups("Declaration").Value & vbNewLine & _
        Join(ActiveLines, vbNewLine) & vbNewLine & _
    ProcedureMatch.Groups("End").Value & vbNewLine

                If ProcedureMatch.Groups("Footer") IsNot Nothing AndAlso _
                    Not String.IsNullOrEmpty(ProcedureMatch.Groups("Footer").Value) Then
                    CodeString &= ProcedureMatch.Groups("Footer").Value & vbNewLine
                End If

                ' The old and new texts are compared row by row, ignoring trailing spaces, so a
                ' change in trailing spaces or surrounding blank lines alone keeps the original
                ' text.
                Dim ProcTextRows As String() = Split(sInputPre.Trim((" " & vbCrLf).ToCharArray), vbNewLine)
                Dim NewTextRows As String() = Split(CodeString.Trim((" " & vbCrLf).ToCharArray), vbNewLine)


                If UBound(NewTextRows) > UBound(ProcTextRows) Then
                    Return CodeString
                ElseIf UBound(NewTextRows) < UBound(ProcTextRows) Then
                    Return CodeString
                Else
                    For RowInc As Integer = 0 To UBound(NewTextRows)
                        If NewTextRows(RowInc).TrimEnd <> _
                     ProcTextRows(RowInc).TrimEnd Then
                            Return CodeString
                        End If
                    Next
                End If

                Return sInputPre
            Catch ex As Exception
                If _ErrMsg.ErrMsg(ex) Then Stop
                Return "-"
            End Try
        End Function

        ''' <summary>
        ''' The CodeModule default member with a start line and a count returns the module's full
        ''' text; on failure "" is returned.
        ''' </summary>
        Private Function CodeModuleText(ByVal CodeModule As CodeModule) As String
            Try
                Return CodeModule(1, CodeModule.CountOfLines)
            Catch ex As Exception
                If _ErrMsg.ErrMsg(ex) Then Stop
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' Runs AddErrorHandler on every component of the active project after an OK/Cancel prompt
        ''' whose default button is Cancel.
        ''' </summary>
        Private Sub AddErrorHandlerToProject()
            Try
                If MsgBox("This will reformate all code in VB project, undo is not suported", _
                        MsgBoxStyle.OkCancel + MsgBoxStyle.DefaultButton2) <> MsgBoxResult.Ok Then
                    Exit Sub
                End If
                Dim VBProject As VBProject = Application.ActiveVBProject
                If VBProject Is Nothing Then Exit Sub
                For Each Component As Object In VBProject.VBComponents
                    ' Each component has its own Try, so one failing component does not stop the
                    ' rest.
                    Try
                        Dim CodeModule As CodeModule = CType(Component, VBComponent).CodeModule

                        _ErrMsg.ErrMsg("m02", False, "", False)
                        ' bShowMsg False suppresses the per-module messages, and one "Done"
                        ' appears at the end.
                        AddErrorHandler(CodeModule, False)
                        System.Windows.Forms.Application.DoEvents()
                    Catch ex As Exception : If _ErrMsg.ErrMsg(ex) Then Stop
                    End Try
                Next
                MsgBox("Done")
            Catch ex As Exception
                If _ErrMsg.ErrMsg(ex) Then Stop
            End Try
        End Sub

        ''' <summary>
        ''' Rewrites one code module: the one passed in, or else the module of the active code pane.
        ''' CodeModule is ByRef, so a caller passing an empty variable gets the module back.
        ''' </summary>
        Public Sub AddErrorHandler( _
         Optional ByRef CodeModule As CodeModule = Nothing, _
         Optional ByVal bShowMsg As Boolean = True)
            Try
                Dim CodePane As CodePane = Nothing
                ' When Application is set, the active pane is needed even if a module was passed.
                ' It only has to exist, because a passed module still stays the one processed.
                If Me.Application IsNot Nothing Then
                    CodePane = Me.Application.ActiveCodePane
                ElseIf CodeModule IsNot Nothing Then
                    CodePane = CodeModule.CodePane
                End If
                If CodePane Is Nothing Then
                    If _ErrMsg.DebugInVisualStudio Then Debugger.Break()
                    MsgBox("Please select a code window")
                    Exit Sub
                End If
                If CodeModule Is Nothing Then CodeModule = CodePane.CodeModule

                Dim OldCode As String = _
                    CodeModuleText(CodeModule).TrimEnd((" " & vbCrLf).ToCharArray)
                Dim NewCode As String = AddErrorHandlerToModuleOrClass(CodeModule.Name, OldCode)
                ' With bShowMsg False, an unchanged module gives no message and no rewrite.
                If bShowMsg OrElse OldCode <> NewCode Then
                    If OldCode = NewCode Then
                        MsgBox("No Change")
                    Else
                        ' The whole module is replaced by deleting all lines and inserting the new
                        ' text, so trailing blank lines removed by the trim are not restored.
                        CodeModule.DeleteLines(1, CodeModule.CountOfLines)
                        CodeModule.InsertLines(1, NewCode)
                        If bShowMsg Then MsgBox("Done")
                    End If
                End If
            Catch ex As Exception
                If _ErrMsg.ErrMsg(ex) Then Stop
            End Try
        End Sub


        ''' <summary>
        ''' Returns the button with this caption on the "Add-Ins" command bar, creating it if none
        ''' exists. Each step has its own Try so the report names the step that failed, and Nothing
        ''' is returned on any failure.
        ''' </summary>
        Private Function AddToAddInCommandBar(ByVal sCaption As String) As CommandBarButton
            Try
                If Application Is Nothing Then Return Nothing
                Dim Button As CommandBarButton = Nothing
                Dim CommandsContainer As CommandBar = Nothing
                Try
                    CommandsContainer = Application.CommandBars("Add-Ins")
                Catch ex As Exception
                    _ErrMsg.ErrMsg("VBInstance.CommandBars Is Not Accessed", False, "", False)
                    _ErrMsg.ErrMsg(ex)
                    Return Nothing
                End Try
                If CommandsContainer Is Nothing Then Return Nothing

                Try
                    ' Reading Count only tests that the Controls collection can be reached before
                    ' it is enumerated.
                    Dim i As Integer = CommandsContainer.Controls.Count
                Catch ex As Exception
                    _ErrMsg.ErrMsg("CommandsContainer.Controls Is Not Accessed", False, "", False)
                    _ErrMsg.ErrMsg(ex)
                    Return Nothing
                End Try

                Try

                    For Each co As CommandBarControl In CommandsContainer.Controls
                        ' Reuses an existing button with the same caption so that repeated calls
                        ' do not add duplicates.
                        If co.Caption = sCaption AndAlso _
                        co.Type = MsoControlType.msoControlButton Then
                            Button = co
                            Exit For
                        End If
                    Next
                Catch ex As Exception
                    _ErrMsg.ErrMsg("check in it already exisit", False, "", False)
                    _ErrMsg.ErrMsg(ex)
                    Return Nothing
                End Try
                If Button Is Nothing Then
                    Try
                        Button = _
                        CType(CommandsContainer.Controls. _
Add(Type:=MsoControlType.msoControlButton),  _
CommandBarButton)
                    Catch ex As Exception
                        _ErrMsg.ErrMsg("CommandsContainer.Controls.Add", False, "", False)
                        _ErrMsg.ErrMsg(ex)
                        Return Nothing
                    End Try
                End If
                If Button IsNot Nothing Then
                    Button.Caption = sCaption
                    Button.Visible = True
                    Button.Enabled = True
                End If
                Return Button
            Catch ex As Exception
                If _ErrMsg.ErrMsg(ex) Then Stop
            End Try
            Return Nothing
        End Function
        ''' <summary>
        ''' Imports MMW.txt from Form1.ReleaseStartupPath into the active project unless a component
        ''' named MMW already exists.
        ''' </summary>
        Sub InsertMWC()
            Try
                For Each d As Microsoft.Vbe.Interop.VBComponent In Me.Application.ActiveVBProject.VBComponents
                    If d.Name = "MMW" Then Exit Sub
                Next
                Me.Application.ActiveVBProject.VBComponents.Import( _
                 Form1.ReleaseStartupPath & "\MMW.txt")
            Catch ex As Exception
                If _ErrMsg.ErrMsg(ex) Then Stop
            End Try
        End Sub
        ''' <summary>
        ''' Same as InsertMWC for NPModule.txt and the NPModule component.
        ''' </summary>
        Sub InsertDBFunctions()
            Try
                For Each d As Microsoft.Vbe.Interop.VBComponent In Me.Application.ActiveVBProject.VBComponents
                    If d.Name = "NPModule" Then Exit Sub
                Next
                Me.Application.ActiveVBProject.VBComponents.Import( _
                 Form1.ReleaseStartupPath & "\NPModule.txt")
            Catch ex As Exception
                If _ErrMsg.ErrMsg(ex) Then Stop
            End Try
        End Sub

        ''' <summary>
        ''' The commands this add-in offers, yielded in menu order. AddErrorHandler is called with
        ''' its optional defaults, so it works on the active code pane and shows its messages.
        ''' </summary>
        Protected Overrides Iterator Function Commands() As System.Collections.Generic.IEnumerable(Of CommandInfo)
            Try
                Yield New VBACommandInfo(AddressOf AddErrorHandler, "Add error handler to current file", "")
                Yield New VBACommandInfo(AddressOf AddErrorHandlerToProject, "Add error handler to project", "")
            Catch ex As Exception
                If _ErrMsg.ErrMsg(ex) Then Stop
            End Try
        End Function

    End Class
End Namespace
