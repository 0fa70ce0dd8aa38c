' Registers and unregisters the add-in types of a .NET assembly for COM and for their host
' applications. It does this three ways: it writes registry keys directly, it writes .reg and
' .un.reg files beside the assembly, and it can run RegAsm and gacutil. The entry points take a
' file name, an Assembly or a Type. Assembly-level calls fan out to every type from
' GetAddinsTypes, and type-level calls fan out to every Addin value, with AddinSubKey turning each
' value plus an optional version key into one registry path. All COM work goes through the single
' shared RegistrationServices instance. Option Compare Text makes the = and <> string comparisons
' below ignore case.
Option Compare Text

Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.IO
Imports Microsoft.Win32
Imports System.Text.RegularExpressions

''' <summary>
''' Class that handels all the registational stuff
''' </summary>
<ComVisible(False)> _
Public Class RegistrationHelper

    ''' <summary>
    ''' When True, Unregister(Assembly) runs RegAsm /Unregister and gacutil /u. Register(Assembly)
    ''' runs RegAsm and gacutil only if this is True and the process is also running as admin.
    ''' </summary>
    Public UseCommandLine As Boolean = True
    ''' <summary>
    ''' When True, Register(Type) first registers the class object with RegistrationServices and
    ''' fails before any registry write if that throws. Unregister(Type) uses it for a
    ''' register-then-revoke pair on types whose IsCOMObject is True.
    ''' </summary>
    Public UseRegistrationServices As Boolean = True

    ''' <summary>
    ''' Inserted by AddinSubKey as the language segment under Visual Studio's Generators key when
    ''' the value is CSharpCustomTool.
    ''' </summary>
    Protected Const CSharpLanguageGuid As String = "{FAE04EC1-301F-11D3-BF4B-00C04F79EFBC}"
    ''' <summary>
    ''' Inserted by AddinSubKey as the language segment under Visual Studio's Generators key when
    ''' the value is VisualBasicCustomTool.
    ''' </summary>
    Protected Const VBLanguageGuid As String = "{164B10B9-B200-11D0-8C61-00A0C91E29D5}"

    ''' <summary>
    ''' Only read inside Register(Assembly), and only when UseCommandLine is True and the process
    ''' runs as admin. In that case RegAsm /Unregister and gacutil /u run before the new
    ''' registration.
    ''' </summary>
    Public UnregisterBeforeRegistration As Boolean
    Private Const GenerateRegistrationEntriesFileByCommandLine As Boolean = False

    'Standart List of office addins
    Public Shared ReadOnly OfficeAddinsNoOutlook() As Addin.Addin = {Addin.Addin.Excel, Addin.Addin.Word, Addin.Addin.Access, Addin.Addin.InfoPath, Addin.Addin.MSProject, Addin.Addin.PowerPoint, Addin.Addin.Publisher, Addin.Addin.OneNote}
    'Standart List of office addins
    Public Shared ReadOnly OfficeAddins As IEnumerable(Of Addin.Addin) = OfficeAddinsNoOutlook.Union(New Addin.Addin() {Addin.Addin.Outlook})
    'Standart List of addins for other stuff
    Public Shared ReadOnly NonOfficeAddins() As Addin.Addin = {Addin.Addin.Visio, Addin.Addin.VBAx64Part1Andx86, Addin.Addin.VBAx64Part2, Addin.Addin.VB6}
    ''' <summary>
    ''' Holds the same 13 values as OfficeAddins and NonOfficeAddins together, in a different order.
    ''' It has no custom tool, VSAddin or ActiveXControl values.
    ''' </summary>
    Public Shared ReadOnly AnyAddin() As Addin.Addin = {Addin.Addin.Excel, Addin.Addin.Word, Addin.Addin.Access, Addin.Addin.InfoPath, Addin.Addin.MSProject, Addin.Addin.PowerPoint, Addin.Addin.Publisher, Addin.Addin.OneNote, Addin.Addin.Visio, Addin.Addin.Outlook, Addin.Addin.VB6, Addin.Addin.VBAx64Part1Andx86, Addin.Addin.VBAx64Part2}
    ''' <summary>
    ''' The two Visual Studio single-file generator kinds. AddinSubKey maps both to a Generators
    ''' path, not to an Addins path.
    ''' </summary>
    Public Shared ReadOnly CustomTools() As Addin.Addin = {Addin.Addin.VisualBasicCustomTool, Addin.Addin.CSharpCustomTool}

    ''' <summary>
    ''' Swaps the extension for .tlb in the same folder, so "C:\x\My.dll" gives "C:\x\My.tlb".
    ''' Register passes this to RegAsm /tlb, and Unregister deletes it.
    ''' </summary>
    Public Function GetTLBFile(ByVal AssemblyPath As String) As String
        Return Path.GetDirectoryName(AssemblyPath) + "\" + Path.GetFileNameWithoutExtension(AssemblyPath) + ".tlb"
    End Function

    ''' <summary>
    ''' Gives "C:\x\My.reg" for "C:\x\My.dll". WriteRegistrationEntries writes the import script
    ''' here.
    ''' </summary>
    Public Function GetRegFile(ByVal AssemblyPath As String) As String
        Return Path.GetDirectoryName(AssemblyPath) + "\" + Path.GetFileNameWithoutExtension(AssemblyPath) + ".reg"
    End Function

    ''' <summary>
    ''' Only the last extension is removed, so "C:\x\My.dll" gives "C:\x\My.un.reg".
    ''' WriteUnregistrationEntries writes the removal script here.
    ''' </summary>
    Public Function GetUnRegFile(ByVal AssemblyPath As String) As String
        Return Path.GetDirectoryName(AssemblyPath) + "\" + Path.GetFileNameWithoutExtension(AssemblyPath) + ".un.reg"
    End Function

    ''' <summary>
    ''' Maps a type and one Addin value to a registry path below the hive root; callers prepend
    ''' HKCU, HKLM or HKCR. For example, with ProgId "My.Addin", Excel and VersionKey "14.0" give
    ''' "Software\Microsoft\Office\14.0\Excel\Addins\My.Addin". The same call without a version
    ''' gives "Software\Microsoft\Office\Excel\Addins\My.Addin".
    ''' </summary>
    Private Function AddinSubKey(ByVal vType As Type, ByVal vAddin As Addin.Addin, Optional ByVal VersionKey As String = "") As String
        Dim Product As String = ""
        Dim ProgId As String = ""
        Try
            ' ActiveX controls live under the CLSID tree, so they return before the ProgId is read
            ' or any version is applied.
            If vAddin = Addin.Addin.ActiveXControl Then
                Return ActiveXControlSubKey(vType)
            End If
            ProgId = vType.ProgId
            ' The separator is added here so an empty VersionKey adds no segment: "14.0" becomes
            ' "\14.0" and "" stays "".
            If Not String.IsNullOrEmpty(VersionKey) Then
                VersionKey = "\" + VersionKey
            End If
            ' Custom tools return a full Generators path with no Addins suffix. For example,
            ' VisualBasicCustomTool with VersionKey "10.0" gives
            ' "Software\Microsoft\VisualStudio\10.0\Generators\{164B10B9-…}\My.Addin".
            If (vAddin And Addin.Addin.CustomTools) <> 0 Then
                Dim Language As String = ""
                Select Case (vAddin)
                    Case Addin.Addin.VisualBasicCustomTool
                        Language = VBLanguageGuid
                    Case Addin.Addin.CSharpCustomTool
                        Language = CSharpLanguageGuid
                    ' Any other value that has custom tool bits set yields an empty string rather
                    ' than a path.
                    Case Else
                        If _ErrMsg.DebugInVisualStudio Then Debugger.Break()
                        Return ""
                End Select

                Return "Software\Microsoft\VisualStudio" + VersionKey + String.Format("\Generators\{0}\{1}", Language, ProgId)
            End If

            ' Visio is tested before the Office bits. Its product segment is the name of the whole
            ' vAddin value, followed by the version.
            If (vAddin And Addin.Addin.Visio) <> 0 Then
                Product = "Software\Microsoft\" + vAddin.ToString + VersionKey
            ElseIf (vAddin And Addin.Addin.VBAx64Part1Andx86) <> 0 OrElse (vAddin And Addin.Addin.VBAx64Part2) <> 0 Then
                Product = "Software\Microsoft\VBA\VBE\6.0"
            ElseIf (vAddin And Addin.Addin.VB6) <> 0 Then
                Product = "Software\Microsoft\Visual Basic\6.0"
            ElseIf (vAddin And Addin.Addin.OfficeAddins) <> 0 Then
                ' Only the Office bits of vAddin are named here, so any other bits, such as
                ' DisabledItems, are left out of the product segment.
                Product = "Software\Microsoft\Office" + VersionKey + "\" + (vAddin And Addin.Addin.OfficeAddins).ToString
                ' With DisabledItems set, the Resiliency path is returned without the ProgId. For
                ' Excel with no version this is
                ' "Software\Microsoft\Office\Excel\Resiliency\DisabledItems".
                If (vAddin And Addin.Addin.DisabledItems) <> 0 Then
                    Return Product + "\Resiliency\DisabledItems"
                End If
            Else
                ' A value matching none of the masks leaves Product empty, so the check after the
                ' Try throws.
                Debugger.Break()
            End If
        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then

                Debugger.Break()
            End If
        End Try

        ' This check is outside the Try, so the InvalidOperationException reaches the caller. The
        ' Write…RegistrationEntries helpers and RegisterAddin catch it; Unregister(Type) and
        ' WriteUnregistrationEntries(Type) pass it on.
        If String.IsNullOrEmpty(Product) Then
            If _ErrMsg.DebugInVisualStudio Then Debugger.Break()
            _ErrMsg.ErrMsg("Product is Empty", False, "", False)
            Throw New InvalidOperationException("Product is Empty")
        End If

        ' Only VBAx64Part2 in a 64-bit process goes to Addins64, giving
        ' "Software\Microsoft\VBA\VBE\6.0\Addins64\My.Addin". Every other product uses "\Addins\".
        If vAddin = Addin.Addin.VBAx64Part2 AndAlso Environment.Is64BitProcess Then
            Return Product + "\Addins64\" + ProgId
        Else
            Return Product + "\Addins\" + ProgId
        End If
    End Function
    ''' <summary>
    ''' Builds the quoted RegAsm path from the folder of Form1.ReleaseStartupPath, using a Reg64 or
    ''' Reg86 subfolder that matches the bitness of this process. The quotes keep paths with spaces
    ''' whole on the Shell command line.
    ''' </summary>
    Private Function RegasmFullPath() As String
        Try

            Return """" + Path.GetDirectoryName(Form1.ReleaseStartupPath) + If(Environment.Is64BitProcess, "\Reg64", "\Reg86") + "\RegAsm.exe" + """"
        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then
                Debugger.Break()
            End If
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' The .un.reg file is written first, then the per-type registry keys are removed. The cached
    ''' copies and the TLB are removed next, and RegAsm and gacutil run last. Only the per-type
    ''' results decide the returned value.
    ''' </summary>
    Public Function Unregister(ByVal vAssembly As Assembly) As ESuccess
        ' A Nothing type list fails before any file is written or any key is touched.
        Dim vTypes As IEnumerable(Of Type) = vAssembly.GetAddinsTypes
        If vTypes Is Nothing Then
            Return ESuccess.Fail
        End If
        ' The removal script is written before any deletion, so it exists even if a later per-type
        ' step throws.
        WriteUnregistrationEntries(vAssembly)

        Dim Result As ESuccess = ESuccess.Success

        ' Every type is processed even after one fails; a single failure marks the whole result as
        ' Fail.
        For Each vType As Type In vTypes
            If Me.Unregister(vType) = ESuccess.Fail Then
                Result = ESuccess.Fail
            End If
        Next

        Dim asmFileName As String = vAssembly.Location
        Dim asmNameWithoutExtension As String = Path.GetFileNameWithoutExtension(asmFileName)
        Dim tlbFile As String = GetTLBFile(asmFileName)
        ' Deletes the GAC folders by directory before gacutil /u runs later in this method.
        ClearGAC(asmNameWithoutExtension)

        'Delete TLB
        If File.Exists(tlbFile) Then
            Try
                File.Delete(tlbFile)
            Catch ex As Exception
                If _ErrMsg.ErrMsg(ex) Then

                    Debugger.Break()
                End If
            End Try
        End If

        'Delete with regasm
        If UseCommandLine Then


            Console.WriteLine()
            Console.Write(asmFileName)
            ' The assembly path is quoted for RegAsm. gacutil below gets only the name without
            ' extension, because /u takes an assembly name rather than a path.
            Dim RegAsmCmdLine As String = RegasmFullPath() + " /nologo /Unregister """ + asmFileName + """"
            Console.WriteLine()
            ' ShellAsAdmin waits for RegAsm to exit, so gacutil never runs while RegAsm is still
            ' working.
            ShellAsAdmin(RegAsmCmdLine)

            Dim GACUtilCmdLine As String = GACUtilPath() + " /nologo /silent /u " + asmNameWithoutExtension
            Console.WriteLine()
            ShellAsAdmin(GACUtilCmdLine)
        End If
        ' The result reflects only the per-type loop. Failures of the file, GAC or tool steps do
        ' not change it.
        Return Result

    End Function
    ''' <summary>
    ''' Same folder rule as RegasmFullPath: the Reg64 or Reg86 folder next to ReleaseStartupPath,
    ''' quoted.
    ''' </summary>
    Private Function GACUtilPath() As String
        Try

            Return """" + Path.GetDirectoryName(Form1.ReleaseStartupPath) + If(Environment.Is64BitProcess, "\Reg64", "\Reg86") + "\gacutil.exe" + """"
        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then
                Debugger.Break()
            End If
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' MAdmin.TestAdmin is called before the command runs. The command runs in a hidden window and
    ''' the call waits for the process to exit. Exceptions are reported and swallowed, so a failed
    ''' tool does not stop the rest of the calling sequence.
    ''' </summary>
    Private Sub ShellAsAdmin(ByVal cmd As String)
        Try
            MAdmin.TestAdmin()
            Shell(cmd, AppWinStyle.Hide, True)
        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then

                Debugger.Break()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Method for the unregistration of com clients
    ''' </summary>
    ''' <param name="vType">The type to unregister</param>
    Public Function Unregister(ByVal vType As Type) As ESuccess

        ' Nothing is the only input that returns Fail here. Any other path either reaches Success
        ' or throws, for example from AddinSubKey.
        If vType Is Nothing Then
            Return ESuccess.Fail
        End If

        Dim vProgId As String = vType.ProgId
        Dim vGuidString As String = vType.GuidString
        'Delete CLSID entry in registry
        Registry.ClassesRoot.DeleteSubKeyEx(String.Format("CLSID\{0}", vGuidString))
        'Delete ProgId entry in registry
        Registry.ClassesRoot.DeleteSubKeyEx(vProgId)

        ' The Office version key is read once per type and reused for every add-in value in the
        ' loop below.
        Dim CurrentOfficeVersionKey As String = New OfficeVersion().VersionKey

        'Get addins Of vTpe
        For Each vAddin As Addin.Addin In vType.GetAddins()
            ' For each add-in value, every path in VersionKeys is removed from both HKCU and HKLM.
            ' For example, with Office key "14.0", Excel removes "…\Office\Excel\Addins\ProgId"
            ' and "…\Office\14.0\Excel\Addins\ProgId".
            Dim VersionKeys() As String = Nothing

            Select Case vAddin
                ' An ActiveX control's only key is CLSID\{guid}\Control, which sits under the
                ' CLSID tree already deleted above.
                Case Addin.Addin.ActiveXControl
                    Continue For
                ' AddinSubKey ignores the version for these three values, so the unversioned path
                ' is the only one.
                Case Addin.Addin.VBAx64Part1Andx86, Addin.Addin.VBAx64Part2, Addin.Addin.VB6
                    VersionKeys = New String() {""}
                ' Custom tools and VSAddin are removed at both the unversioned path and the path
                ' under the highest Visual Studio version found in HKCU.
                Case Addin.Addin.VisualBasicCustomTool, Addin.Addin.CSharpCustomTool, Addin.Addin.VSAddin
                    VersionKeys = New String() {"", VisualStudioVersion}
                Case Else
                    VersionKeys = New String() {"", CurrentOfficeVersionKey}
            End Select

            For Each VersionKey As String In VersionKeys
                Dim vSubKey As String = Me.AddinSubKey(vType, vAddin, VersionKey)
                'Delete "Super User"
                Registry.CurrentUser.DeleteSubKeyEx(vSubKey)

                'Delete "Machine-Wide"
                Registry.LocalMachine.DeleteSubKeyEx(vSubKey)
            Next
        Next

        ' Registers the class object with SingleUse and immediately revokes it with the returned
        ' cookie. This uses the shared RegistrationServices instance.
        If UseRegistrationServices AndAlso vType.IsCOMObject Then
            Dim vRegistrationClassContext As New RegistrationClassContext
            Dim Cookie As Integer = _RegistrationServices.RegisterTypeForComClients(vType, vRegistrationClassContext, RegistrationConnectionType.SingleUse)
            _RegistrationServices.UnregisterTypeForComClients(Cookie)
        End If

        Return ESuccess.Success

    End Function
    ''' <summary>
    ''' Gives "CLSID\{guid}\Control" from the type's GuidString. The same string is built inline in
    ''' RegisterActiveXControl and UnregisterActiveXControl.
    ''' </summary>
    Private Function ActiveXControlSubKey(ByVal vType As Type) As String
        If vType Is Nothing Then
            If _ErrMsg.DebugInVisualStudio Then Debugger.Break()
            Throw New NullReferenceException
        End If

        Return String.Format("CLSID\{0}\Control", vType.GuidString)
    End Function
    ''' <summary>
    ''' A key header with no values creates an empty key when the .reg file is imported. That empty
    ''' key is all that is written for the Control marker.
    ''' </summary>
    Public Sub WriteActiveXControlRegistrationEntries(ByVal vType As Type, ByVal RegistrationEntries As StringBuilder)
        ' Null arguments throw before the Try, so only errors raised while appending are reported
        ' and swallowed.
        If vType Is Nothing OrElse RegistrationEntries Is Nothing Then
            If _ErrMsg.DebugInVisualStudio Then Debugger.Break()
            Throw New NullReferenceException
        End If
        Try
            Dim CLSIDControlString As String = ActiveXControlSubKey(vType)

            RegistrationEntries.AppendLine()
            RegistrationEntries.AppendLine(String.Format("[HKEY_CLASSES_ROOT\{0}]", CLSIDControlString))
            RegistrationEntries.AppendLine()
        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then
                Debugger.Break()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' In .reg syntax a leading "-" inside the brackets deletes the key and all its subkeys on
    ''' import.
    ''' </summary>
    Public Sub WriteActiveXControlUnregistrationEntries(ByVal vType As Type, ByVal RegistrationEntries As StringBuilder)
        If vType Is Nothing OrElse RegistrationEntries Is Nothing Then
            If _ErrMsg.DebugInVisualStudio Then Debugger.Break()
            Throw New NullReferenceException
        End If
        Try
            Dim CLSIDControlString As String = ActiveXControlSubKey(vType)

            RegistrationEntries.AppendLine()
            RegistrationEntries.AppendLine(String.Format("[-HKEY_CLASSES_ROOT\{0}]", CLSIDControlString))
            RegistrationEntries.AppendLine()
        Catch ex As Exception

            If _ErrMsg.ErrMsg(ex) Then

                Debugger.Break()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Without admin rights nothing is written, yet Success is still returned. Only an exception
    ''' from the registry call gives Fail.
    ''' </summary>
    Public Function RegisterActiveXControl(ByVal vType As Type) As ESuccess
        If vType Is Nothing Then
            If _ErrMsg.DebugInVisualStudio Then Debugger.Break()
            Throw New NullReferenceException
        End If
        Try
            If MAdmin.IsRunsAsAdmin Then
                Dim CLSIDControlString As String = String.Format("CLSID\{0}\Control", vType.GuidString)
                ' CreateSubKey opens the key if it already exists, so repeated calls are harmless.
                ' Close releases the handle right away.
                Registry.ClassesRoot.CreateSubKey(CLSIDControlString).Close()
            End If
            Return ESuccess.Success
        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then

                Debugger.Break()
            End If
            Return ESuccess.Fail
        End Try

    End Function
    ''' <summary>
    ''' Mirrors RegisterActiveXControl. Without admin rights nothing is deleted, but Success is
    ''' returned.
    ''' </summary>
    Public Function UnregisterActiveXControl(ByVal vType As Type) As ESuccess
        If vType Is Nothing Then
            If _ErrMsg.DebugInVisualStudio Then Debugger.Break()
            Throw New NullReferenceException
        End If
        Try
            If MAdmin.IsRunsAsAdmin Then

                Dim CLSIDControlString As String = String.Format("CLSID\{0}\Control", vType.GuidString)

                Registry.ClassesRoot.DeleteSubKeyEx(CLSIDControlString)
            End If
            Return ESuccess.Success
        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then

                Debugger.Break()
            End If
            Return ESuccess.Fail
        End Try

    End Function
    ''' <summary>
    ''' Builds the whole import script in memory, then writes it as GetRegFile(Location). Addins,
    ''' when given, replaces every type's own add-in list.
    ''' </summary>
    Public Sub WriteRegistrationEntries(ByVal vAssembly As Assembly, Optional ByVal Addins As IList(Of Addin.Addin) = Nothing)
        Try
            Dim asmFileName As String = vAssembly.Location
            Dim regFile As String = GetRegFile(asmFileName)
            Dim RegistrationEntries As StringBuilder = New StringBuilder
            ' Regedit requires this header as the first line of an importable file.
            RegistrationEntries.AppendLine("Windows Registry Editor Version 5.00")
            RegistrationEntries.AppendLine()

            ' If GetAddinsTypes returns Nothing, the For Each throws. The Catch below reports it
            ' and no file is written.
            Dim Types As IEnumerable(Of Type) = vAssembly.GetAddinsTypes
            For Each vType As Type In Types
                WriteRegistrationEntries(vType, RegistrationEntries, Addins)
            Next
            Dim ExistingEntries As String = ""
            If File.Exists(regFile) Then
                ExistingEntries = File.ReadAllText(regFile, Encoding.ASCII)
            End If
            ' The file is rewritten only when its content changes. Because of Option Compare Text,
            ' a difference in letter case alone does not cause a rewrite.
            If RegistrationEntries.ToString() <> ExistingEntries Then
                ' Encoding.ASCII turns any non-ASCII character, such as one in a display name,
                ' into "?".
                File.WriteAllText(regFile, RegistrationEntries.ToString(), Encoding.ASCII)
            End If
        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then

                Debugger.Break()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Has no Try, so errors from GetAddinsTypes, AddinSubKey or the file calls reach
    ''' Unregister(Assembly). The file is written only when its content changes, compared ignoring
    ''' case.
    ''' </summary>
    Public Sub WriteUnregistrationEntries(ByVal vAssembly As Assembly)
        Dim sb As StringBuilder = New StringBuilder

        Dim Types As IEnumerable(Of Type) = vAssembly.GetAddinsTypes
        For Each vType As Type In Types
            WriteUnregistrationEntries(vType, sb)
        Next

        Dim unregFile As String = GetUnRegFile(vAssembly.Location)
        Dim ExistingEntries As String = ""
        If File.Exists(unregFile) Then
            ExistingEntries = File.ReadAllText(unregFile, Encoding.ASCII)
        End If
        If sb.ToString <> ExistingEntries Then
            File.WriteAllText(unregFile, sb.ToString, Encoding.ASCII)
        End If

    End Sub
    ''' <summary>
    ''' Writes the unversioned HKCU add-in key with the same four values that RegisterAddin sets
    ''' directly. LoadBehavior is dword 3, and CommandLineSafe is dword 0.
    ''' </summary>
    Public Sub WriteAddinRegistrationEntries(ByVal vType As Type, ByVal RegistrationEntries As StringBuilder, ByVal vAddin As Addin.Addin)


        Try

            Dim SubKey As String = AddinSubKey(vType, vAddin)

            'Super user registration
            RegistrationEntries.AppendLine(String.Format(vbCrLf &
                "[HKEY_CURRENT_USER\{0}]" & vbCrLf &
                """CommandLineSafe""=dword:00000000" & vbCrLf &
                """LoadBehavior""=dword:00000003" & vbCrLf &
                """FriendlyName""=""{1}""" & vbCrLf &
                """Description""=""{2}""" & vbCrLf, SubKey, vType.GetDisplayName, vType.GetDescription))


            ' For Office values, a deletion of the product's Resiliency\DisabledItems key is
            ' appended as well. For Excel this is
            ' "[-HKEY_CURRENT_USER\Software\Microsoft\Office\Excel\Resiliency\DisabledItems]".
            If (vAddin And Addin.Addin.OfficeAddins) <> 0 Then
                'Others
                Dim CurrentOfficeVersion As String = New OfficeVersion().VersionKey
                'Super user registration
                Dim SecuritySubKey = AddinSubKey(vType, vAddin, CurrentOfficeVersion) & "\Security"
                Dim SuperUser As String = AddinSubKey(vType, vAddin Or Addin.Addin.DisabledItems)
                ' The whole builder is searched, so when several types or add-in values map to the
                ' same product, the deletion line appears only once in the file. String.Contains
                ' is case-sensitive.
                If Not RegistrationEntries.ToString.Contains(SuperUser) Then
                    RegistrationEntries.AppendLine(String.Format(vbCrLf &
                        "[-HKEY_CURRENT_USER\{0}]" & vbCrLf, SuperUser))
                End If
            End If
        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then

                Debugger.Break()
            End If
        End Try

    End Sub
    Public Sub WriteRegistrationEntries(ByVal vType As Type, ByVal RegistrationEntries As StringBuilder, Optional ByVal Addins As IList(Of Addin.Addin) = Nothing)

        ' Each failed check below returns without appending anything. The type is silently missing
        ' from the .reg file, apart from the ErrMsg reports.
        If vType Is Nothing Then
            Return
        End If

        Dim ProgId As String = vType.ProgId
        If String.IsNullOrEmpty(ProgId) Then
            _ErrMsg.ErrMsg(vType.Name, False, "", False)
            _ErrMsg.ErrMsg("WriteRegistrationEntries Fail ProgID is null", False, "", False)
            If _ErrMsg.DebugInVisualStudio Then Debugger.Break()
            Return
        End If

        Dim vGuidString As String = vType.GuidString
        If String.IsNullOrEmpty(vGuidString) Then
            _ErrMsg.ErrMsg(vType.Name, False, "", False)
            _ErrMsg.ErrMsg("WriteRegistrationEntries Fail GUID is null", False, "", False)
            If _ErrMsg.DebugInVisualStudio Then Debugger.Break()
            Return
        End If

        ' The managed-code COM category GUID, written under Implemented Categories in the template
        ' below.
        Dim Category = _RegistrationServices.GetManagedCategoryGuid()
        Dim vCodeBase As String = vType.Assembly.CodeBase
        If String.IsNullOrEmpty(vCodeBase) Then
            _ErrMsg.ErrMsg(vType.Name, False, "", False)
            _ErrMsg.ErrMsg("WriteRegistrationEntries Fail CodeBase is null", False, "", False)
            If _ErrMsg.DebugInVisualStudio Then Debugger.Break()
            Return
        End If

        Dim vImageRuntimeVersion As String = vType.Assembly.ImageRuntimeVersion
        Dim Version As String = vType.Assembly.Version

        ' The template below mirrors the keys Register(Type) creates directly. These are ProgId
        ' with ProgId\CLSID, CLSID\{guid} with its default name, and InprocServer32 pointing at
        ' the mscoree.dll shim. It also covers a per-version InprocServer32 subkey,
        ' CLSID\{guid}\ProgId and Implemented Categories; its 21 placeholders repeat the ProgId,
        ' GUID and assembly values in that order.
        Dim vFullName As String = vType.Assembly.FullName

        'Registration entries
        RegistrationEntries.AppendLine(String.Format(vbCrLf &
            "[HKEY_CLASSES_ROOT\{0}]" & vbCrLf &
            "@=""{1}""" & vbCrLf &
            vbCrLf &
            "[HKEY_CLASSES_ROOT\{2}\CLSID]" & vbCrLf &
            "@=""{3}""" & vbCrLf &
            vbCrLf &
            "[HKEY_CLASSES_ROOT\CLSID\{4}]" & vbCrLf &
            "@=""{5}""" & vbCrLf &
            vbCrLf &
            "[HKEY_CLASSES_ROOT\CLSID\{6}\InprocServer32]" & vbCrLf &
            "@=""mscoree.dll""" & vbCrLf &
            """ThreadingModel""=""Both""" & vbCrLf &
            """Class""=""{7}""" & vbCrLf &
            """Assembly""=""{8}""" & vbCrLf &
            """RuntimeVersion""=""{9}""" & vbCrLf &
            """CodeBase""=""{10}""" & vbCrLf &
            vbCrLf &
            "[HKEY_CLASSES_ROOT\CLSID\{11}\InprocServer32\{12}]" & vbCrLf &
            """Class""=""{13}""" & vbCrLf &
            """Assembly""=""{14}""" & vbCrLf &
            """RuntimeVersion""=""{15}""" & vbCrLf &
            """CodeBase""=""{16}""" & vbCrLf &
            vbCrLf &
            "[HKEY_CLASSES_ROOT\CLSID\{17}\ProgId]" & vbCrLf &
            "@=""{18}""" & vbCrLf &
            vbCrLf &
            "[HKEY_CLASSES_ROOT\CLSID\{19}\Implemented Categories\{20}]" & vbCrLf &
            vbCrLf,
            ProgId,
            ProgId,
            ProgId, vGuidString,
            vGuidString, ProgId, vGuidString,
            ProgId, vFullName, vImageRuntimeVersion, vCodeBase,
            vGuidString, Version, ProgId, vFullName, vImageRuntimeVersion, vCodeBase,
            vGuidString, ProgId, vGuidString, Category))
        ' A Nothing list falls back to the type's own add-ins. An empty list leaves only the COM
        ' class entries in the file.
        If Addins Is Nothing Then Addins = vType.GetAddins

        If Addins Is Nothing OrElse Addins.Count <= 0 Then
            Return
        End If

        For Each vAddin As Addin.Addin In Addins
            WriteAddinRegistrationEntries(vType, RegistrationEntries, vAddin)
        Next

    End Sub
    ''' <summary>
    ''' Produces the .reg form of Unregister(Type), using the same choice of version keys. Each path
    ''' gets a deletion line for both HKEY_CURRENT_USER and HKEY_LOCAL_MACHINE.
    ''' </summary>
    Public Sub WriteUnregistrationEntries(ByVal vType As Type, ByVal RegistrationEntries As StringBuilder)

        Dim ProgId As String = vType.ProgId
        Dim vGuidString As String = vType.GuidString

        RegistrationEntries.AppendLine(String.Format(vbCrLf &
            "[-HKEY_CLASSES_ROOT\CLSID\{0}]" & vbCrLf &
            "[-HKEY_CLASSES_ROOT\{1}]" & vbCrLf, vGuidString, ProgId))
        Dim CurrentOfficeVersionKey As String = New OfficeVersion().VersionKey
        Dim Addins As IList(Of Addin.Addin) = vType.GetAddins()
        For Each vAddin As Addin.Addin In Addins
            Dim VersionKeys() As String = Nothing
            ' The blank line is appended before the ActiveX check, so ActiveXControl values still
            ' add an empty line.
            RegistrationEntries.AppendLine()
            If vAddin = Addin.Addin.ActiveXControl Then Continue For

            ' With Office key "14.0", Excel yields deletions of
            ' "Software\Microsoft\Office\Excel\Addins\ProgId" and
            ' "Software\Microsoft\Office\14.0\Excel\Addins\ProgId", each in both hives.
            Select Case vAddin
                Case Addin.Addin.VBAx64Part1Andx86, Addin.Addin.VBAx64Part2, Addin.Addin.VB6
                    VersionKeys = New String() {""}
                Case Addin.Addin.VisualBasicCustomTool, Addin.Addin.CSharpCustomTool, Addin.Addin.VSAddin
                    VersionKeys = New String() {"", VisualStudioVersion}
                Case Else
                    VersionKeys = New String() {"", CurrentOfficeVersionKey}
            End Select

            For Each VersionKey As String In VersionKeys
                Dim vSubKey As String = Me.AddinSubKey(vType, vAddin, VersionKey)

                RegistrationEntries.AppendLine(String.Format(vbCrLf &
                    "[-HKEY_CURRENT_USER\{0}]" & vbCrLf &
                    vbCrLf &
                    "[-HKEY_LOCAL_MACHINE\{1}]" & vbCrLf &
                    vbCrLf, vSubKey, vSubKey))
            Next

        Next


    End Sub
    ''' <summary>
    ''' Method to register a com client
    ''' </summary>
    ''' <param name="vType">Type to register</param>
    ''' <returns>if success or not</returns>
    Public Overridable Function Register(ByVal vType As Type, Optional ByVal Addins As IList(Of Addin.Addin) = Nothing) As ESuccess
        ' Result is never assigned before the add-in step, so it holds ESuccess's zero value
        ' unless RegisterAddin fails.
        Dim Result As ESuccess
        Try

            ' A failure here returns Fail before any registry key is written. The message is also
            ' echoed to the console.
            If Me.UseRegistrationServices Then
                Try
                    _RegistrationServices.RegisterTypeForComClients(vType, vType.GUID)
                Catch ex As Exception
                    If _ErrMsg.ErrMsg(ex) Then

                        Debugger.Break()
                    End If
                    Console.WriteLine(ex.Message)
                    Return ESuccess.Fail
                End Try
            End If

            ' These checks match WriteRegistrationEntries, so a type skipped in the .reg file is
            ' also refused here.
            Dim ProgId As String = vType.ProgId
            If String.IsNullOrEmpty(ProgId) Then
                _ErrMsg.ErrMsg(vType.Name, False, "", False)
                _ErrMsg.ErrMsg("WriteRegistrationEntries Fail ProgID is null", False, "", False)
                If _ErrMsg.DebugInVisualStudio Then Debugger.Break()
                Return ESuccess.Fail
            End If

            Dim vGuidString As String = vType.GuidString
            If String.IsNullOrEmpty(vGuidString) Then
                _ErrMsg.ErrMsg(vType.Name, False, "", False)
                _ErrMsg.ErrMsg("WriteRegistrationEntries Fail GUID is null", False, "", False)
                If _ErrMsg.DebugInVisualStudio Then Debugger.Break()
                Return ESuccess.Fail
            End If

            Dim Category = _RegistrationServices.GetManagedCategoryGuid()
            Dim vCodeBase As String = vType.Assembly.CodeBase
            If String.IsNullOrEmpty(vCodeBase) Then
                _ErrMsg.ErrMsg(vType.Name, False, "", False)
                _ErrMsg.ErrMsg("WriteRegistrationEntries Fail CodeBase is null", False, "", False)
                If _ErrMsg.DebugInVisualStudio Then Debugger.Break()
                Return ESuccess.Fail
            End If

            Dim vImageRuntimeVersion As String = vType.Assembly.ImageRuntimeVersion
            Dim Version As String = vType.Assembly.Version

            Dim vFullName As String = vType.Assembly.FullName

            ' Without admin rights the HKCR class keys are skipped. The HKCU add-in keys below are
            ' still written.
            If MAdmin.IsRunsAsAdmin Then
                Dim ProgIdKey = Registry.ClassesRoot.CreateSubKey(ProgId)

                ' An empty value name sets the key's default value.
                ProgIdKey.SetValue("", ProgId)
                ProgIdKey.Close()

                Dim ProgIdGuidKey = Registry.ClassesRoot.CreateSubKey(String.Format("{0}\CLSID", ProgId))
                ProgIdGuidKey.SetValue("", vGuidString)
                ProgIdGuidKey.Close()

                Dim GuidProgId = Registry.ClassesRoot.CreateSubKey(String.Format("CLSID\{0}", vGuidString))
                GuidProgId.SetValue("", ProgId)
                GuidProgId.Close()

                ' InprocServer32 points COM at mscoree.dll. The Class, Assembly, RuntimeVersion
                ' and CodeBase values tell it which managed type to load and from where.
                Dim GuidProgIdKey = Registry.ClassesRoot.CreateSubKey(String.Format("CLSID\{0}\InprocServer32", vGuidString))
                GuidProgIdKey.SetValue("", "mscoree.dll")
                GuidProgIdKey.SetValue("ThreadingModel", "Both")
                GuidProgIdKey.SetValue("Class", ProgId)
                GuidProgIdKey.SetValue("Assembly", vFullName)
                GuidProgIdKey.SetValue("RuntimeVersion", vImageRuntimeVersion)
                GuidProgIdKey.SetValue("CodeBase", vCodeBase)
                GuidProgIdKey.Close()


                ' A second copy of the class data under the assembly's version, so the same CLSID
                ' can carry entries for more than one version side by side.
                Dim InprocversionKey = Registry.ClassesRoot.CreateSubKey(String.Format("CLSID\{0}\InprocServer32\{1}", vGuidString, Version))
                InprocversionKey.SetValue("Class", ProgId)
                InprocversionKey.SetValue("Assembly", vFullName)
                InprocversionKey.SetValue("RuntimeVersion", vImageRuntimeVersion)
                InprocversionKey.SetValue("CodeBase", vCodeBase)
                InprocversionKey.Close()

                Dim GuidProgIdKeys = Registry.ClassesRoot.CreateSubKey(String.Format("CLSID\{0}\ProgId", vGuidString))
                GuidProgIdKeys.SetValue("", ProgId)
                GuidProgIdKeys.Close()
            End If

            'get addins of type
            If Addins Is Nothing Then Addins = vType.GetAddins

            ' No add-ins means only the COM class registration; the method returns without
            ' touching any host application keys.
            If Addins Is Nothing OrElse Addins.Count <= 0 Then
                Return Result
            End If

            ' Only a failing add-in step changes the result. The COM keys written above stay in
            ' place either way.
            If Me.RegisterAddin(vType, Addins) = ESuccess.Fail Then Result = ESuccess.Fail


            Return Result
        Catch ex As Exception

            If _ErrMsg.ErrMsg(ex) Then

                Debugger.Break()
            End If
            Return ESuccess.Fail
        End Try
    End Function
    ''' <summary>
    ''' Registration in register that tell office application that we should be listed as addin
    ''' Method will call another implementation of the same method for every vAddin element.
    ''' </summary>
    ''' <param name="vType">The type that need to be registered</param>
    ''' <param name="vAddins">A list of addins or Visualstudio custom tools for wich registration should be made </param>
    ''' <returns>Success</returns>
    ''' <remarks>
    ''' will call another implementation of the same method for every vAddin element.
    ''' </remarks>
    Public Function RegisterAddin(ByVal vType As Type, ByVal vAddins As IEnumerable(Of Addin.Addin)) As ESuccess
        ' A Nothing type fails at once. A Nothing list makes the For Each throw, and the Catch
        ' turns that into Fail.
        Try
            If vType Is Nothing Then Return ESuccess.Fail

            ' Every add-in is attempted even after one fails; any failure makes the final result
            ' Fail.
            Dim FinalResult As ESuccess = ESuccess.Success
            For Each vAddin As Addin.Addin In vAddins
                If Me.RegisterAddin(vType, vAddin) = ESuccess.Fail Then
                    FinalResult = ESuccess.Fail
                End If
            Next


            Return FinalResult

        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then

                Debugger.Break()
            End If
            Return ESuccess.Fail

        End Try

    End Function
    ''' <summary>
    ''' Registration in register that tell office application that we should be listed as addin
    ''' </summary>
    ''' <param name="vType">The type that need to be registered</param>
    ''' <param name="vAddin">The addin or Visualstudio custom tool for wich registration should be made </param>
    ''' <returns>Success</returns>
    Public Function RegisterAddin(ByVal vType As Type, ByVal vAddin As Addin.Addin) As ESuccess
        Try
            Dim RegistrySubKey As String
            Dim AddinSubKey As String
            ' VSAddin goes to RegisterVSAddin; AddinSubKey has no mapping for it.
            Select Case vAddin
                Case Addin.Addin.VSAddin
                    Return RegisterVSAddin(vType)
            End Select

            ' Only the unversioned path is created, under HKCU. Unregister(Type) removes both this
            ' path and the versioned one.
            RegistrySubKey = Me.AddinSubKey(vType, vAddin)
            ' CreateSubKey opens an existing key, so registering twice overwrites the same values.
            Dim reg = Registry.CurrentUser.CreateSubKey(RegistrySubKey)
            reg.SetValue("CommandLineSafe", 0, RegistryValueKind.DWord)
            reg.SetValue("LoadBehavior", 3, RegistryValueKind.DWord)
            reg.SetValue("FriendlyName", vType.GetDisplayName)
            reg.SetValue("Description", vType.GetDescription)
            reg.Close()

            If (vAddin And Addin.Addin.OfficeAddins) <> 0 Then
                'Others
                Dim CurrentOfficeVersion As String = New OfficeVersion().VersionKey
                'Super user registration
                AddinSubKey = Me.AddinSubKey(vType, vAddin, CurrentOfficeVersion) & "\Security"
                ' For Excel this deletes
                ' "Software\Microsoft\Office\Excel\Resiliency\DisabledItems" under HKCU. Removing
                ' that key is how the direct path matches the deletion line in the .reg file.
                AddinSubKey = Me.AddinSubKey(vType, vAddin Or Addin.Addin.DisabledItems)
                Registry.CurrentUser.DeleteSubKeyEx(AddinSubKey)
            End If

            Return ESuccess.Success

        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then

                Debugger.Break()
            End If
            Return ESuccess.Fail

        End Try

    End Function
    ''' <summary>
    ''' Regstration for VBAddin. It will explicite the directory for the addins
    ''' </summary>
    ''' <param name="vType"> Type of the com object</param>
    ''' <returns>Status of the operation</returns>
    Public Function RegisterVSAddin(ByVal vType As Type) As ESuccess
        ' Writes no registry keys. It reads the Visual Studio install folder from HKCU and makes
        ' sure its Addins subfolder exists.
        Try
            If Not vType.IsIDTExtensibility Then
                Return ESuccess.Fail
            End If

            ' The version comes from VisualStudioVersion, the highest numeric subkey under
            ' Software\Microsoft\VisualStudio. A missing key or an empty VisualStudioLocation
            ' gives Fail.
            Dim reg = Registry.CurrentUser.OpenSubKey("Software\Microsoft\VisualStudio\" + VisualStudioVersion)
            If reg Is Nothing Then Return ESuccess.Fail
            Dim VSPath As String = CStr(reg.GetValue("VisualStudioLocation"))
            reg.Close()
            If String.IsNullOrEmpty(VSPath) Then Return ESuccess.Fail
            If Not Directory.Exists(VSPath + "\Addins") Then
                Directory.CreateDirectory(VSPath + "\Addins")
            End If


            Return ESuccess.Success
        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then

                Debugger.Break()
            End If
            Return ESuccess.Fail

        End Try

    End Function
    ''' <summary>
    ''' Obtain the reference to an addin object from the text of the command line
    ''' </summary>
    ''' <param name="AddinText">The text</param>
    ''' <returns>A list of addin objects or null</returns>
    Protected Function GetAddin(ByVal AddinText As String) As IList(Of Addin.Addin)
        ' Nothing from here means "no override", so Register(Type) then falls back to each type's
        ' own add-in list.
        If String.IsNullOrEmpty(AddinText) Then
            Return Nothing
        End If
        ' Trims spaces and plus signs from both ends, so "+Excel+" becomes "Excel".
        AddinText = AddinText.Trim(" ", "+")
        Try
            ' Numeric text is converted with CInt, which rounds half to even: "1.5" gives 2 and
            ' "2.5" gives 2. Text too large for an Integer throws and yields Nothing.
            If IsNumeric(AddinText) Then
                Return {CInt(AddinText)}

            Else
                ' Enum.Parse is case-sensitive here. It accepts comma-separated names, so "Excel,
                ' Word" becomes one element with both values combined.
                Return {CInt([Enum].Parse(GetType(Addin.Addin), AddinText))}
            End If
        Catch
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the path of the windows directory
    ''' </summary>
    Public Function WinDir() As String
        ' On failure it returns an empty string. ClearGAC would then check paths starting at
        ' "\assembly\…".
        Try

            Return Environment.GetFolderPath(Environment.SpecialFolder.Windows)
        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then

                Debugger.Break()
            End If
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Will clear the GAC of an assembly
    ''' </summary>
    ''' <param name="NameWithoutExtension">The name of the assembly without extension</param>
    Protected Sub ClearGAC(ByVal NameWithoutExtension As String)
        ' Deletes the assembly's folder, recursively, from GAC_64, GAC_32 and GAC under the
        ' Windows folder. For "My" the first is "C:\Windows\assembly\GAC_64\My". One Try covers
        ' all three, so the first failure skips the rest.
        Try
            If Directory.Exists(WinDir() + "\assembly\GAC_64\" + NameWithoutExtension) Then
                Directory.Delete(WinDir() + "\assembly\GAC_64\" + NameWithoutExtension, True)
            End If
            If Directory.Exists(WinDir() + "\assembly\GAC_32\" + NameWithoutExtension) Then
                Directory.Delete(WinDir() + "\assembly\GAC_32\" + NameWithoutExtension, True)
            End If
            If Directory.Exists(WinDir() + "\assembly\GAC\" + NameWithoutExtension) Then
                Directory.Delete(WinDir() + "\assembly\GAC\" + NameWithoutExtension, True)
            End If

        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then

                Debugger.Break()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Registration of an assembly and its types
    ''' </summary>
    ''' <param name="vAssembly">The Assembly to register</param>
    ''' <returns>Success</returns>
    Public Overridable Function Register(ByVal vAssembly As Assembly, Optional ByVal Addins As IList(Of Addin.Addin) = Nothing) As ESuccess
        ' The steps run in order. First the .reg file is written, even without admin. Then RegAsm
        ' (with /tlb and /codebase) and gacutil /f /i run, if UseCommandLine is set and the
        ' process is admin. Finally each type is registered directly, also only as admin.
        Try
            If vAssembly Is Nothing Then
                Return ESuccess.Fail
            End If


            ' Location is the file the assembly was loaded from. It gives the .tlb, .reg and
            ' command-line paths.
            Dim asmFileName As String = vAssembly.Location
            Dim asmNameWithoutExtension As String = Path.GetFileNameWithoutExtension(asmFileName)
            Dim tlbFile As String = GetTLBFile(asmFileName)
            WriteRegistrationEntries(vAssembly, Addins)

            If Me.UseCommandLine AndAlso MAdmin.IsRunsAsAdmin Then

                'Export to TLB
                Dim RegAsmCmdLine As String = ""

                If Me.UnregisterBeforeRegistration Then

                    Console.WriteLine()
                    Console.Write(asmFileName)
                    RegAsmCmdLine = RegasmFullPath() + " /nologo /Unregister """ + asmFileName + """"
                    Console.WriteLine()
                    ShellAsAdmin(RegAsmCmdLine)

                    Dim GACUtilUninstallCmdLine As String = GACUtilPath() + " /nologo /silent /u " + asmNameWithoutExtension
                    Console.WriteLine()
                    ShellAsAdmin(GACUtilUninstallCmdLine)
                End If

                ' RegAsm exports the type library to the .tlb beside the assembly and records the
                ' file path through /codebase.
                RegAsmCmdLine = RegasmFullPath() + " /nologo /silent """ + asmFileName + """ /tlb:""" + tlbFile + """ /codebase"

                'Register with regasm
                ShellAsAdmin(RegAsmCmdLine)

                ' /f forces gacutil to reinstall over an existing GAC entry.
                Dim GACUtilCmdLine = GACUtilPath() + " /nologo /silent /f /i """ + asmFileName + """"
                ShellAsAdmin(GACUtilCmdLine)
            End If


            Dim Success As ESuccess = ESuccess.Success
            ' Without admin rights no type is registered, yet Success is returned; only the .reg
            ' file is produced.
            If MAdmin.IsRunsAsAdmin Then
                Dim vTypes As IEnumerable(Of Type) = vAssembly.GetAddinsTypes
                If vTypes Is Nothing Then
                    ' An assembly with no add-in types counts as Success.
                    Return ESuccess.Success
                End If

                For Each vType As Type In vTypes
                    If Me.Register(vType, Addins) = ESuccess.Fail Then
                        Success = ESuccess.Fail
                    End If
                Next
            End If
            Return Success

        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then

                Debugger.Break()
            End If
            Return ESuccess.Fail
        End Try
    End Function
    Public Overridable Sub Unregister(ByVal AssemblyFullFileName As String)
        ' A load failure, and any exception from Unregister(Assembly), including AddinSubKey's
        ' InvalidOperationException, ends in this Catch. No result is returned to the caller.
        Try
            Dim vAssembly As Assembly = LoadAssembly(AssemblyFullFileName)

            If vAssembly Is Nothing Then
                If _ErrMsg.DebugInVisualStudio Then Debugger.Break()
                Throw New Exception("Can't Load Assembly")
            End If


            Unregister(vAssembly)

        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then

                Debugger.Break()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Picks the subkey of HKCU Software\Microsoft\&lt;Product&gt; whose name has the highest
    ''' numeric prefix. For subkeys "8.0", "10.0" and "Common", Val gives 8, 10 and 0, so "10.0" is
    ''' returned.
    ''' </summary>
    Public Function GetMSProductVersion(Optional ByVal Product As String = "Office", Optional ByVal DefaultVer As String = "10.0") As String
        Try
            ' An empty product name means Visual Studio, which is how VisualStudioVersion calls
            ' this.
            If String.IsNullOrEmpty(Product) Then
                Product = "VisualStudio"
            End If
            Dim SoftwareMicrosoftOfficeKey = Registry.CurrentUser.OpenSubKey("Software\Microsoft\" + Product)
            If SoftwareMicrosoftOfficeKey Is Nothing Then

                Return DefaultVer
            End If
            Dim Versions As String() = SoftwareMicrosoftOfficeKey.GetSubKeyNames
            SoftwareMicrosoftOfficeKey.Close()
            If Versions.Length = 0 Then
                Return DefaultVer
            End If
            ' Val reads only the leading number, so "10.0_Config" also scores 10. With a tie, the
            ' strict > keeps the first name listed.
            Dim VersionsNumbers = Array.ConvertAll(Of String, Double)(Versions, New Converter(Of String, Double)(AddressOf Val))

            ' When no name scores above 0, MaxIndex stays 0 and the first subkey name is returned
            ' rather than DefaultVer.
            Dim j As Double = 0
            Dim MaxIndex As Integer
            For i As Integer = 0 To VersionsNumbers.Length - 1

                If VersionsNumbers(i) > j Then

                    j = VersionsNumbers(i)
                    MaxIndex = i
                End If
            Next

            Return Versions(MaxIndex)
        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then

                Debugger.Break()
            End If
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Queries the registry on every read. The "10.0" default applies only when the Visual Studio
    ''' key is missing or has no subkeys.
    ''' </summary>
    Public ReadOnly Property VisualStudioVersion() As String
        Get
            Try

                Return GetMSProductVersion("", "10.0")
            Catch ex As Exception
                If _ErrMsg.ErrMsg(ex) Then

                    Debugger.Break()
                End If
                Return ""
            End Try
        End Get
    End Property
    ''' <summary>
    ''' GetMSProductVersion catches its own errors and returns "", so the "14.0" here covers only a
    ''' missing or empty Office key.
    ''' </summary>
    Public ReadOnly Property OfficeVersion() As String
        Get
            Try

                Return GetMSProductVersion("Office", "14.0")
            Catch ex As Exception
                If _ErrMsg.ErrMsg(ex) Then

                    Debugger.Break()
                End If
                Return "14.0"
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Method to load and other assembly
    ''' If the file does not have a full path ot will try to look in the same folder where this file is located.
    ''' </summary>
    ''' <param name="asmFile">assemblyfile</param>
    ''' <returns>the loaded assembly</returns>
    Private Function LoadAssembly(ByVal asmFile As String) As Assembly
        Dim vAssemblyToRegister As Assembly = Nothing
        If String.IsNullOrEmpty(asmFile) Then
            Return Nothing
        End If
        'First try to load the file specified file path
        Try
            ' Any text without a leading drive letter and colon or a leading slash is treated as a
            ' file name next to this tool's own assembly. For example, "My.dll" becomes "<tool
            ' folder>\My.dll".
            If Not Regex.IsMatch(asmFile, "^(\w:|[\\/])") Then
                ' The tool's folder is taken from this class's own assembly, not from the working
                ' directory.
                vAssemblyToRegister = Assembly.LoadFile(Path.GetDirectoryName(GetType(RegistrationHelper).Assembly.Location) + "\" + asmFile)
            Else
                ' Absolute paths, with a drive letter or a leading slash, are loaded as given.
                ' Load errors are swallowed, and the display-name attempt below is tried next.
                vAssemblyToRegister = Assembly.LoadFile(asmFile)
            End If


        Catch ex As Exception
        End Try

        ' Assembly.Load treats the text as a display name such as "MyAddin, Version=…". Its errors
        ' are swallowed too, so Nothing means both attempts failed.
        Try
            'Or as an Assembly display name
            If vAssemblyToRegister Is Nothing Then vAssemblyToRegister = Assembly.Load(asmFile)
        Catch ex As Exception
        End Try
        Return vAssemblyToRegister

    End Function
    ''' <summary>
    ''' The Static local is created on first access and then kept. Every Register and Unregister
    ''' call in this process shares the same RegistrationServices instance.
    ''' </summary>
    Friend Shared ReadOnly Property _RegistrationServices() As RegistrationServices
        Get
            Try
                Static vRegistrationServices As New RegistrationServices
                Return vRegistrationServices
            Catch ex As Exception
                If _ErrMsg.ErrMsg(ex) Then

                    Debugger.Break()
                End If
                Return Nothing
            End Try

        End Get

    End Property

    ''' <summary>
    ''' Dispatches by what is given. With neither a type name nor add-in text, every type is
    ''' registered with its own add-ins. With add-in text only, every type gets that list. A type
    ''' name registers that type alone, and this skips the .reg file and the RegAsm and gacutil
    ''' steps, which only Register(Assembly) runs.
    ''' </summary>
    Public Overridable Function Register(ByVal AssemblyFullFileName As String, Optional ByVal TypeName As String = "", Optional ByVal AddinText As String = "") As ESuccess

        Try

            Dim vAssembly As Assembly = LoadAssembly(AssemblyFullFileName)

            If vAssembly Is Nothing Then
                _ErrMsg.ErrMsg("Can't Load Assembly: " & AssemblyFullFileName, False, "", False)
                If _ErrMsg.DebugInVisualStudio Then Debugger.Break()
                Return ESuccess.Fail
            End If
            If String.IsNullOrEmpty(AddinText) AndAlso String.IsNullOrEmpty(TypeName) Then
                Return Register(vAssembly, Nothing)
            End If
            If Not String.IsNullOrEmpty(TypeName) Then
                ' A bare type name gets the assembly's simple name as its namespace. "Connect" in
                ' assembly "MyAddin" becomes "MyAddin.Connect", and the lookup ignores case.
                If Not TypeName.Contains(".") Then
                    'TypeName Typename fix
                    TypeName = vAssembly.GetName.Name & "." & TypeName
                End If
                Dim vType As Type = vAssembly.GetType(TypeName, throwOnError:=False, ignoreCase:=True)

                If vType Is Nothing Then
                    If _ErrMsg.DebugInVisualStudio Then Debugger.Break()

                    ' A missing type is raised as an exception so that the Catch below reports it
                    ' and returns Fail.
                    Throw New Exception("Can't Load Type")
                End If

                Return Register(vType, GetAddin(AddinText))
            End If

            ' Add-in text that cannot be parsed gives Nothing, so each type then falls back to its
            ' own add-in list.
            Return Register(vAssembly, GetAddin(AddinText))


        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then

                Debugger.Break()
            End If
            Return ESuccess.Fail
        End Try
    End Function

End Class
