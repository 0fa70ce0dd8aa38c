' Exposes COM-visible helper objects so Office macro code can reach .NET clipboard, text, screen,
' directory and file functions. GARVEDOR is the entry object: each of its read-only properties
' creates one helper on first read and returns that same cached instance afterwards. Nearly every
' public member wraps its work in Try/Catch. It passes any exception to _ErrMsg.ErrMsg, breaks
' into the debugger when that call returns True, and then returns a fallback value (Nothing, 0,
' "", False or "#Error#") instead of letting the exception reach the COM caller. Option Compare
' Text makes the Like patterns in the URL conversion case-insensitive.
Option Compare Text
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Security.Cryptography

#Region "GARVEDOR"
<ClassInterface(ClassInterfaceType.AutoDual)> _
<GuidAttribute("AAA00961-7605-8392-AAAA-000000000021")> _
<ComVisible(True)> <TypeLibType(TypeLibTypeFlags.FCanCreate Or TypeLibTypeFlags.FOleAutomation)> _
Public Class GARVEDOR
    ''' <summary>
    ''' Unlike the other members, this one always throws, so the COM caller receives a real error;
    ''' the debugger break happens first only when _ErrMsg.DebugInVisualStudio returns True.
    ''' </summary>
    Public Sub RaiseDotNetError()
        If _ErrMsg.DebugInVisualStudio() Then Debugger.Break()
        Throw New ApplicationException()
    End Sub
    Public ReadOnly Property Text() As VBAText
        Get
            Try
                ' Lazy creation: the first read builds the VBAText and later reads return the
                ' cached mText. Clipboard, Color, Screen, Directory and File follow the same
                ' pattern.
                If mText Is Nothing Then mText = New VBAText
                Text = mText
            Catch ex As Exception : If _ErrMsg.ErrMsg(ex) Then Debugger.Break()
                ' If construction throws, the property returns Nothing and mText stays Nothing, so
                ' the next read tries to construct it again.
                Text = Nothing
            End Try
        End Get
    End Property
    Private mText As VBAText

    Public ReadOnly Property Clipboard() As VBAClipboard
        Get
            Try
                ' Cached per GARVEDOR instance, so two GARVEDOR objects hold separate VBAClipboard
                ' helpers.
                If mClipboard Is Nothing Then mClipboard = New VBAClipboard
                Clipboard = mClipboard
            Catch ex As Exception : If _ErrMsg.ErrMsg(ex) Then Debugger.Break()
                Clipboard = Nothing
            End Try
        End Get
    End Property
    Private mClipboard As VBAClipboard

    Public ReadOnly Property Color() As VBAColor
        Get
            Try
                If mColor Is Nothing Then mColor = New VBAColor
                Color = mColor
            Catch ex As Exception : If _ErrMsg.ErrMsg(ex) Then Debugger.Break()
                Color = Nothing
            End Try
        End Get
    End Property
    Private mColor As VBAColor

    Public ReadOnly Property Screen() As VBAScreen
        Get
            Try
                If mScreen Is Nothing Then mScreen = New VBAScreen
                Screen = mScreen
            Catch ex As Exception : If _ErrMsg.ErrMsg(ex) Then Debugger.Break()
                Screen = Nothing
            End Try
        End Get
    End Property
    Private mScreen As VBAScreen

    Public ReadOnly Property Directory() As VBADirectory
        Get
            Try
                If mDirectory Is Nothing Then mDirectory = New VBADirectory
                Directory = mDirectory
            Catch ex As Exception : If _ErrMsg.ErrMsg(ex) Then Debugger.Break()
                Directory = Nothing
            End Try
        End Get
    End Property
    Private mDirectory As VBADirectory

    Public ReadOnly Property File() As VBAFile
        Get
            Try
                ' Once created, the same VBAFile is returned on every later read of File.
                If mFile Is Nothing Then mFile = New VBAFile
                File = mFile
            Catch ex As Exception : If _ErrMsg.ErrMsg(ex) Then Debugger.Break()
                File = Nothing
            End Try
        End Get
    End Property
    Private mFile As VBAFile

