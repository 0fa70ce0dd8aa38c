Imports Extensibility
Imports Microsoft.Office.Core
Imports Microsoft.Vbe.Interop
Imports OfficeProgrammingHelper.Addin

''' <summary>
''' Plays Word and its VBA editor (the stand-ins in stubs/) for the add-ins: the VBA modules in the
''' files on the command line are opened in a running Word, then the add-ins are used as Word, the
''' editor and a macro use them. The message boxes wait for an answer on the display.
''' </summary>
Module Program
    Sub Main(ByVal Args As String())
        Dim Word As New Microsoft.Office.Interop.Word.Application
        For Each Arg As String In Args
            Word.VBE.ActiveVBProject.VBComponents.Import(Arg)
        Next
        Dim FirstModule As CodeModule = Nothing
        For Each Component As VBComponent In Word.VBE.ActiveVBProject.VBComponents
            FirstModule = Component.CodeModule : Exit For
        Next
        If FirstModule Is Nothing Then Console.WriteLine("Usage: AddinExample.exe <VBA module file>...") : Exit Sub
        For Each Component As VBComponent In Word.VBE.ActiveVBProject.VBComponents
            Dim Pane As CodePane = Component.CodeModule.CodePane ' the user opens each module's code window; the last is selected
        Next

        Console.WriteLine("== Module1.Main (add error handler to the selected code pane of the running Word)")
        OfficeProgrammingHelper.Module1.Main()
        PrintModules(Word.VBE)

        Console.WriteLine("== Ribbon XML for " & Word.Name)
        Dim Office As OfficeSharedAddin = OfficeSharedAddin.Instance
        Dim CustomUI As String = CType(Office, IRibbonExtensibility).GetCustomUI("Microsoft.Word.Document")
        Console.WriteLine(CustomUI)
        Word.ShowVisualBasicEditor = False
        Dim OnAction As String = Text.RegularExpressions.Regex.Match(CustomUI, "onAction=""(\w+)""").Groups(1).Value
        CallByName(Office, OnAction, CallType.Method, New RibbonControl)
        Console.WriteLine("== Pressed ""Open VBE Window"" (" & OnAction & "): ShowVisualBasicEditor = " & Word.ShowVisualBasicEditor)

        Dim Editor As New VBAAddin
        CType(Editor, IDTExtensibility2).OnConnection(Word.VBE, ext_ConnectMode.ext_cm_AfterStartup, Nothing, Nothing)
        For Each Button As CommandBarControl In Word.VBE.CommandBars("Add-Ins").Controls
            Console.WriteLine("== Pressed """ & Button.Caption & """")
            Button.Execute()
            PrintModules(Word.VBE)
        Next
        Console.WriteLine("== InsertDBFunctions and InsertMWC")
        Editor.InsertDBFunctions()
        Editor.InsertMWC()
        PrintModules(Word.VBE)

        CType(Editor, IDTExtensibility2).OnDisconnection(ext_DisconnectMode.ext_dm_UserClosed, Nothing)
        CType(Office, IDTExtensibility2).OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, Nothing)
        Console.WriteLine("== Disconnected: " & Word.VBE.CommandBars("Add-Ins").Controls.Count & " buttons left on the Add-Ins bar")
        Word.Quit()
    End Sub

    Private Sub PrintModules(ByVal VBE As VBE)
        For Each Component As VBComponent In VBE.ActiveVBProject.VBComponents
            Console.WriteLine("--- " & Component.Name)
            If Component.CodeModule.CountOfLines > 0 Then Console.WriteLine(Component.CodeModule.Lines(1, Component.CodeModule.CountOfLines))
        Next
    End Sub

    Private Class RibbonControl
        Implements IRibbonControl
        Public ReadOnly Property Id As String = "VBAEH" Implements IRibbonControl.Id
    End Class
End Module
