' Stand-in for the VB run-time's MkDir (Microsoft.VisualBasic.FileSystem.MkDir). Under Mono it makes
' a folder named "C:\Temp" in one piece (folder creation doesn't map "\" under MONO_IOMAP=all, while
' file calls do), so _ErrMsg's log "C:\Temp\Errors.txt" could not be opened and no error was
' reported. Here "\" separates folders, as on Windows.
Public Module MkDirStandIn
    Public Sub MkDir(Path As String)
        IO.Directory.CreateDirectory(Path.Replace("\"c, "/"c))
    End Sub
End Module