#Region "Extra"
    Public Sub About()
        Try
            ' MsgBox is modal, so the caller waits until the user closes the box.
            MsgBox("This Application is by:" & vbCrLf & "ObbeTro")
        Catch ex As Exception : If _ErrMsg.ErrMsg(ex) Then Debugger.Break()
        End Try
    End Sub
    Public Function Version() As String
        Try
            Version = My.Application.Info.Version.ToString
        Catch ex As Exception : If _ErrMsg.ErrMsg(ex) Then Debugger.Break()
            Version = Nothing
        End Try
    End Function
    Public Sub ErrorMessage(ByVal sMsg As String)
        Try
            ' Forwards the caller's text to _ErrMsg.ErrMsg with the fixed arguments False, "" and
            ' False, and discards the result.
            _ErrMsg.ErrMsg(sMsg, False, "", False)
        Catch ex As Exception : If _ErrMsg.ErrMsg(ex) Then Debugger.Break()
        End Try
    End Sub
#End Region

End Class
#End Region


#Region "VBAScreen"
<ClassInterface(ClassInterfaceType.AutoDual)> _
<GuidAttribute("AAA00961-7605-8392-AAAA-000000000027")> _
<ComVisible(True)> _
Public Class VBAScreen
    Public Function CM() As Integer
        Try
            ' Returns the constant 567; nothing is measured.
            CM = 567
        Catch ex As Exception : If _ErrMsg.ErrMsg(ex) Then Debugger.Break()
            CM = 0
        End Try
    End Function
    Public Function TwipsPerPixelX() As Single
        Try
            ' A fixed 15 regardless of the actual display; TwipsPerPixelY returns the same
            ' constant.
            TwipsPerPixelX = 15
        Catch ex As Exception : If _ErrMsg.ErrMsg(ex) Then Debugger.Break()
            TwipsPerPixelX = 0
        End Try
    End Function
    Public Function TwipsPerPixelY() As Single
        Try
            TwipsPerPixelY = 15
        Catch ex As Exception : If _ErrMsg.ErrMsg(ex) Then Debugger.Break()
            TwipsPerPixelY = 0
        End Try
    End Function
    Public Function Width() As Integer
        Try
            ' Uses the primary screen's working area, which leaves out the taskbar and docked
            ' toolbars, so it can be smaller than the full screen bounds.
            Width = My.Computer.Screen.WorkingArea.Width
        Catch ex As Exception : If _ErrMsg.ErrMsg(ex) Then Debugger.Break()
            Width = 0
        End Try
    End Function
    Public Function Height() As Integer
        Try
            Height = My.Computer.Screen.WorkingArea.Height
        Catch ex As Exception : If _ErrMsg.ErrMsg(ex) Then Debugger.Break()
            Height = 0
        End Try
    End Function
End Class
#End Region

