' Stand-in for Windows' rundll32.exe as the program calls it: "rundll32.exe url.dll,FileProtocolHandler
' <file>" (the shell opening a file with the program registered for it). It opens nothing and says
' which file it was asked to open.
Module Rundll32
    Sub Main(args As String())
        If args.Length = 0 Then Return
        Console.WriteLine(args(0) & ": asked to open " & String.Join(" ", args, 1, args.Length - 1))
    End Sub
End Module
