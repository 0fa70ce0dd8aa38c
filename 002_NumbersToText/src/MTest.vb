''' <summary>
''' Constructs a NumberToArabicWords object and hits Stop when _ErrMsg.DebugInVisualStudio or
''' _ErrMsg.ErrMsg returns True.
''' </summary>
Module MTest
    Sub main()
        Try
            Dim vNumberToArabicWords As New NumberToArabicWords
            If _ErrMsg.DebugInVisualStudio Then Stop
        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then Stop
        End Try
    End Sub
End Module
