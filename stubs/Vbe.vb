' Stand-in for the VBA editor's interop assembly (Microsoft.Vbe.Interop): the editor, its project,
' modules and code panes. Only the members the project and its examples call.
Imports System.IO
Imports System.Text.RegularExpressions

Namespace Microsoft.Vbe.Interop
    Public Class VBE
        Public ReadOnly Property CodePanes As New CodePanes
        Public Property ActiveCodePane As CodePane
        Public ReadOnly Property ActiveVBProject As VBProject
        Public ReadOnly Property Addins As New List(Of Object)
        Public ReadOnly Property CommandBars As New Microsoft.Office.Core.CommandBars

        Public Sub New()
            ActiveVBProject = New VBProject(Me)
        End Sub
    End Class

    ''' <summary>The open code windows, from 1.</summary>
    Public Class CodePanes
        Friend ReadOnly Items As New List(Of CodePane)

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Public Function Item(Index As Integer) As CodePane
            Return Items(Index - 1)
        End Function
    End Class

    Public Class CodePane
        Public ReadOnly Property CodeModule As CodeModule

        Friend Sub New(CodeModule As CodeModule)
            Me.CodeModule = CodeModule
        End Sub
    End Class

    Public Class VBProject
        Public ReadOnly Property VBComponents As VBComponents

        Friend Sub New(VBE As VBE)
            VBComponents = New VBComponents(VBE)
        End Sub
    End Class

    Public Class VBComponents
        Implements IEnumerable

        Private ReadOnly _VBE As VBE
        Private ReadOnly _Items As New List(Of VBComponent)

        Friend Sub New(VBE As VBE)
            _VBE = VBE
        End Sub

        ''' <summary>
        ''' Reads a module file: the Attribute lines and a class file's VERSION ... END block are the
        ''' module's header (VB_Name names it), the rest is its code.
        ''' </summary>
        Public Function Import(FileName As String) As VBComponent
            Dim Name As String = Path.GetFileNameWithoutExtension(FileName)
            Dim Code As New List(Of String)
            Dim InHeader As Boolean = False
            For Each Line As String In File.ReadAllLines(FileName)
                If Code.Count = 0 AndAlso Line.StartsWith("VERSION ", StringComparison.OrdinalIgnoreCase) Then InHeader = True
                If InHeader Then
                    InHeader = Not String.Equals(Line, "END", StringComparison.OrdinalIgnoreCase)
                    Continue For
                End If
                Dim NameMatch As Match = Regex.Match(Line, "^Attribute\s+VB_Name\s*=\s*""(.*)""", RegexOptions.IgnoreCase)
                If NameMatch.Success Then
                    Name = NameMatch.Groups(1).Value
                ElseIf Not Line.StartsWith("Attribute ", StringComparison.OrdinalIgnoreCase) Then
                    Code.Add(Line)
                End If
            Next
            ' In this stub, two imports with the same name both stay in the project under that
            ' name, whereas the VBA editor gives an imported module whose name is already taken a
            ' new name.
            Dim Component As New VBComponent(Name, New CodeModule(_VBE, Name))
            If Code.Count > 0 Then Component.CodeModule.InsertLines(1, String.Join(vbCrLf, Code))
            _Items.Add(Component)
            Return Component
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _Items.ToArray.GetEnumerator
        End Function
    End Class

    Public Class VBComponent
        Public ReadOnly Property Name As String
        Public ReadOnly Property CodeModule As CodeModule

        Friend Sub New(Name As String, CodeModule As CodeModule)
            Me.Name = Name
            Me.CodeModule = CodeModule
        End Sub
    End Class

    ''' <summary>The lines of one module, numbered from 1.</summary>
    Public Class CodeModule
        Private ReadOnly _VBE As VBE
        Private ReadOnly _Lines As New List(Of String)
        Private _CodePane As CodePane
        Public ReadOnly Property Name As String

        Friend Sub New(VBE As VBE, Name As String)
            _VBE = VBE
            Me.Name = Name
        End Sub

        Public ReadOnly Property CountOfLines As Integer
            Get
                Return _Lines.Count
            End Get
        End Property

        Default Public ReadOnly Property Lines(StartLine As Integer, Count As Integer) As String
            Get
                Return String.Join(vbCrLf, _Lines.GetRange(StartLine - 1, Count))
            End Get
        End Property

        Public Sub DeleteLines(StartLine As Integer, Optional Count As Integer = 1)
            _Lines.RemoveRange(StartLine - 1, Count)
        End Sub

        Public Sub InsertLines(Line As Integer, Code As String)
            _Lines.InsertRange(Line - 1, Split(Code.Replace(vbCrLf, vbLf), vbLf))
        End Sub

        ''' <summary>The module's code window, opened (and made the active one) when first asked for.</summary>
        Public ReadOnly Property CodePane As CodePane
            Get
                If _CodePane Is Nothing Then
                    _CodePane = New CodePane(Me)
                    _VBE.CodePanes.Items.Add(_CodePane)
                    _VBE.ActiveCodePane = _CodePane
                End If
                Return _CodePane
            End Get
        End Property
    End Class
End Namespace
