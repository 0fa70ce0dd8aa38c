Imports System.Runtime.InteropServices

#Region "VBAColor"
<ClassInterface(ClassInterfaceType.AutoDual)> _
<GuidAttribute("AAA00961-7605-8392-AAAA-000000000023")> _
<ComVisible(True)> _
Public Class VBAColor
End Class
#End Region

''' <summary>
''' The encodings VBAText names; each member's value is its own code page, so any other number can
''' stand for a Windows code page.
''' </summary>
Public Enum VBATextEncoding
    _UTF16 = 1200
    _UTF32 = 12000
    _UTF7 = 65000
    _UTF8 = 65001
    _ASCII = 20127
End Enum

''' <summary>
''' The numbers of System.Windows.Forms.TextDataFormat.
''' </summary>
Public Enum VBATextDataFormat
    Text = 0
    UnicodeText = 1
    Rtf = 2
    Html = 3
    CommaSeparatedValue = 4
End Enum
