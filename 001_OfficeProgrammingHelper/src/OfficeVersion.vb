' Detects the installed Office version and bitness, and checks whether the Office and VBE interop
' assemblies are present. The constructor does all detection. It scans Office folders under
' Program Files for a known application executable. Only if none is found does it fall back to
' registry key presence and then to a Word automation instance, filling the read-only fields.
' GetOfficeVersion turns the major number into a release name through VersionKey and OfficeVerFix.
' The install checks look in fixed paths and in GAC folders that are listed once and cached in
' _GACFolders, with AssemblyLoad as the last step.
Option Compare Text

Imports System
Imports System.IO
Imports Microsoft.Win32
Imports System.Runtime.InteropServices

Imports Microsoft.VisualBasic

Public Class OfficeVersion


    ''' <summary>
    ''' Builds the key from the major number, so 14 gives "14.0"; when nothing was found it gives
    ''' "0.0".
    ''' </summary>
    Readonly Property VersionKey As String
        Get
            Return OfficeVerMajor & ".0"
        End Get

    End Property


    ''' <summary>
    ''' Set only by the folder scan in New; stays 0 when Office is found through the registry or
    ''' Word, or not at all.
    ''' </summary>
    Public Readonly OfficeVerMajor As Integer
    ''' <summary>
    ''' Holds the matched executable's full path, and stays Nothing unless the folder scan matched.
    ''' </summary>
    Public Readonly OfficeApplicationPath As String
    ''' <summary>
    ''' UseDefault means the bitness is unknown, True means 64-bit and False means 32-bit.
    ''' </summary>
    Public Readonly Is64BitOffice As TriState

    ''' <summary>
    ''' Reads the default value of the Excel CurVer class key and puts the text after its last dot
    ''' into OfficeVer, so a value such as "Excel.Application.16" gives "16"; with no such key
    ''' nothing is read.
    ''' </summary>
    Private Sub DetermineOfficeVersion()
        Dim RegistryKeyString As String
        Dim CurVerRegistryKey As Microsoft.Win32.RegistryKey
        Dim RegistryString As String
        Dim OfficeVer As String

        RegistryKeyString = "\Excel.Application\CurVer"
        CurVerRegistryKey = Registry.ClassesRoot.OpenSubKey(RegistryKeyString, False)

        If Not CurVerRegistryKey Is Nothing Then
            RegistryString = CurVerRegistryKey.GetValue(String.Empty)
            OfficeVer = RegistryString.Substring(RegistryString.LastIndexOf(".") + 1)


        End If


    End Sub

    ''' <summary>
    ''' Win32 call used by New to classify the Word executable; the result is written into the ByRef
    ''' BinaryType argument.
    ''' </summary>
    Private Declare Function GetBinaryType Lib "kernel32.dll" Alias "GetBinaryType" (ByVal lpAppName As String, ByRef lpBinaryType As BinaryType) As Integer

    ''' <summary>
    ''' A collection of possible Windows binaries.
    ''' </summary>
    ''' <remarks>Actual definitions are in winbase.h, which is part of the 
    ''' Windows Platform SDK.</remarks>
    Public Enum BinaryType As Integer

        ''' <summary>A 32-bit Windows-based application</summary>
        SCS_32BIT_BINARY = 0
        ''' <summary>A 64-bit Windows-based application</summary>
        SCS_64BIT_BINARY = 6
        ''' <summary>An MS-DOS - based application</summary>
        SCS_DOS_BINARY = 1
        ''' <summary>A 16-bit OS/2-based application</summary>
        SCS_OS216_BINARY = 5
        ''' <summary>A PIF file that executes an MS-DOS - based application</summary>
        SCS_PIF_BINARY = 3
        ''' <summary>A POSIX - based application</summary>
        SCS_POSIX_BINARY = 4
        ''' <summary>A 16-bit Windows-based application</summary>
        SCS_WOW_BINARY = 2
    End Enum

    ''' <summary>
    ''' The order of detection matters: the first folder match returns at once, so the registry and
    ''' Word checks run only when no folder matched.
    ''' </summary>
    Public Sub New()
        Dim sProgFiles() As String
        Dim Path As String
        Dim Reg32, Reg64 As Boolean

        ' **************** MULTIPLE OFFICE VERSIONS NOT SUPPORTED YET, WHEN MULTIPLE OFFICE VERSIONS ARE INSTALLED IT WILL RETURN THE FIRST FOUND **********************

        Is64BitOffice = TriState.UseDefault

        ' One slot on a 32-bit OS; two on a 64-bit OS, so the native Program Files folder is
        ' searched before the x86 one.
        ReDim sProgFiles(If(Environment.Is64BitOperatingSystem, 1, 0))
        sProgFiles(0) = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)
        If Environment.Is64BitOperatingSystem Then
            sProgFiles(1) = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86)
        Else
            ' A 32-bit OS can only run 32-bit Office, so the bitness is already known here.
            Is64BitOffice = TriState.False
        End If

        For Each sProgFile As String In sProgFiles

            ' Versions 16 down to 10 are tried before the higher numbers, so with several installs
            ' in one folder the first in this order is reported.
            For Each ver As Integer In {16, 15, 14, 13, 12, 11, 10, 17, 18, 19, 20}
                Path = sProgFile & "\Microsoft Office\Office" & ver
                If System.IO.Directory.Exists(Path) Then
                    Dim sFiles() As String = System.IO.Directory.GetFiles(Path, "*.exe")

                    ' Length is used as a Boolean, so an empty folder is skipped.
                    If Not sFiles Is Nothing AndAlso sFiles.Length Then

                        For Each File As String In sFiles
                            Select Case System.IO.Path.GetFileNameWithoutExtension(File).ToUpper()
                                Case "MSACCESS", "POWERPNT", "EXCEL", "WINWORD"
                                    ' Bitness is inferred from the folder only on a 64-bit OS; on
                                    ' a 32-bit OS it was already set to False.
                                    If sProgFiles.Length = 2 Then
                                        ' On a 64 bit operating system, assume that
                                        ' if Office was installed in the "Program Files (x86)" directory it
                                        ' is a 32-bit version of Office, otherwise a 64-bit version
                                        If Is64BitOffice = TriState.UseDefault AndAlso sProgFile = sProgFiles(1) Then
                                            Is64BitOffice = TriState.False
                                        Else
                                            Is64BitOffice = TriState.True
                                        End If
                                    End If

                                    OfficeVerMajor = ver
                                    OfficeApplicationPath = File
                                    ' Leaving here keeps the registry and Word fallbacks below
                                    ' from overwriting the result.
                                    Exit Sub

                            End Select
                        Next

                    End If
                End If
            Next

        Next


        ' Fallback when no folder matched: an Office key only under WOW6432Node sets 32-bit, and
        ' one only under the native key sets 64-bit; with both or neither the value is left as it
        ' was.
        Reg32 = IsLocalMachineSubKey("Software\WOW6432Node\Microsoft\Office")
        Reg64 = IsLocalMachineSubKey("Software\Microsoft\Office")

        If Reg32 AndAlso Not Reg64 Then
            Is64BitOffice = TriState.False
        ElseIf Reg64 AndAlso Not Reg32 Then
            Is64BitOffice = TriState.True
        End If
        Dim oWordApp As Object = Nothing
        Dim bWASStarted As Boolean
        Dim WordVer As String
        Dim WordPath As String
        Dim iType As BinaryType

        'Continue trying to find Office
        Try
            ' GetObject attaches to a running Word; the exception raised when none is running is
            ' swallowed so the next step can start one.
            oWordApp = GetObject(, "Word.Application")
        Catch

        End Try

        If oWordApp Is Nothing Then
            Try
                oWordApp = CreateObject("Word.Application")
                ' Records that Word was started here, so only that instance is quit below; a Word
                ' the user already had open keeps running.
                bWASStarted = True
            Catch

            End Try
        End If

        If Not oWordApp Is Nothing Then
            ' Late-bound calls on Object; WordPath names WinWord.exe in Word's own folder so
            ' GetBinaryType can inspect it.
            WordVer = oWordApp.Version
            WordPath = oWordApp.Path() & "\WinWord.exe"
            If bWASStarted Then oWordApp.Quit(False)
            oWordApp = Nothing


            'Determine if the office directory contains 64-bit binaries.
            If Is64BitOffice = TriState.UseDefault Then
                GetBinaryType(WordPath, iType)
                If iType = BinaryType.SCS_32BIT_BINARY Then
                    Is64BitOffice = TriState.False
                End If
                If iType = BinaryType.SCS_64BIT_BINARY Then
                    Is64BitOffice = TriState.True
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Tests whether an HKLM key exists by opening it read-only and closing it right away.
    ''' </summary>
    Private Function IsLocalMachineSubKey(ByVal SubKey As String) As Boolean
        Dim RegKey As Microsoft.Win32.RegistryKey
        RegKey = My.Computer.Registry.LocalMachine.OpenSubKey(SubKey, False)

        If Not RegKey Is Nothing Then
            RegKey.Close()
            Return True
        Else
            Return False
        End If
    End Function

    Friend Function GetOfficeVersion() As String

        ' A major number of 0 means the folder scan found nothing, giving an empty string;
        ' otherwise 12, for example, becomes "12.0" and then "2007".
        GetOfficeVersion = If(OfficeVerMajor = 0, "", OfficeVerFix(VersionKey))


    End Function

    Private Function OfficeVerFix(ByVal Ver As String) As String
        Dim sVer As String

        Try
            ' Option Compare Text makes these matches case-insensitive; unlisted versions such as
            ' "16.0" are returned unchanged.
            Select Case Ver
                Case "7.0", "Office7"
                    sVer = "95"
                Case "8.0", "Office8"
                    sVer = "97"
                Case "9.0", "Office9"
                    sVer = "2000"
                Case "10.0", "Office10"
                    sVer = "XP"
                Case "11.0", "Office11"
                    sVer = "2003"
                Case "12.0", "Office12"
                    sVer = "2007"
                Case "14.0", "Office14"
                    sVer = "2010"
                Case "15.0", "Office15"
                    sVer = "2013"
                Case Else
                    sVer = Ver
            End Select
        Catch ex As System.Exception


            ' Stop breaks into the debugger when ErrMsg returns True; either way an empty string
            ' is returned.
            If ErrMsg(ex) Then Stop

            sVer = ""

        End Try

        Return sVer
    End Function

    ''' <summary>
    ''' Returns False for every name, so callers that reach it report the component as missing.
    ''' </summary>
    Private Function AssemblyLoad(ByVal sAssemblyName As String) As Boolean
        Return False
    End Function


    Public Function ExtensibilityInstalled() As Boolean
        Dim sExtensibilityContent As String
        Dim sExtensibilityOfficeContent As String

        Try
            ' {0} is filled with an empty string or " (x86)" to test both Program Files roots.
            sExtensibilityContent = "C:\Program Files{0}\Common Files\Microsoft Shared\MSEnv\PublicAssemblies\Extensibility.dll"
            sExtensibilityOfficeContent = "C:\Program Files (x86)\Microsoft Visual Studio {0}\Visual Studio Tools for Office\PIA\Common\Extensibility.dll"
            Dim x86 As String = " (x86)"

            If File.Exists(String.Format(sExtensibilityContent, "")) Then
                Return True

            ElseIf File.Exists(String.Format(sExtensibilityContent, x86)) Then
                Return True

            Else
                ' Tries Visual Studio folder versions 8.0 to 15.0; Format(i, "0.0") turns 8 into
                ' "8.0".
                For i As Integer = 8 To 15
                    If File.Exists(String.Format(sExtensibilityOfficeContent, Format(i, "0.0"))) Then
                        Return True
                    End If

                Next i

                Return AssemblyLoad("Extensibility")
            End If


        Catch ex As System.Exception


            If ErrMsg(ex) Then Stop
            Return False

        End Try

        Return False

    End Function



    ''' <summary>
    ''' Cache for InGAC, built on first use and kept for the life of the instance.
    ''' </summary>
    Dim _GACFolders As List(Of String)

    Private Function GetGACFolders() As List(Of String)
        Dim sPath As String
        Dim GACFolder As List(Of String)
        Dim SubDirs() As String
        Dim SubDir As String
        'C:\Windows\assembly

        sPath = Environment.ExpandEnvironmentVariables("%systemroot%") & "\assembly\"
        GACFolder = New List(Of String)
        Try
            ' A missing or unreadable assembly folder throws; that is treated as no matches.
            SubDirs = IO.Directory.GetDirectories(sPath, "GAC*")
        Catch ex As Exception
            SubDirs = Nothing
        End Try

        If Not SubDirs Is Nothing AndAlso SubDirs.Length Then
            GACFolder.AddRange(SubDirs)

        End If

        Try
            SubDirs = IO.Directory.GetDirectories(sPath, "NativeImages*")
        Catch ex As Exception
            SubDirs = Nothing
        End Try

        ' NativeImages folders are added only if the GAC pattern has not already listed them.
        If Not SubDirs Is Nothing AndAlso SubDirs.Length Then
            For Each SubDir In SubDirs
                If Not GACFolder.Contains(SubDir) Then
                    GACFolder.Add(SubDir)
                End If
            Next
        End If

        ' Appended names use sPath's trailing backslash, giving the same form as the paths
        ' GetDirectories returned, so Contains skips folders already listed.
        SubDirs = New String() {"GAC", "GAC_32", "GAC_64", "GAC_MSIL", "NativeImages_v2.0.50727_32", "NativeImages_v2.0.50727_64", "NativeImages_v4.0.30319_32", "NativeImages_v4.0.30319_64"}
        For Each SubDir In SubDirs
            SubDir = sPath & SubDir
            If IO.Directory.Exists(SubDir) AndAlso Not GACFolder.Contains(SubDir) Then
                GACFolder.Add(SubDir)
            End If
        Next

        Return GACFolder

    End Function

    ''' <summary>
    ''' Looks for a subfolder named after the assembly in each cached GAC folder; the list is built
    ''' on the first call.
    ''' </summary>
    Private Function InGAC(ByVal sApp As String) As Boolean

        If _GACFolders Is Nothing Then
            _GACFolders = GetGACFolders()
        End If


        For Each sPath As String In _GACFolders
            If IO.Directory.Exists(sPath & "\" & sApp) Then
                Return True
            End If
        Next

        Return False

    End Function

    ''' <summary>
    ''' True when Microsoft.Vbe.Interop has a GAC folder; otherwise the result comes from
    ''' AssemblyLoad, which returns False.
    ''' </summary>
    Public Function VBEInstalled() As Boolean
        If InGAC("Microsoft.Vbe.Interop") Then
            Return True
        Else
            Return AssemblyLoad("Microsoft.Vbe.Interop")
        End If

    End Function

    ''' <summary>
    ''' True when the office assembly has a GAC folder; otherwise the result falls to AssemblyLoad,
    ''' which returns False.
    ''' </summary>
    Public Function PIAInstalled() As Boolean
        If InGAC("office") Then
            Return True
        Else
            Return AssemblyLoad("office")
        End If

    End Function

End Class
