' Stand-in for the VB run-time's GetObject (Microsoft.VisualBasic.Interaction.GetObject) where it
' attaches to a running Word: Mono has no running-object table, so GetObject(, "Word.Application")
' gives the Word stand-in running in this process. Every other call, and the call when no Word
' runs, goes on to the run-time's own GetObject and fails as it does.
Public Module RunningObjects
    Public Function GetObject(Optional PathName As String = Nothing, Optional [Class] As String = Nothing) As Object
        If String.IsNullOrEmpty(PathName) AndAlso String.Equals([Class], "Word.Application", StringComparison.OrdinalIgnoreCase) AndAlso _
            Microsoft.Office.Interop.Word.Application.Running.Count > 0 Then
            Return Microsoft.Office.Interop.Word.Application.Running(0)
        End If
        Return Microsoft.VisualBasic.Interaction.GetObject(PathName, [Class])
    End Function
End Module
