' Runs a registration helper window that registers, unregisters or debugs libraries named on the
' command line, in a list file or chosen in the form. New reads the command line, and Timer1_Tick
' turns it into a verb and a library or list. DoAction then walks that list, runs requirement
' checks and passes each existing library to RegistrationHelper, with Console output sent to the
' output text box in the first instance. On a 64-bit system a 32-bit first instance relaunches the
' x64 build with a second-instance prefix, waits for it and then counts down ten seconds before
' closing. RunCommand, CommandAction, DLL and the closing flags are the state shared by the
' button, option and timer handlers, and Option Compare Text makes = and Select Case string tests
' case-insensitive.
Option Compare Text
Imports System.ComponentModel
Imports Microsoft.VisualBasic.ApplicationServices
Imports OfficeProgrammingHelper.Addin
Imports System.Reflection

Class Form1
    ''' <summary>
    ''' These verb constants are compared with = and Select Case, so "register" and "REGISTER" both
    ''' match cmdRegister, while the StartsWith tests on RunCommand stay case-sensitive.
    ''' </summary>
    Private Const cmdUnregister = "Unregister"
    Private Const cmdRegister = "Register"
    Private Const cmdDebug = "Debug"
    ''' <summary>
    ''' Marks a relaunched instance; New strips this prefix together with everything up to the first
    ''' "*".
    ''' </summary>
    Private Const cmdSecondInstance = "Second Instance-"
    Private Const Ext = "Type any other key to exit the application"
    Private Const DefaultLibrariesList = "DLLs.txt"
    ''' <summary>
    ''' Timer1_Tick installs this writer as Console output only in the first instance, so this code
    ''' does not redirect a second instance's Console writes.
    ''' </summary>
    Public vTextBoxWriter As TextBoxWriter
    ''' <summary>
    ''' Holds the normalized verb (Register, Unregister or Debug) and is set only in Timer1_Tick;
    ''' DoAction uses it for the admin check.
    ''' </summary>
    Private CommandAction As String
    Private _SecondInstance As Boolean
    ''' <summary>
    ''' Set during DoAction's closing countdown so that a later OK click closes the form instead of
    ''' running the action again.
    ''' </summary>
    Private IsReadyToClose As Boolean

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        Try
            ' Once the countdown has started, or while Cancel is disabled, OK only closes the
            ' form.
            If IsReadyToClose OrElse Not cmdCancel.Enabled Then
                IsClosing = True
                Close()
                Exit Sub
            End If
            If ctlDebugOfficeAddin.Checked Then
                ' Debug mode calls Stop and returns without running DoAction.
                Stop
                Exit Sub
            End If

            ' A user without admin rights who asked to restart as admin is sent to the Option page
            ' instead of running the action.
            If TabControl1.SelectedIndex = InputPage.TabIndex AndAlso
                Not MAdmin.IsRunsAsAdmin AndAlso
                ctlRestartAsAdmin.Checked Then
                TabControl1.SelectedTab = OptionPage
                Exit Sub
            End If
            DoAction()
            ' OK enabled again without the countdown: DoAction stopped early (Option page, missing
            ' list, failed check) and the form stays open.
            If cmdOK.Enabled AndAlso Not IsReadyToClose Then Exit Sub
            IsClosing = True
            Close()
        Catch ex As Exception
            ' The result of ErrMsg decides whether to break with Stop.
            If ErrMsg(ex) Then
                Stop
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Holds the full command line, later rewritten as "&lt;verb&gt; &lt;library&gt;"; the option
    ''' handlers also set it to a bare verb.
    ''' </summary>
    Public RunCommand As String = ""
    ''' <summary>
    ''' Holds a library or list file name, and DoAction reads a name ending in .txt as a list.
    ''' </summary>
    Public DLL As String
    ''' <summary>
    ''' Set by OK, Cancel and Timer1_Tick before Close, and it ends DoAction's countdown loop early.
    ''' </summary>
    Private IsClosing As Boolean
    Public Sub New()
        Try
            RunCommand = Command()
            If RunCommand Is Nothing Then RunCommand = String.Empty
            If Not String.IsNullOrEmpty(RunCommand) Then
                ' A non-empty command line is passed to ErrMsg, with False flags, before the form
                ' is built.
                ErrMsg(RunCommand, False, "", False)
            End If

            ' This call is required by the designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.
            vTextBoxWriter = New TextBoxWriter(OutputTextBox)
            ' Example: "Second Instance-4660*Unregister DLLs.txt" loses the prefix and then
            ' everything through "*", leaving "Unregister DLLs.txt", so the handle number is
            ' dropped; without a "*", IndexOf gives -1 and the whole rest is kept.
            If RunCommand.StartsWith(cmdSecondInstance) Then
                RunCommand = RunCommand.Substring(cmdSecondInstance.Length)
                WindowState = FormWindowState.Minimized
                ' The SecondInstance setter also minimizes the window when it is set to True.
                SecondInstance = True
                RunCommand = RunCommand.Substring(RunCommand.IndexOf("*"c) + 1)
            Else
                WindowState = FormWindowState.Normal
                SecondInstance = False
            End If
        Catch ex As Exception
            If ErrMsg(ex) Then
                Stop
            End If
        End Try
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' Disabling the timer first makes this start-up step run only once.
        Timer1.Enabled = False
        If String.IsNullOrEmpty(RunCommand) Then
            ' With no arguments, an open window of class TWizardForm selects registration of the
            ' default list and one of class TUninstallProgressForm selects unregistration; the
            ' second test runs later, so it wins if both windows exist.
            If NativeMethods.FindWindow("TWizardForm", IntPtr.Zero) <> IntPtr.Zero Then
                RunCommand = "Register DLLs.txt"
            End If
            If NativeMethods.FindWindow("TUninstallProgressForm", IntPtr.Zero) <> IntPtr.Zero Then
                RunCommand = "Unregister DLLs.txt"
            End If
        End If

        If String.IsNullOrEmpty(RunCommand) Then
            RunCommand = ""
        End If
        ' A single word that is a verb gets a trailing space so the split below finds an empty
        ' library, and any other single word becomes a library with the Register verb. An empty
        ' command also falls to Case Else and becomes "Register ".
        If Not RunCommand.Contains(" ") Then ' when used only one parameter
            Select Case RunCommand
                Case cmdRegister, "r", "i", cmdUnregister, "u", cmdDebug, "d"
                    RunCommand &= " "
                Case Else
                    RunCommand = "Register " & RunCommand
            End Select
        End If
        If Not String.IsNullOrEmpty(RunCommand) Then
            ' Example: "u MyLib.dll" splits at the first space into CommandAction "u" and DLL
            ' "MyLib.dll", while "u " gives an empty DLL.
            Dim vSpace = RunCommand.IndexOf(" "c)
            CommandAction = RunCommand.Substring(0, vSpace)
            DLL = RunCommand.Substring(vSpace + 1).Trim
            ' Short verbs are expanded and full verbs take their own case.
            Select Case CommandAction.ToLower
                Case "d"
                    CommandAction = cmdDebug
                Case "u", "unregister"
                    CommandAction = cmdUnregister
                Case "i", "r", "register"
                    CommandAction = cmdRegister
            End Select
            RunCommand = CommandAction & " " & DLL

            If Not SecondInstance Then
                Console.SetOut(vTextBoxWriter)
            End If
            ' With no library the first instance stays open for the user to pick options, while a
            ' second instance always runs and closes without interaction.
            If (Not String.IsNullOrEmpty(DLL)) OrElse SecondInstance Then
                DoAction()
                IsClosing = True
                Close()
            End If
        End If
    End Sub

    Public Shared ReadOnly Property ReleaseStartupPath As String
        Get
            Dim vStartupPath = Application.StartupPath
            ' A startup path ending in "debug" in any case, such as "...\bin\Debug", maps to its
            ' parent "...\bin"; any other path is returned unchanged.
            If vStartupPath.ToLower.EndsWith("debug") Then
                Return IO.Path.GetDirectoryName(vStartupPath)
            Else
                Return vStartupPath
            End If
        End Get
    End Property
    Public Shared ReadOnly Property ReleaseExecutablePath As String
        Get
            ' Computed on first use from ReleaseStartupPath and the running executable's file
            ' name, then kept in the shared field for the rest of the process.
            If String.IsNullOrEmpty(_ReleaseExecutablePath) Then
                _ReleaseExecutablePath = ReleaseStartupPath & "\" & IO.Path.GetFileName(Application.ExecutablePath)
            End If
            Return _ReleaseExecutablePath
        End Get
    End Property
    Private Shared _ReleaseExecutablePath As String
    Private Property SecondInstance As Boolean
        Get
            Return _SecondInstance
        End Get
        Set(value As Boolean)
            ' Setting True minimizes the form, while setting False leaves the window state alone.
            If value Then Me.WindowState = FormWindowState.Minimized
            _SecondInstance = value
        End Set
    End Property
    Public Sub DoAction()
        ' A second instance is never sent to the Option page; without admin rights it switches to
        ' registration entries only.
        If SecondInstance Then
            If DebugInVisualStudio() Then Stop
            If Not MAdmin.IsRunsAsAdmin Then
                ctlRegistrationEntriesOnly.Checked = True
            End If
        Else
            ' In the first instance, Register or Unregister without admin rights and without the
            ' entries-only option returns before any output and leaves OK enabled, so cmdOK_Click
            ' keeps the form open on the Option page. Debug is not checked for admin rights.
            If Not ctlRegistrationEntriesOnly.Checked Then
                Select Case CommandAction
                    Case cmdRegister, cmdUnregister
                        If Not MAdmin.IsRunsAsAdmin Then
                            TabControl1.SelectedTab = OptionPage
                            Exit Sub
                        End If
                End Select
            End If
        End If
        ' OK stays disabled while the list runs, and each early exit below enables it again.
        cmdOK.Enabled = False
        Dim Content As String() = Nothing
        TabControl1.SelectedTab = OutputPage
        Const OK = " > OK"
        Console.WriteLine("Microsoft .NET Framework 4" & OK)

        ConsoleWriteSeprator()
        If Environment.Is64BitProcess Then
            Console.WriteLine("64 Bit Mod")
        ElseIf Environment.Is64BitOperatingSystem Then
            Console.WriteLine("64/32 Bit Mod")
        Else
            Console.WriteLine("32 Bit Mod")
        End If
        ConsoleWriteSeprator()

        Dim DLLRegister = New RegistrationHelper
        ' A .txt name is read as a list, first relative to ReleaseStartupPath and otherwise as
        ' given, and a missing list reports an error and returns. Any other non-empty name becomes
        ' a one-entry list.
        If DLL.ToLower.EndsWith(".txt") Then
            If IO.File.Exists(ReleaseStartupPath & "\" & DLL) Then
                DLL = ReleaseStartupPath & "\" & DLL
            End If
            If Not IO.File.Exists(DLL) Then
                ErrMsg("File Not Found", False, "", False)
                If DebugInVisualStudio() Then
                    Stop
                End If
                cmdOK.Enabled = True
                Exit Sub
            End If
            Content = IO.File.ReadAllLines(DLL)
        ElseIf Not String.IsNullOrEmpty(DLL) Then
            ReDim Content(0)
            Content(0) = DLL
        End If
        ' When there is nothing to process, including a list whose first line is empty, DLLs.txt
        ' beside the release startup path is used instead.
        If Content Is Nothing OrElse Content.Length = 0 OrElse String.IsNullOrEmpty(Content(0)) Then
            Content = IO.File.ReadAllLines(ReleaseStartupPath & "\DLLs.txt")
        End If

        Dim vOfficeVersion = New OfficeVersion
        For Each vDLL As String In Content
            If String.IsNullOrEmpty(vDLL) Then Continue For
            ' Lines starting with ;, # or ' are comments.
            If vDLL.StartsWith(";") OrElse
                vDLL.StartsWith("#") OrElse
                vDLL.StartsWith("'") Then Continue For
            If vDLL.StartsWith("?") Then ' request
                ' Requirement lines are trimmed of tabs, spaces and "?", so "? PIA" becomes "PIA",
                ' and an unknown request is ignored. On a failed check the user can continue with
                ' Y, or stop with N, which shows help and returns with OK enabled.
                Dim Req = vDLL.Trim((vbTab & " ?").ToCharArray)
                Select Case Req
                    Case "MS Office"
                        Console.Write("MS Office")
                        Dim OfficeVersion = vOfficeVersion.GetOfficeVersion
                        If Not String.IsNullOrEmpty(OfficeVersion) Then
                            Console.WriteLine(Environment.NewLine &
                                "Installed Office Version: " &
                                OfficeVersion & OK)
                        ElseIf ExitOnConditionFail() Then
                            cmdOK.Enabled = True
                            Exit Sub
                        End If
                    Case "PIA"
                        Console.Write("Office .Net Programmability Support")
                        If vOfficeVersion.PIAInstalled Then
                            Console.WriteLine(OK)
                        ElseIf ExitOnConditionFail() Then
                            cmdOK.Enabled = True
                            Exit Sub
                        End If
                    Case "VBA"
                        Console.Write("Visual Basic for Applications")
                        If vOfficeVersion.VBEInstalled Then
                            Console.WriteLine(OK)
                        ElseIf ExitOnConditionFail() Then
                            cmdOK.Enabled = True
                            Exit Sub
                        End If
                    Case "Ex"
                        Console.Write("Visual Basic for Applications Extensibility Library")
                        If vOfficeVersion.ExtensibilityInstalled Then
                            Console.WriteLine(OK)
                        ElseIf ExitOnConditionFail() Then
                            cmdOK.Enabled = True
                            Exit Sub
                        End If
                End Select
            Else ' file
                Dim dlldir = ""
                ' Library lines have the form name?progid?version; for example
                ' "Lib.dll?Lib.Addin?2" gives DLLName "Lib.dll", ProgId "Lib.Addin" and Version
                ' "2", and any missing part becomes empty.
                Dim DLLInfo = vDLL.Split(New Char() {"?"c})
                Dim DLLName = DLLInfo(0)
                Dim Version = If(UBound(DLLInfo) >= 2, DLLInfo(2), "")
                Dim ProgId = If(UBound(DLLInfo) >= 1, DLLInfo(1), "")
                Dim DirToSearch = IO.Path.GetDirectoryName(DLLName)
                ' A bare file name is resolved against ReleaseStartupPath. A name containing "\" or
                ' "/" is used as given.
                If String.IsNullOrEmpty(DirToSearch) Then
                    dlldir = ReleaseStartupPath & "\"
                Else
                    dlldir = DirToSearch & "\"
                End If
                ' The direction comes from RunCommand's prefix.
                Dim IsUnregister = RunCommand.StartsWith(cmdUnregister)
                If DLLName Is Nothing Then DLLName = ""
                Dim DllPath = If(DLLName.Contains("\") OrElse DLLName.Contains("/"), DLLName, dlldir & DLLName)
                DllPath = DllPath.Replace("\"c, IO.Path.DirectorySeparatorChar) ' so this program's own path equals Application.ExecutablePath
                ' Only existing files whose path has no "Interop" (case-sensitive) are registered;
                ' interop paths and missing files fall through to the branches below.
                If Not String.IsNullOrEmpty(DllPath) AndAlso
                    Not DllPath.Contains("Interop") AndAlso
                    IO.File.Exists(DllPath) Then
                    If IsUnregister Then
                        ' Under Option Compare Text this path comparison ignores case, and a match
                        ' handles this program through the executing assembly instead of by file
                        ' path.
                        If DllPath=Application.ExecutablePath Then
                            DLLRegister.Unregister(System.Reflection.Assembly.GetExecutingAssembly)
                        Else
                            DLLRegister.Unregister(DllPath)
                        End If
                    Else ' Register
                        If DllPath=Application.ExecutablePath Then
                            DLLRegister.Register(System.Reflection.Assembly.GetExecutingAssembly, Nothing)
                        Else
                            ' Other libraries get the ProgId and Version parsed from their line,
                            ' either of which may be empty.
                            DLLRegister.Register(DllPath, ProgId, Version)
                        End If
                    End If
                ElseIf Environment.Is64BitProcess Then
                    If DebugInVisualStudio() Then Stop
                    Console.WriteLine("File name error: " & DllPath)
                ElseIf Not DllPath.EndsWith("VSErrorHandler.dll") Then
                    If DebugInVisualStudio() Then Stop
                    Console.WriteLine("File name error: " & DllPath)
                End If
            End If
        Next vDLL
        ' A second instance or a 32-bit system stops here without the countdown or Close, and the
        ' caller then closes the form because OK is still disabled.
        If SecondInstance OrElse Not Environment.Is64BitOperatingSystem Then
            If DebugInVisualStudio() Then Stop
        Else ' Start the 64 mod
            ' A 64-bit process on a 64-bit system skips the relaunch and goes straight to the
            ' countdown.
            If Environment.Is64BitOperatingSystem AndAlso
               Not Environment.Is64BitProcess Then
                Console.WriteLine("Starting 64 mod")
                ' The x64 build is found by replacing "x86" in the release path, so
                ' "...\x86\App.exe" becomes "...\x64\App.exe"; the replacement is case-sensitive.
                Dim X64ExecutablePath = ReleaseExecutablePath.Replace("x86", "x64")
                If System.IO.File.Exists(X64ExecutablePath) Then
                    ' The relaunch command is rebuilt from the verb and the selected option, not
                    ' from the original arguments. With no option checked, nothing is relaunched.
                    Dim Verb = If(RunCommand.StartsWith(cmdUnregister), cmdUnregister, cmdRegister)
                    If ctlDefaultLibrariesList.Checked Then
                        RunCommand = DefaultLibrariesList
                    ElseIf ctlOfficeProgramingHelper.Checked Then
                        ' Uses this program's own file name with "x86" changed to "x64", so the
                        ' child registers its own executable.
                        RunCommand = System.IO.Path.GetFileName(Application.ExecutablePath).Replace("x86", "x64")
                    ElseIf ctlNumberToText.Checked Then
                        RunCommand = "NumbersToText.DLL"
                    ElseIf ctlMolecularWeightCalculator.Checked Then
                        RunCommand = "MwtWinDll.dll"
                    ElseIf ctlDLL.Checked Then
                        RunCommand = DLLTextBox.Text
                    Else
                        If DebugInVisualStudio() Then Stop
                        RunCommand = ""
                    End If
                    If Not SecondInstance AndAlso Not String.IsNullOrEmpty(RunCommand) Then
                        Dim StartInfo = New ProcessStartInfo With {
                            .UseShellExecute = False,
                            .WorkingDirectory = My.Application.Info.DirectoryPath,
                            .FileName = X64ExecutablePath
                        }
                        ' The output box handle is sent as a 32-bit integer, and New in the child
                        ' discards it.
                        Dim h = Me.OutputTextBox.Handle.ToInt32
                        ' This argument layout must match the parsing in New: the prefix, then the
                        ' handle as an integer, then "*", then the verb and the library.
                        StartInfo.Arguments = cmdSecondInstance & h & "*" & Verb & " " & RunCommand
                        Dim X64Process = Process.Start(StartInfo)
                        ' WaitForExit blocks the UI thread until the x64 run ends, so its work
                        ' finishes before "Done" is written.
                        X64Process.WaitForExit()
                    End If
                Else
                    If DebugInVisualStudio() Then Stop
                    ' Without an x64 build the method returns with no countdown and with OK still
                    ' disabled, so the caller closes the form.
                    MsgBox("64 Version not found")
                    Exit Sub
                End If
            End If
            If Not SecondInstance Then
                Console.WriteLine()
                Console.WriteLine("Done")
                Const Msg = "Thanks for using this free code." & vbNewLine &
                               "free code from:" & vbNewLine &
                               "http://freecode.example/Articles/RegisterHelper" & vbNewLine
                Console.WriteLine(Msg)
                Dim msg1 = Me.OutputTextBox.Text & vbNewLine & "Closing in: "
                ' The countdown keeps the form responsive through DoEvents for ten seconds and
                ' shows the remaining whole seconds from TimeSpan.Seconds, counting 9 down to 0.
                ' It stops early once OK or Cancel sets IsClosing.
                Dim endtime = Now + New TimeSpan(0, 0, 10)
                Do Until IsClosing OrElse Now > endtime
                    ' Setting IsReadyToClose and enabling OK make a click during the countdown
                    ' close the form.
                    IsReadyToClose = True
                    OutputTextBox.Text = msg1 & (endtime - Now).Seconds.ToString & " Second[s]"
                    cmdOK.Enabled = True
                    Application.DoEvents()
                Loop
            End If
            ' Only the first instance on a 64-bit system reaches this Close.
            Me.Close()
        End If

    End Sub

    Private Sub ShellHelp()
        Dim vApp = My.Application.Info.DirectoryPath
        ' The help page is found from the parent of the application directory, and rundll32 with
        ' url.dll's FileProtocolHandler opens it with the default handler for the file type.
        Dim vFile = vApp & "\..\VBAExtendDoc\vba_pia.html"
        Shell("rundll32.exe url.dll,FileProtocolHandler " & vFile, AppWinStyle.MaximizedFocus)
    End Sub

    Public Sub ConsoleWriteSeprator()
        Console.WriteLine(StrDup(12, "."c))
    End Sub

    ''' <summary>
    ''' Asks on the console until Y or N is typed, in either case. N shows help and returns True so
    ''' DoAction stops, and Y returns False so the list continues; the text colour is dark red for
    ''' the prompt and dark green afterwards.
    ''' </summary>
    Public Function ExitOnConditionFail() As Boolean
        Console.ForegroundColor = ConsoleColor.DarkRed
        Console.WriteLine()
        Console.WriteLine("Not detected, please install it and try again")
        Dim KeyInfo As New ConsoleKeyInfo
        Do Until "YyNn".Contains(KeyInfo.KeyChar)
            Console.WriteLine("Type Y to continue or N to exit and display help?")
            KeyInfo = Console.ReadKey
            Console.WriteLine()
        Loop
        Console.ForegroundColor = ConsoleColor.DarkGreen
        If KeyInfo.KeyChar.ToString.ToLower = "n" Then
            ShellHelp()
            Return True
        End If
        Return False
    End Function


    Private Sub ctlRegister_CheckedChanged(sender As Object, e As EventArgs) Handles ctlRegister.CheckedChanged
        ' Switching to Register resets RunCommand to the bare verb and clears the chosen library,
        ' because DoAction takes the direction from RunCommand's prefix.
        GroupBox1.Visible = ctlRegister.Checked OrElse ctlUnregister.Checked
        If RunCommand Is Nothing OrElse Not RunCommand.StartsWith(cmdRegister) Then
            RunCommand = cmdRegister
            DLLTextBox.Clear()
        End If
        ' OK is enabled when one of the fixed library options is checked, or a chosen library.
        cmdOK.Enabled = ctlDefaultLibrariesList.Checked OrElse
                        ctlOfficeProgramingHelper.Checked OrElse
                        ctlNumberToText.Checked OrElse
                        ctlMolecularWeightCalculator.Checked OrElse
                        (ctlDLL.Checked AndAlso
                         Not String.IsNullOrEmpty(DLLTextBox.Text))
    End Sub

    Private Sub ctlUnregister_CheckedChanged(sender As Object, e As EventArgs) Handles ctlUnregister.CheckedChanged
        ' Mirrors ctlRegister_CheckedChanged for the Unregister verb, with the same OK condition.
        GroupBox1.Visible = ctlRegister.Checked OrElse ctlUnregister.Checked
        If RunCommand Is Nothing OrElse Not RunCommand.StartsWith(cmdUnregister) Then
            RunCommand = cmdUnregister
            DLLTextBox.Clear()
        End If
        cmdOK.Enabled = ctlDefaultLibrariesList.Checked OrElse
                        ctlOfficeProgramingHelper.Checked OrElse
                        ctlNumberToText.Checked OrElse
                        ctlMolecularWeightCalculator.Checked OrElse
                        (ctlDLL.Checked AndAlso
                         Not String.IsNullOrEmpty(DLLTextBox.Text))
    End Sub

    Private Sub ctlDebugOfficeAddin_CheckedChanged(sender As Object, e As EventArgs) Handles ctlDebugOfficeAddin.CheckedChanged
        GroupBox1.Visible = ctlRegister.Checked OrElse ctlUnregister.Checked
        ' Debug mode enables OK without any library, and cmdOK_Click then only calls Stop.
        If RunCommand Is Nothing OrElse Not RunCommand.StartsWith(cmdDebug) Then
            RunCommand = cmdDebug
            DLLTextBox.Clear()
            cmdOK.Enabled = True
        End If
    End Sub

    Private Sub ctlOfficeProgramingHelper_CheckedChanged(sender As Object, e As EventArgs) Handles ctlOfficeProgramingHelper.CheckedChanged
        ' Each fixed-library option sets DLL to a bare file name, which DoAction later resolves
        ' against ReleaseStartupPath, and unchecking leaves DLL unchanged.
        If ctlOfficeProgramingHelper.Checked Then
            DLL = System.IO.Path.GetFileName(Application.ExecutablePath)
            cmdOK.Enabled = True
        End If
    End Sub

    Private Sub ctlNumberToText_CheckedChanged(sender As Object, e As EventArgs) Handles ctlNumberToText.CheckedChanged
        If ctlNumberToText.Checked Then
            DLL = "NumbersToText.DLL"
            cmdOK.Enabled = True
        End If
    End Sub

    Private Sub ctlMolecularWeightCalculator_CheckedChanged(sender As Object, e As EventArgs) Handles ctlMolecularWeightCalculator.CheckedChanged
        If ctlMolecularWeightCalculator.Checked Then
            DLL = "MwtWinDll.dll"
            cmdOK.Enabled = True
        End If
    End Sub

    Private Sub ctlDLL_CheckedChanged(sender As Object, e As EventArgs) Handles ctlDLL.CheckedChanged
        ' Checking opens the file dialog, and cancelling falls back to the default list option,
        ' whose handler sets DLL to DLLs.txt.
        If ctlDLL.Checked Then
            If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                DLL = OpenFileDialog1.FileName
                DLLTextBox.Text = DLL
                cmdOK.Enabled = True
            Else
                DLLTextBox.Text = ""
                ctlDefaultLibrariesList.Checked = True
            End If
        Else
            DLLTextBox.Text = ""
        End If
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        ' Setting IsClosing also ends a running countdown loop.
        IsClosing = True
        Me.Close()
    End Sub

    Private Sub ctlDefaultLibrariesList_CheckedChanged(sender As Object, e As EventArgs) Handles ctlDefaultLibrariesList.CheckedChanged
        ' Runs on every change of this option, checked or unchecked, and always sets DLL to the
        ' default list name.
        DLL = DefaultLibrariesList
        cmdOK.Enabled = True
    End Sub
End Class
