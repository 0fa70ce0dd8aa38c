Imports System.Reflection
Imports Microsoft.Office.Interop


Module Module1
    Sub Main()
        Try
            Dim Recorder As New OfficeProgrammingHelper.Addin.OfficeSharedAddin
            Dim wordApp As Word.Application = Nothing
            Try
                ' GetObject without a path throws when Word is not running; the empty Catch leaves
                ' wordApp Nothing for the check below.
                wordApp = GetObject(, "Word.Application")
            Catch
            End Try
            If wordApp Is Nothing Then
                MsgBox("Please open microsoft word and select a code modlue to add error handler to it", MsgBoxStyle.OkOnly) : Exit Sub

            End If
            If wordApp Is Nothing Then
                If _ErrMsg.DebugInVisualStudio Then Stop
                Exit Sub
            End If
            ' The editor is shown before VBE and its code panes are read.
            If wordApp.ShowVisualBasicEditor = False Then wordApp.ShowVisualBasicEditor = True
            Dim N As String = wordApp.Name
            Dim V As String = wordApp.Version
            Dim vbe As Microsoft.Vbe.Interop.VBE = wordApp.VBE
            If vbe Is Nothing Then Stop
            Recorder.IgnoreControl = True
            Recorder.OnConnection(wordApp, Extensibility.ext_ConnectMode.ext_cm_External, Nothing, Nothing)
            Dim mc = Recorder.VBAAddin
            If mc IsNot Nothing Then
                If _ErrMsg.DebugInVisualStudio Then Stop
                ' Only the first code pane gets the handler, as the collection is 1-based; with no
                ' panes nothing is changed.
                If vbe IsNot Nothing Then If vbe.CodePanes.Count > 0 Then mc.AddErrorHandler(vbe.CodePanes.Item(1).CodeModule, True)

            End If
        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then Stop
        End Try

    End Sub

    Public Class c1
    End Class
End Module
