Imports System.Text
Imports Microsoft.Win32
Imports OfficeProgrammingHelper
Imports OfficeProgrammingHelper.Addin
Imports AddinKind = OfficeProgrammingHelper.Addin.Addin

' Run as root (administrator): Register writes the COM keys only with those rights.
Public Class RegistrationTests

    ''' <summary>
    ''' Three ProgID keys and three CLSID keys under HKEY_CLASSES_ROOT. The tests below tie the
    ''' CLSID ending 42 to NumberToWords and the one ending 44 to NumberToArabicWords.
    ''' </summary>
    Private Shared ReadOnly NumbersToTextKeys As String() = {
        "NumbersToText.NumberToWords", "NumbersToText.NumberToArabicWords", "NumbersToText.AutoInterface",
        "CLSID\{AAA00961-7605-8392-AAAA-000000000042}", "CLSID\{AAA00961-7605-8392-AAAA-000000000044}",
        "CLSID\{AAA00961-7605-8392-AAAA-000000000045}"}

    ''' <summary>A copy of NumbersToText in a folder of its own; its full path, as Form1 passes it.</summary>
    Private Shared Function CopyLibrary() As String
        ' A new GUID-named folder holds the copy, so the .reg and .un.reg files written beside it,
        ' and the folder itself, can all be deleted at the end. The upper-case ".DLL" is kept,
        ' because the CodeBase check asserts it.
        Dim DllPath = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString, "NumbersToText.DLL")
        Directory.CreateDirectory(Path.GetDirectoryName(DllPath))
        File.Copy(GetType(NumbersToText.NumberToWords).Assembly.Location, DllPath)
        Return DllPath
    End Function

    Private Shared Sub CleanUp(DllPath As String)
        For Each Key In NumbersToTextKeys
            ' DeleteSubKeyTree throws when the key is missing, so each key is first checked. The
            ' keys are removed whether the test passed or not, so no run leaves registrations for
            ' the next.
            If Registry.ClassesRoot.OpenSubKey(Key) IsNot Nothing Then Registry.ClassesRoot.DeleteSubKeyTree(Key)
        Next
        Directory.Delete(Path.GetDirectoryName(DllPath), True)
    End Sub

    <Fact>
    Public Sub RegisterWritesRegFileAndKeys()
        Dim DllPath = CopyLibrary()
        Try
            Assert.Equal(ESuccess.Success, New RegistrationHelper().Register(DllPath, "", ""))

            ' The .reg file lies beside the library under the same name, e.g. NumbersToText.reg,
            ' and must name every key in the list.
            Dim Reg = File.ReadAllText(Path.ChangeExtension(DllPath, ".reg"))
            For Each Key In NumbersToTextKeys
                Assert.Contains("[HKEY_CLASSES_ROOT\" & Key & "]", Reg, StringComparison.OrdinalIgnoreCase)
            Next
            ' GetValue("") reads the key's default value, which for a ProgID's CLSID subkey is the
            ' class id.
            Assert.Equal("{AAA00961-7605-8392-AAAA-000000000042}", Registry.ClassesRoot.OpenSubKey("NumbersToText.NumberToWords\CLSID").GetValue(""))
            Dim Inproc = Registry.ClassesRoot.OpenSubKey("CLSID\{AAA00961-7605-8392-AAAA-000000000044}\InprocServer32")
            Assert.Equal("NumbersToText.NumberToArabicWords", Inproc.GetValue("Class"))
            ' CodeBase must point at the copied file, not the test's build output.
            Assert.EndsWith("NumbersToText.DLL", CStr(Inproc.GetValue("CodeBase")))
            Assert.NotNull(Registry.ClassesRoot.OpenSubKey("CLSID\{AAA00961-7605-8392-AAAA-000000000045}\ProgId"))
        Finally
            CleanUp(DllPath)
        End Try
    End Sub

    <Fact>
    Public Sub UnregisterRemovesKeys()
        Dim DllPath = CopyLibrary()
        Try
            Dim Helper As New RegistrationHelper
            ' The library is registered first so that Unregister has keys to remove.
            Helper.Register(DllPath, "", "")
            Assert.NotNull(Registry.ClassesRoot.OpenSubKey("NumbersToText.AutoInterface"))

            Helper.Unregister(DllPath)
            Dim UnReg = File.ReadAllText(Path.ChangeExtension(DllPath, ".un.reg"))
            For Each Key In NumbersToTextKeys
                Assert.Null(Registry.ClassesRoot.OpenSubKey(Key))
                ' A leading "-" inside the brackets is the .reg file syntax for deleting a key, so
                ' the .un.reg file must list each key as a removal.
                Assert.Contains("[-HKEY_CLASSES_ROOT\" & Key & "]", UnReg, StringComparison.OrdinalIgnoreCase)
            Next
        Finally
            CleanUp(DllPath)
        End Try
    End Sub

    ' No Office here: no version at all, so Form1's "?MS Office" check asks its Y/N question.
    <Fact>
    Public Sub NoOfficeGivesNoVersion()
        Assert.Equal("", New OfficeVersion().GetOfficeVersion)
    End Sub

    ' Only the WOW6432Node key: 32-bit Office. Office 2010's folder (MONO_IOMAP puts the empty Program
    ' Files folder at /): its name.
    <Fact>
    Public Sub OfficeBitnessAndName()
        Const Wow = "Software\WOW6432Node\Microsoft\Office"
        ' Only the WOW6432Node key exists, so 32-bit Office is expected. The tests of one xUnit
        ' class run one after another, so NoOfficeGivesNoVersion never sees this key, which
        ' Finally removes.
        Registry.LocalMachine.CreateSubKey(Wow).Close()
        Try
            Assert.Equal(TriState.False, New OfficeVersion().Is64BitOffice)
        Finally
            Registry.LocalMachine.DeleteSubKeyTree(Wow)
        End Try
        Directory.CreateDirectory("/Microsoft Office/Office14")
        Try
            File.WriteAllText("/Microsoft Office/Office14/WINWORD.exe", "")
            ' An Office14 folder holding WINWORD.exe is expected to be reported as "2010". The
            ' whole folder is deleted afterwards so later runs again find no Office.
            Assert.Equal("2010", New OfficeVersion().GetOfficeVersion)
        Finally
            Directory.Delete("/Microsoft Office", True)
        End Try
    End Sub

    ' A class that implements the add-in interface, with no COM attribute, is an add-in too.
    <Fact>
    Public Sub PlainAddinIsListed()
        Assert.Contains(GetType(PlainAddin), GetType(PlainAddin).Assembly.GetAddinsTypes)
    End Sub

    Public Class PlainAddin
        Implements Extensibility.IDTExtensibility2
        ''' <summary>
        ''' The empty bodies are enough, since the test only checks that the type is listed as an
        ''' add-in.
        ''' </summary>
        Public Sub OnConnection(Application As Object, ConnectMode As Extensibility.ext_ConnectMode, AddInInst As Object, ByRef custom As Array) Implements Extensibility.IDTExtensibility2.OnConnection
        End Sub
        Public Sub OnDisconnection(RemoveMode As Extensibility.ext_DisconnectMode, ByRef custom As Array) Implements Extensibility.IDTExtensibility2.OnDisconnection
        End Sub
    End Class

    ' The add-in keys, through the .reg text that RegisterAddin's keys mirror (no version key).
    <Theory>
    <InlineData(AddinKind.Excel, "Software\Microsoft\Office\Excel\Addins\")>
    <InlineData(AddinKind.Outlook, "Software\Microsoft\Office\Outlook\Addins\")>
    <InlineData(AddinKind.Word Or AddinKind.DisabledItems, "Software\Microsoft\Office\Word\Resiliency\DisabledItems")>
    <InlineData(AddinKind.Visio, "Software\Microsoft\Visio\Addins\")>
    <InlineData(AddinKind.VB6, "Software\Microsoft\Visual Basic\6.0\Addins\")>
    <InlineData(AddinKind.VBAx64Part1Andx86, "Software\Microsoft\VBA\VBE\6.0\Addins\")>
    <InlineData(AddinKind.VBAx64Part2, "Software\Microsoft\VBA\VBE\6.0\Addins64\")>
    <InlineData(AddinKind.VisualBasicCustomTool, "Software\Microsoft\VisualStudio\Generators\{164B10B9-B200-11D0-8C61-00A0C91E29D5}\")>
    <InlineData(AddinKind.CSharpCustomTool, "Software\Microsoft\VisualStudio\Generators\{FAE04EC1-301F-11D3-BF4B-00C04F79EFBC}\")>
    Public Sub AddinSubKeyPaths(vAddin As AddinKind, Expected As String)
        Assert.True(Environment.Is64BitProcess) ' VBAx64Part2 goes under Addins64 only in a 64-bit process
        Dim vType = GetType(OfficeSharedAddin)
        Dim sb As New StringBuilder
        Call New RegistrationHelper().WriteAddinRegistrationEntries(vType, sb, vAddin)
        ' Paths that end in "\" are add-in folders, and the key is the type's ProgId inside them.
        ' For example, Excel gives "Software\Microsoft\Office\Excel\Addins\" followed by the
        ' ProgId. The DisabledItems path is a key on its own and gets nothing appended.
        If Expected.EndsWith("\") Then Expected &= vType.ProgId
        ' Each key block must open with a blank line followed by the bracketed key, so the first
        ' block must be the add-in's own key.
        Assert.StartsWith(vbCrLf & "[HKEY_CURRENT_USER\" & Expected & "]" & vbCrLf, sb.ToString)
        ' An Office application's add-in also removes that application's DisabledItems list.
        Dim Disabled = "[-HKEY_CURRENT_USER\Software\Microsoft\Office\" & (vAddin And AddinKind.OfficeAddins).ToString & "\Resiliency\DisabledItems]"
        Assert.Equal(vAddin = AddinKind.Excel OrElse vAddin = AddinKind.Outlook, sb.ToString.Contains(Disabled))
    End Sub

    ' With a version key: the unversioned and the versioned keys are both removed.
    <Fact>
    Public Sub AddinSubKeyVersioned()
        Dim sb As New StringBuilder
        Dim Helper As New RegistrationHelper
        Helper.WriteUnregistrationEntries(GetType(ExcelAddin), sb)
        Helper.WriteUnregistrationEntries(GetType(CustomToolsAddin), sb)
        Dim Text = sb.ToString
        ' Both the unversioned key and the one under the current Office version key must be
        ' removed.
        For Each SubKey In {"Office\Excel", "Office\" & New OfficeVersion().VersionKey & "\Excel"}
            Assert.Contains("[-HKEY_CURRENT_USER\Software\Microsoft\" & SubKey & "\Addins\" & GetType(ExcelAddin).ProgId & "]", Text)
        Next
        ' Custom tools are removed under HKEY_LOCAL_MACHINE, inside the Visual Studio version key,
        ' with the same generator GUID as the VisualBasicCustomTool case above.
        Assert.Contains("[-HKEY_LOCAL_MACHINE\Software\Microsoft\VisualStudio\" & Helper.VisualStudioVersion & "\Generators\{164B10B9-B200-11D0-8C61-00A0C91E29D5}\" & GetType(CustomToolsAddin).ProgId & "]", Text)
    End Sub

    <Addin(AddinKind.Excel)> Public Class ExcelAddin : End Class
    <Addin(AddinKind.OfficeAddins)> Public Class OfficeAddinsAddin : End Class
    <Addin(AddinKind.OfficeAddinsNoOutlook)> Public Class OfficeNoOutlookAddin : End Class
    <Addin(AddinKind.AnyAddin)> Public Class AnyAddinAddin : End Class
    <Addin(AddinKind.CustomTools)> Public Class CustomToolsAddin : End Class
    <Addin(AddinKind.VBAx64)> Public Class VBAx64Addin : End Class
    ''' <summary>
    ''' A class with no Addin attribute, which must expand to no add-ins at all.
    ''' </summary>
    Public Class NoAddin : End Class

    ' A group expands into the single applications inside its mask; a single one stays as it is.
    <Theory>
    <InlineData(GetType(ExcelAddin), AddinKind.Excel, 1)>
    <InlineData(GetType(OfficeAddinsAddin), AddinKind.OfficeAddins, 9)>
    <InlineData(GetType(OfficeNoOutlookAddin), AddinKind.OfficeAddinsNoOutlook, 8)>
    <InlineData(GetType(AnyAddinAddin), AddinKind.AnyAddin, 13)>
    <InlineData(GetType(CustomToolsAddin), AddinKind.CustomTools, 2)>
    <InlineData(GetType(VBAx64Addin), AddinKind.VBAx64, 2)>
    <InlineData(GetType(NoAddin), CType(0, AddinKind), 0)>
    Public Sub GetAddinsExpandsGroups(vType As Type, Mask As AddinKind, Count As Integer)
        Dim Addins = vType.GetAddins
        Assert.Equal(Count, Addins.Count)
        ' Each result must lie inside the mask and be a single nonzero bit: a And (a - 1) clears
        ' the lowest set bit, so 4 And 3 = 0 passes while 6 And 5 = 4 fails. The next line rejects
        ' duplicates.
        Assert.All(Addins, Sub(a) Assert.True((a And Mask) = a AndAlso a <> 0 AndAlso (a And (a - 1)) = 0, a.ToString))
        Assert.Equal(Count, Addins.Distinct.Count)
    End Sub

    ''' <summary>Reaches RegistrationHelper's Protected GetAddin as a derived class does.</summary>
    Private Class AddinParser
        Inherits RegistrationHelper
        Public Function Parse(Text As String) As IList(Of AddinKind)
            ' GetAddin is Protected, so a derived class is the only way the test can call it.
            Return GetAddin(Text)
        End Function
    End Class

    <Theory>
    <InlineData("Excel", AddinKind.Excel)>
    <InlineData(" +PowerPoint+", AddinKind.PowerPoint)>
    <InlineData("4", AddinKind.Access)>
    <InlineData("VBAx64", AddinKind.VBAx64)>
    <InlineData("Exel", Nothing)>
    <InlineData("", Nothing)>
    Public Sub GetAddinParses(Text As String, Expected As AddinKind?)
        Dim Addins = New AddinParser().Parse(Text)
        If Expected Is Nothing Then
            ' A misspelt or empty name is expected to give Nothing rather than an empty list.
            Assert.Null(Addins)
        Else
            ' Spaces and plus signs around a name are ignored, and the text "4" is expected to
            ' give Access.
            Assert.Equal({Expected.Value}, Addins)
        End If
    End Sub
End Class
