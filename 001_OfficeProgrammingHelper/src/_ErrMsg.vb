' Logs error text to a file under C:\Temp and to the console, and can also show it in a message
' box. The exception overload passes the message and stack trace to the string overload and
' returns DebugInVisualStudio, which callers use to decide whether to Stop. That function returns
' False, so such callers log and continue.
Option Compare Text
Imports System.IO
Imports System.Runtime.InteropServices
Module _ErrMsg

  <DllImport("kernel32.dll", EntryPoint:="GetModuleFileName", SetLastError:=True)>
  Private Function GetModuleFileName(<[In]()> ByVal hModule As IntPtr, <Out()> ByVal lpFilename As System.Text.StringBuilder, <[In]()> <MarshalAs(UnmanagedType.U4)> ByVal nSize As Integer) As Integer
  End Function

  Public Function DebugInVisualStudio() As Boolean
    Try
      Return False
    Catch ex As Exception
      If ErrMsg(ex) Then Stop
      Return False
    End Try
  End Function

  Private Sub BreakIfRunningInVisualStudio()
    If DebugInVisualStudio() Then Stop
  End Sub

  Private Function RunningInVisualStudio() As Boolean
    Try
      ' Without an attached debugger it returns False at once. Otherwise it compares the
      ' application path with the process executable path from GetModuleFileName and returns True
      ' when they differ.
      If Not System.Diagnostics.Debugger.IsAttached Then Return False
      Dim sb As New System.Text.StringBuilder(1024)
      GetModuleFileName(IntPtr.Zero, sb, sb.Capacity)
      Return Application.ExecutablePath.ToLower <> sb.ToString.ToLower
    Catch ex As Exception
      If ErrMsg(ex) Then Stop
      Return False
    End Try
  End Function

  ''' <summary>
  ''' If sMsg start with "<" LogOnce property is ignored
  ''' </summary>
  ''' <param name="sMsg"></param>
  ''' <param name="bShow"></param>
  ''' <param name="LogFileName"></param>
  ''' <param name="LogOnce"></param>
  Public Sub ErrMsg(ByVal sMsg As String, Optional bShow As Boolean = False, Optional ByVal LogFileName As String = "", Optional ByVal LogOnce As Boolean = False)
    Try
      ' Static locals keep the list of logged messages and the last log file across calls for the
      ' life of the process.
      Static LogOnceL As List(Of String) = New List(Of String)
      Static LogFile As String

      Dim FNum As Integer

      LogFileName = Trim(LogFileName)

      ' A message already logged is skipped, unless it starts with "<" and LogOnce is True; in
      ' that case it is neither checked nor recorded.
      If Left(sMsg, 1) <> "<" OrElse
         Not LogOnce Then
        If LogOnceL.Contains(sMsg) Then Exit Sub
        LogOnceL.Add(sMsg)
      End If

      Dim CurLogFile As String = ""

      FNum = FreeFile()

      If Not Directory.Exists("C:\Temp") Then MkDir("C:\Temp")

      If LogFileName <> "" Then
        CurLogFile = "C:\Temp\" & LogFileName & ".txt"
      Else
        CurLogFile = "C:\Temp\Errors.txt"
      End If

      If String.IsNullOrEmpty(LogFile) Then
        LogFile = CurLogFile
      End If

      ' On a switch to a different log file, the previous file is first deleted if it is over
      ' 102400 bytes. It then gets a date line appended, which recreates it if it was deleted,
      ' before LogFile moves to the new path.
      If LogFile <> CurLogFile Then
        If System.IO.File.Exists(LogFile) AndAlso FileLen(LogFile) > 102400 Then Kill(LogFile)

        FileOpen(FNum, LogFile, OpenMode.Append, OpenAccess.Write, OpenShare.Default)

        Print(FNum, Environment.NewLine & Environment.NewLine & "Date: " & DateAndTime.Now.ToString("yyyy/MM/dd HH:mm:ss") & Environment.NewLine)

        FileClose(FNum)

        LogFile = CurLogFile
      End If

      FNum = FreeFile()

      FileOpen(FNum, LogFile, OpenMode.Append, OpenAccess.Write, OpenShare.Default)

      Print(FNum, Environment.NewLine & Environment.NewLine & "Date: " & DateAndTime.Now.ToString("yyyy/MM/dd HH:mm:ss") & Environment.NewLine)

      Print(FNum, sMsg)

      FileClose(FNum)

      ' Console failures are swallowed so they cannot skip the optional message box.
      Try
        System.Console.WriteLine()
        System.Console.WriteLine(sMsg)
        System.Console.WriteLine()
      Catch
      End Try

      If bShow Then MsgBox(sMsg)

    Catch ex As Exception
      If DebugInVisualStudio() Then Stop
    End Try
  End Sub

  ''' <param name="ex"></param>
  Public Function ErrMsg(ByVal ex As Exception) As Boolean

    If ex Is Nothing Then Return False

    _ErrMsg.ErrMsg(ex.Message & Environment.NewLine & ex.StackTrace & Environment.NewLine)

    Return DebugInVisualStudio()
  End Function


End Module
