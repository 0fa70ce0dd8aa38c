' Writes diagnostic text to a log file under C:\Temp, echoes it to the console and can show it in
' a message box; it also exposes a small class to COM. The string overload of ErrMsg keeps two
' static values across calls: the messages already logged, and the file last written to. Switching
' to another log name stamps the previous file with a date line and may trim it. The exception
' overload passes its text to the string overload and returns False, which the other helpers test
' before calling Debugger.Break.
Option Compare Text

Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Windows.Forms

Module _ErrMsg

    Public Function DebugInVisualStudio() As Boolean
        Try
            Return False
        Catch ex As Exception
            If ErrMsg(ex) Then Debugger.Break()
            Return False
        End Try
    End Function

    Private Sub BreakIfRunningInVisualStudio()

        If DebugInVisualStudio() Then Debugger.Break()

    End Sub

    Private Function RunningInVisualStudio() As Boolean
        Try
            Dim sb As New StringBuilder(1024)

            ' With a null module handle, the Win32 call fills the buffer with the path of the
            ' current process's executable, up to the buffer's 1024-character capacity.
            GetModuleFileName(IntPtr.Zero, sb, sb.Capacity)
            Return Application.ExecutablePath <> sb.ToString.ToLower

        Catch ex As Exception
            If ErrMsg(ex) Then Debugger.Break()
            Return False
        End Try
    End Function

    <DllImport("kernel32.dll", SetLastError:=True)>
    Private Function GetModuleFileName(
    <[In]> hModule As IntPtr,
    <Out> lpFilename As StringBuilder,
    <[In]> <MarshalAs(UnmanagedType.U4)> nSize As Integer) As Integer

    End Function

    Public Sub ErrMsg(ByVal sMsg As String, Optional bShow As Boolean = False, Optional ByVal LogFileName As String = "", Optional ByVal LogOnce As Boolean = False)
        Try

            ' Kept for the life of the process, so a message that has already been written is
            ' skipped on later calls.
            Static _Errors As New List(Of String)

            LogFileName = Trim(LogFileName)

            ' The duplicate check is bypassed only for a message that starts with "<" and is sent
            ' with LogOnce True. For example, "<Start>" with LogOnce True is logged on every call,
            ' but with LogOnce False it is logged once.
            If Left(sMsg, 1) <> "<" OrElse Not LogOnce Then
                If _Errors.Contains(sMsg) Then Exit Sub
                _Errors.Add(sMsg)
            End If

            Dim LogFile As String = ""
            Dim id As Integer = FreeFile()

            If Not Directory.Exists("C:\Temp") Then
                MkDir("C:\Temp")
            End If

            If LogFileName <> "" Then
                LogFile = "C:\Temp\" & LogFileName & ".txt"
            Else
                LogFile = "C:\Temp\Errors.txt"
            End If

            Static _ActiveLogFile As String

            ' On the first call, the active file becomes whichever file this call targets.
            If String.IsNullOrEmpty(_ActiveLogFile) Then _ActiveLogFile = LogFile

            ' When the target file changes, the previous file is deleted if it is over 102400
            ' bytes. A date line is then appended to it before the new file becomes active.
            If _ActiveLogFile <> LogFile Then
                If File.Exists(_ActiveLogFile) AndAlso
                    FileLen(_ActiveLogFile) > 102400 Then
                    Kill(_ActiveLogFile)
                End If
                FileOpen(id, _ActiveLogFile, OpenMode.Append, OpenAccess.Write)
                Print(id, Environment.NewLine & Environment.NewLine & "Date: " & Now.ToString("yyyy/MM/dd HH:mm:ss") & Environment.NewLine)
                FileClose(id)
                _ActiveLogFile = LogFile
            End If

            id = FreeFile()
            FileOpen(id, _ActiveLogFile, OpenMode.Append, OpenAccess.Write)
            Print(id, Environment.NewLine & Environment.NewLine & "Date: " & Now.ToString("yyyy/MM/dd HH:mm:ss") & Environment.NewLine)
            Print(id, sMsg)
            FileClose(id)

            ' Console errors are swallowed here, so they never reach the outer handler after the
            ' file has been written.
            Try
                Console.WriteLine()
                Console.WriteLine(sMsg)
                Console.WriteLine()
            Catch ex As Exception
            End Try

            If bShow Then MsgBox(sMsg)

        Catch ex As Exception
            If DebugInVisualStudio() Then Debugger.Break()
        End Try
    End Sub

    Public Function ErrMsg(ByVal ex As Exception) As Boolean

        If ex Is Nothing Then Return False

        ErrMsg(ex.Message & Environment.NewLine & ex.StackTrace & Environment.NewLine)

        ' This is always False, so callers that write "If ErrMsg(ex) Then Debugger.Break()" log
        ' the error without breaking.
        Return False

    End Function

End Module

''' <summary>
''' AutoDual has COM build a dual interface from the public members, and the Guid attribute gives
''' the class a fixed COM identity.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual), Guid("AAA00961-7605-8392-AAAA-000000000045")>
Public Class AutoInterface
    Public Property MyProperty() As Integer = -1
    Public Function MyFunction() As String
        MyFunction = "-"
    End Function
    Public Sub MySub()
    End Sub
End Class