#Region "VBAClipboard"
''' <summary>
''' The security attributes demand unmanaged-code permission from callers of this class.
''' </summary>
<System.Security.SecuritySafeCritical()> _
<System.Security.Permissions.SecurityPermissionAttribute(System.Security.Permissions.SecurityAction.Demand, Flags:= _
    System.Security.Permissions.SecurityPermissionFlag.UnmanagedCode)> _
<ClassInterface(ClassInterfaceType.AutoDual)> _
<GuidAttribute("AAA00961-7605-8392-AAAA-000000000022")> _
<ComVisible(True)> _
Public Class VBAClipboard

    Public Sub Ascii2Unicode()
        Try
            Dim Str As String = System.Windows.Forms.Clipboard.GetText(System.Windows.Forms.TextDataFormat.Text)
            ' Takes the ASCII bytes of the text (non-ASCII characters become '?') and decodes them
            ' as UTF-16, so each pair of bytes becomes one character. For example, "AB" (bytes 41
            ' 42) becomes the single character U+4241.
            Dim Stru As String = System.Text.Encoding.Unicode.GetString(System.Text.Encoding.ASCII.GetBytes(Str))
            System.Windows.Forms.Clipboard.Clear()
            System.Windows.Forms.Clipboard.SetText(Stru, System.Windows.Forms.TextDataFormat.UnicodeText)
        Catch ex As Exception : If _ErrMsg.ErrMsg(ex) Then Debugger.Break()
        End Try
    End Sub
    Public Sub Unicode2Ascii()
        Try
            Dim Str As String = System.Windows.Forms.Clipboard.GetText(System.Windows.Forms.TextDataFormat.UnicodeText)
            ' Reverses the idea: each character becomes two little-endian UTF-16 bytes, and each
            ' byte is read back as ASCII. For example, "A" (41 00) becomes "A" followed by a NUL
            ' character, and bytes above 127 become '?'.
            Dim Stra As String = System.Text.Encoding.ASCII.GetString(System.Text.Encoding.Unicode.GetBytes(Str))
            System.Windows.Forms.Clipboard.Clear()
            System.Windows.Forms.Clipboard.SetText(Stra, System.Windows.Forms.TextDataFormat.Text)
        Catch ex As Exception : If _ErrMsg.ErrMsg(ex) Then Debugger.Break()
        End Try
    End Sub
    Public Sub Clear()
        Try
            My.Computer.Clipboard.Clear()
        Catch ex As Exception : If _ErrMsg.ErrMsg(ex) Then Debugger.Break()
        End Try
    End Sub
    Public Function GetText(Optional ByVal TextDataFormat As VBATextDataFormat = VBATextDataFormat.Text) As String
        Try
            ' The VBATextDataFormat value is converted implicitly, by its number, to the Windows
            ' Forms TextDataFormat. Clipboard.GetText gives "" when no text in that format is
            ' present.
            GetText = System.Windows.Forms.Clipboard.GetText(TextDataFormat)
        Catch ex As Exception : If _ErrMsg.ErrMsg(ex) Then Debugger.Break()
            GetText = ""
        End Try
    End Function
    Public Sub SetText(ByVal sText As String, Optional TextDataFormat As VBATextDataFormat = VBATextDataFormat.Text)
        Try
            ' Clipboard.SetText throws for a null or empty string, so that case is reported and
            ' the clipboard is left unchanged.
            System.Windows.Forms.Clipboard.SetText(sText, TextDataFormat)
        Catch ex As Exception : If _ErrMsg.ErrMsg(ex) Then Debugger.Break()
        End Try
    End Sub
End Class
#End Region

#Region "VBAText"
<ClassInterface(ClassInterfaceType.AutoDual)> _
<GuidAttribute("AAA00961-7605-8392-AAAA-000000000031")> _
<ComVisible(True)> _
Public Class VBAText
    ''' <summary>
    ''' Flag values for user32 DrawText; GetTextHeight combines only a few of them. DT_TOP and
    ''' DT_LEFT are both zero, so Or-ing them in changes nothing.
    ''' </summary>
    Private Enum DrawTextFormatFlags As Integer
        DT_TOP = &H0
        DT_LEFT = &H0
        DT_CENTER = &H1
        DT_RIGHT = &H2
        DT_VCENTER = &H4
        DT_BOTTOM = &H8
        DT_WORDBREAK = &H10
        DT_SINGLELINE = &H20
        DT_EXPANDTABS = &H40
        DT_TABSTOP = &H80
        DT_NOCLIP = &H100
        DT_EXTERNALLEADING = &H200
        DT_CALCRECT = &H400
        DT_NOPREFIX = &H800
        DT_INTERNAL = &H1000
        DT_EDITCONTROL = &H2000
        DT_PATH_ELLIPSIS = &H4000
        DT_END_ELLIPSIS = &H8000
        DT_MODIFYSTRING = &H10000
        DT_RTLREADING = &H20000
        DT_WORD_ELLIPSIS = &H40000
    End Enum
    ''' <summary>
    ''' lpRect is passed ByRef so that, with DT_CALCRECT, DrawText can write the measured rectangle
    ''' back into the caller's variable.
    ''' </summary>
    Private Declare Auto Function DrawText Lib "user32.dll" ( _
          ByVal hdc As IntPtr, _
          <MarshalAs(UnmanagedType.LPTStr)> ByVal lpString As String, _
          ByVal nCount As Integer, _
          ByRef lpRect As Rectangle, _
          ByVal uFormat As Integer) As Integer
    Public Function TrimAny(ByVal Str As String, ByVal Chars As String) As String
        Try
            ' Strips the given characters from both ends only, e.g. TrimAny("--ab-c--", "-") gives
            ' "ab-c". An empty Chars makes String.Trim remove whitespace instead, and a Nothing
            ' Str yields "".
            TrimAny = Str.Trim(Chars.ToCharArray)
        Catch ex As Exception : If _ErrMsg.ErrMsg(ex) Then Debugger.Break()
            TrimAny = ""
        End Try
    End Function
    ''' <summary>
    ''' Maps VBATextEncoding members to the built-in encodings; any other number is passed to
    ''' Encoding.GetEncoding as a Windows code page. Unknown numbers throw there and produce
    ''' Nothing.
    ''' </summary>
    Private Function GetEncoding(ByVal nEncoding As Integer) As System.Text.Encoding
        Try
            Select Case nEncoding
                Case VBATextEncoding._UTF16
                    GetEncoding = System.Text.Encoding.Unicode
                Case VBATextEncoding._UTF32
                    GetEncoding = System.Text.Encoding.UTF32
                Case VBATextEncoding._UTF7
                    GetEncoding = System.Text.Encoding.UTF7
                Case VBATextEncoding._UTF8
                    GetEncoding = System.Text.Encoding.UTF8
                Case VBATextEncoding._ASCII
                    GetEncoding = System.Text.Encoding.ASCII
                Case Else
                    GetEncoding = System.Text.Encoding.GetEncoding(nEncoding)
            End Select
        Catch ex As Exception : If _ErrMsg.ErrMsg(ex) Then Debugger.Break()
            GetEncoding = Nothing
        End Try
    End Function
    Public Function EncodingConvert(ByVal sText As String, ByVal nFormEncoding As VBATextEncoding, ByVal nToEncoding As VBATextEncoding) As String
        ' http://support.microsoft.com/kb/322426/he
        Try
            ' The enum values travel as plain integers, so enum members and raw code pages share
            ' one conversion path.
            EncodingConvert = EncodingConvertByCodePage(sText, nFormEncoding, nToEncoding)
        Catch ex As Exception : If _ErrMsg.ErrMsg(ex) Then Debugger.Break()
            EncodingConvert = "#Error#"
        End Try
    End Function
    Public Function EncodingConvertByCodePage(ByVal sText As String, ByVal nFormCodePage As Integer, ByVal nToCodePage As Integer) As String
        Try
            Dim efrom As System.Text.Encoding = GetEncoding(nFormCodePage)
            Dim eto As System.Text.Encoding = GetEncoding(nToCodePage)
            ' Encodes with the source encoding, converts the bytes, then decodes them with the
            ' target. Characters the target cannot hold come back replaced, e.g. as '?' for ASCII.
            ' If GetEncoding returned Nothing, the failure is reported once there and again here,
            ' and "#Error#" is returned.
            Dim bytes() As Byte = System.Text.Encoding.Convert(efrom, eto, efrom.GetBytes(sText))
            EncodingConvertByCodePage = eto.GetString(bytes)
        Catch ex As Exception : If _ErrMsg.ErrMsg(ex) Then Debugger.Break()
            EncodingConvertByCodePage = "#Error#"
        End Try
    End Function
    Public Function GetTextHeight(ByVal sText As String, ByVal fon As Font, Optional Width As Integer = 300, Optional RTL As Boolean = True) As Integer
        Try
            ' A Static local in an instance method lives as long as this VBAText, so one hidden
            ' PictureBox is reused across calls only to obtain a Graphics.
            Static tb As New PictureBox
            Dim g As Graphics = tb.CreateGraphics()
            Dim rc As Rectangle

            ' rc starts at 0,0 with zero height; widths above 10 lose 6 pixels, so the default 300
            ' is measured as 294, while widths of 10 or less are used as given.
            rc.Width = Width
            If rc.Width > 10 Then rc.Width -= 6

            Dim DrawTextFormatFlag As DrawTextFormatFlags
            DrawTextFormatFlag = DrawTextFormatFlags.DT_WORDBREAK 'Wrap lines
            DrawTextFormatFlag = DrawTextFormatFlag Or DrawTextFormatFlags.DT_WORD_ELLIPSIS 'Trim text
            ' With DT_CALCRECT, DrawText draws nothing; it only extends rc.Bottom to fit the
            ' wrapped lines.
            DrawTextFormatFlag = DrawTextFormatFlag Or DrawTextFormatFlags.DT_CALCRECT 'Return the rectangle size
            DrawTextFormatFlag = DrawTextFormatFlag And (Not DrawTextFormatFlags.DT_SINGLELINE)
            ' RTL, which defaults to True, adds right alignment and right-to-left reading order;
            ' otherwise DT_TOP, being zero, leaves left alignment in effect.
            If RTL Then
                DrawTextFormatFlag = DrawTextFormatFlag Or DrawTextFormatFlags.DT_RIGHT
                DrawTextFormatFlag = DrawTextFormatFlag Or DrawTextFormatFlags.DT_RTLREADING
            Else
                DrawTextFormatFlag = DrawTextFormatFlag Or DrawTextFormatFlags.DT_TOP
                DrawTextFormatFlag = DrawTextFormatFlag And (Not DrawTextFormatFlags.DT_RTLREADING)
            End If
            ' A count of -1 makes DrawText read up to a terminating null, hence the appended
            ' vbNullChar. The HDC is released before the Graphics is disposed.
            DrawText(g.GetHdc(), sText & vbNullChar, -1, rc, DrawTextFormatFlag)
            g.ReleaseHdc()
            g.Dispose()

            ' Because Top stays 0, this is the measured height itself; for example, three wrapped
            ' lines of 16 pixels give 48.
            GetTextHeight = (rc.Bottom - rc.Top)
        Catch ex As Exception : If _ErrMsg.ErrMsg(ex) Then Debugger.Break()
            GetTextHeight = 0
        End Try
    End Function
    Public Function Md5Hash(ByVal input As String) As String
        Try
            ' Create a new instance of the MD5CryptoServiceProvider object.
            Dim md5Hasher As MD5 = MD5.Create()

            ' Convert the input string to a byte array and compute the hash.
            Dim data() As Byte = md5Hasher.ComputeHash(System.Text.Encoding.Default.GetBytes(input))

            ' Create a new Stringbuilder to collect the bytes
            ' and create a string.
            Dim sBuilder As New System.Text.StringBuilder()

            ' Loop through each byte of the hashed data 
            ' and format each one as a hexadecimal string.
            Dim i As Integer
            For i = 0 To data.Length - 1
                ' "x2" pads each byte to two lowercase hex digits, e.g. 10 becomes "0a", so the 16
                ' hash bytes always give 32 characters.
                sBuilder.Append(data(i).ToString("x2"))
            Next i

            ' Return the hexadecimal string.
            Md5Hash = sBuilder.ToString()
        Catch ex As Exception : If _ErrMsg.ErrMsg(ex) Then Debugger.Break()
            Md5Hash = ""
        End Try
    End Function
