' Finds a running Word, shows its Visual Basic editor and connects an OfficeSharedAddin to it in
' external mode. It then passes the module in the editor's active code pane to the add-in's
' VBAAddin, which adds an error handler. VBAAddin is read only after OnConnection returns, and any
' exception goes to _ErrMsg.ErrMsg.
Imports Microsoft.Office.Interop
Imports DEBUG = System.Diagnostics.Debug


Module MAddEHToWordMacro
    Sub AddEHToWordMacro()
        Try
            Dim OfficeAddin As New OfficeProgrammingHelper.Addin.OfficeSharedAddin
            Dim wordApp As Word.Application = Nothing
            Try
                ' GetObject with no path returns the running instance and throws when there is
                ' none, so the empty Catch leaves wordApp as Nothing for the check below.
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
            If wordApp.ShowVisualBasicEditor = False Then wordApp.ShowVisualBasicEditor = True
            Dim vbe As Microsoft.Vbe.Interop.VBE = wordApp.VBE
            If vbe Is Nothing Then If _ErrMsg.DebugInVisualStudio Then Stop
            OfficeAddin.IgnoreControl = True
            OfficeAddin.OnConnection(wordApp, Extensibility.ext_ConnectMode.ext_cm_External, Nothing, Nothing)
            Dim vVBAAddin = OfficeAddin.VBAAddin
            If vVBAAddin IsNot Nothing Then
                If _ErrMsg.DebugInVisualStudio Then Stop
                ' The selected pane gets the handler; with none no module is changed.
                If vbe IsNot Nothing Then If vbe.ActiveCodePane IsNot Nothing Then vVBAAddin.AddErrorHandler(vbe.ActiveCodePane.CodeModule, True)

            End If
        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then Stop
        End Try

    End Sub
End Module
