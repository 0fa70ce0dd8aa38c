' Main runs the same steps as AddEHToWordMacro: it finds the running Word, shows its VBA editor
' and connects OfficeSharedAddin externally. It then passes the active code pane's module to
' VBAAddin.AddErrorHandler. Here the Stop on a missing VBE does not depend on
' _ErrMsg.DebugInVisualStudio.
Imports System.Reflection
Imports Microsoft.Office.Interop


Module Module1
    Sub Main()
        Try
            Dim OfficeAddin As New OfficeProgrammingHelper.Addin.OfficeSharedAddin
            Dim wordApp As Word.Application = Nothing
            Try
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
            If vbe Is Nothing Then Stop
            OfficeAddin.IgnoreControl = True
            ' OnConnection gets Word as the host application with ext_cm_External, and Nothing for
            ' the add-in instance and the custom arguments. VBAAddin is read only after this call.
            OfficeAddin.OnConnection(wordApp, Extensibility.ext_ConnectMode.ext_cm_External, Nothing, Nothing)
            Dim vVBAAddin = OfficeAddin.VBAAddin
            If vVBAAddin IsNot Nothing Then
                If _ErrMsg.DebugInVisualStudio Then Stop
                ' The selected code pane gets the handler; with none nothing is changed.
                If vbe IsNot Nothing Then If vbe.ActiveCodePane IsNot Nothing Then vVBAAddin.AddErrorHandler(vbe.ActiveCodePane.CodeModule, True)

            End If
        Catch ex As Exception
            ' Stop is reached only when _ErrMsg.ErrMsg returns True for the caught exception.
            If _ErrMsg.ErrMsg(ex) Then Stop
        End Try

    End Sub

    Public Class c1
    End Class
End Module