End Class
#End Region

#Region "VBADirectory"
<ClassInterface(ClassInterfaceType.AutoDual)> _
<GuidAttribute("AAA00961-7605-8392-AAAA-000000000025")> _
<ComVisible(True)> _
<Description("System.IO.Directory for VBA")> _
Public Class VBADirectory
    Public Sub Delete(ByVal sPath As String)
        Try
            ' Deletes recursively, contents included, and does nothing when the folder is missing.
            If IO.Directory.Exists(sPath) Then IO.Directory.Delete(sPath, True)
        Catch ex As Exception : If _ErrMsg.ErrMsg(ex) Then Debugger.Break()
        End Try
    End Sub
    Public Function Exists(ByVal sPath As String) As Boolean
        Try
            Exists = IO.Directory.Exists(sPath)
        Catch ex As Exception : If _ErrMsg.ErrMsg(ex) Then Debugger.Break()
            Exists = False
        End Try
    End Function
    Public Sub CreateDirectory(ByVal sNewPath As String)
        Try
            ' Otherwise walks the prefixes of the path split on backslashes: "C:\a\b" gives "C:",
            ' "C:\a" and "C:\a\b".
            If IO.Directory.Exists(sNewPath) Then Exit Sub
            Dim saFolder() As String = Split(sNewPath, "\")
            Dim I As Integer, S As Integer, sPath As String
            For I = 0 To UBound(saFolder)
                sPath = ""
                For S = 0 To I
                    ' The separator is added only after something is collected, so empty leading
                    ' segments leave sPath empty rather than starting it with "\".
                    If sPath <> "" Then sPath &= "\"
                    sPath &= saFolder(S)
                Next
                ' Whenever a prefix is missing, the whole target path is created;
                ' IO.Directory.CreateDirectory builds every missing level itself.
                If Not IO.Directory.Exists(sPath) Then IO.Directory.CreateDirectory(sNewPath)
            Next
        Catch ex As Exception : If _ErrMsg.ErrMsg(ex) Then Debugger.Break()
        End Try
    End Sub
    Public Sub Move(ByVal sPath As String, ByVal sNewPath As String)
        Try
            ' Does nothing if the source folder is missing; IO.Directory.Move throws when the
            ' destination already exists, and that error is reported.
            If IO.Directory.Exists(sPath) Then IO.Directory.Move(sPath, sNewPath)
        Catch ex As Exception : If _ErrMsg.ErrMsg(ex) Then Debugger.Break()
        End Try
    End Sub
End Class
#End Region

#Region "VBAFile"
<ClassInterface(ClassInterfaceType.AutoDual)> _
<GuidAttribute("AAA00961-7605-8392-AAAA-000000000026")> _
<ComVisible(True)> _
<Description("System.IO.File for VBA")> _
Public Class VBAFile
#Region "File"
    Friend Shared Function _GetLocalPathFromUrl(ByVal Url As String) As String
        Try
            If String.IsNullOrEmpty(Url) Then Return ""
            If Not Url.ToLower.StartsWith("file:/") Then Return Url
            If Url Like "file://localhost/*" Then Return Url.Substring("file://localhost/".Length).TrimStart("/"c).Replace("/", "\")
            If Url Like "file://[!/]*" AndAlso Not Url Like "file://?:*" Then Return "\\" & Url.Substring("file://".Length).Replace("/", "\")
            Return Url.Substring("file:".Length).TrimStart("/"c).Replace("/", "\")
        Catch ex As Exception : If _ErrMsg.ErrMsg(ex) Then Debugger.Break()
            Return ""
        End Try
    End Function
    Public Function GetLocalPathFromUrl(ByVal Url As String) As String
        Try
            GetLocalPathFromUrl = _GetLocalPathFromUrl(Url)
        Catch ex As Exception : If _ErrMsg.ErrMsg(ex) Then Debugger.Break()
            GetLocalPathFromUrl = ""
        End Try
    End Function
    ''' <summary>
    ''' Returns silently if the source is missing. VBADirectory.CreateDirectory catches its own
    ''' errors, so a failure building the target folder is reported but the copy is still attempted,
    ''' overwriting any existing file.
    ''' </summary>
    Public Sub Copy(ByVal OldFileFullName As String, ByVal NewFileFullName As String)
        Try
            If Not IO.File.Exists(OldFileFullName) Then Exit Sub
            Dim b As New VBADirectory() : b.CreateDirectory(IO.Path.GetDirectoryName(NewFileFullName))
            IO.File.Copy(OldFileFullName, NewFileFullName, True)
        Catch ex As Exception : If _ErrMsg.ErrMsg(ex) Then Debugger.Break()
        End Try
    End Sub
    Public Sub Delete(ByVal sPath As String)
        Try
            If IO.File.Exists(sPath) Then IO.File.Delete(sPath)
        Catch ex As Exception : If _ErrMsg.ErrMsg(ex) Then Debugger.Break()
        End Try
    End Sub
    Public Function Exists(ByVal sPath As String) As Boolean
        Try
            ' Also True for folders. The non-short-circuit Or always runs both checks.
            Exists = IO.File.Exists(sPath) Or IO.Directory.Exists(sPath)
        Catch ex As Exception : If _ErrMsg.ErrMsg(ex) Then Debugger.Break()
            Exists = False
        End Try
    End Function
    Public Sub Create(ByVal sNewPath As String)
        Try
            ' File.Create returns an open stream and truncates an existing file; closing it at
            ' once leaves an empty file with no handle held.
            IO.File.Create(sNewPath).Close()
        Catch ex As Exception : If _ErrMsg.ErrMsg(ex) Then Debugger.Break()
        End Try
    End Sub
    Public Sub Move(ByVal sPath As String, ByVal sNewPath As String)
        Try
            If IO.File.Exists(sPath) Then
                ' The existing destination is deleted first because File.Move throws when the
                ' target exists. The old target is therefore gone even if the move then fails.
                Delete(sNewPath)
                IO.File.Move(sPath, sNewPath)
            End If
        Catch ex As Exception : If _ErrMsg.ErrMsg(ex) Then Debugger.Break()
        End Try
    End Sub
    Public Sub Shell(ByVal PathName As String)
        Try
            ' Opens PathName with its associated program through url.dll's FileProtocolHandler.
            ' The path is appended unquoted, and Shell returns without waiting for that program.
            Interaction.Shell("rundll32.exe url.dll,FileProtocolHandler " & PathName, AppWinStyle.MaximizedFocus)
        Catch ex As Exception : If _ErrMsg.ErrMsg(ex) Then Debugger.Break()
        End Try
    End Sub
    Public Shared Sub _Shell(ByVal PathName As String)
        Try
            ' Same launch as Shell, but Shared so it can be called without a VBAFile instance.
            Interaction.Shell("rundll32.exe url.dll,FileProtocolHandler " & PathName, AppWinStyle.MaximizedFocus)
        Catch ex As Exception : If _ErrMsg.ErrMsg(ex) Then Debugger.Break()
        End Try
    End Sub
#End Region

End Class
#End Region
