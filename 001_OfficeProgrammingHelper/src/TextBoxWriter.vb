Imports System.IO
Imports System.Text

''' <summary>
''' A TextWriter that appends what is written to a text box, so that Console output shows on the
''' Output page.
''' </summary>
Public Class TextBoxWriter
    Inherits TextWriter

    Private ReadOnly _TextBox As TextBox

    Public Sub New(ByVal vTextBox As TextBox)
        _TextBox = vTextBox
    End Sub

    Public Overrides ReadOnly Property Encoding As Encoding
        Get
            Return Encoding.Unicode
        End Get
    End Property

    Public Overrides Sub Write(ByVal value As Char)
        Write(value.ToString)
    End Sub

    Public Overrides Sub Write(ByVal value As String)
        _TextBox.AppendText(value)
        _TextBox.Refresh() ' shows at once, also while the program waits for a key on the terminal
    End Sub
End Class
