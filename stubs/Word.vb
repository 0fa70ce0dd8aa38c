' Stand-in for Word's interop assembly (Microsoft.Office.Interop.Word): a Word application running in
' this process, with its VBA editor. Only the members the project and its examples call.
Namespace Microsoft.Office.Interop.Word
    Public Class Application
        ''' <summary>The Word applications running in this process, newest last.</summary>
        Friend Shared ReadOnly Running As New List(Of Application)

        Public ReadOnly Property Name As String = "Microsoft Word"
        Public ReadOnly Property Version As String = "16.0"
        Public ReadOnly Property Path As String = AppDomain.CurrentDomain.BaseDirectory
        Public ReadOnly Property VBE As New Microsoft.Vbe.Interop.VBE
        Public Property ShowVisualBasicEditor As Boolean

        Public Sub New()
            Running.Add(Me)
        End Sub

        Public Sub Quit()
            Running.Remove(Me)
        End Sub
    End Class
End Namespace
