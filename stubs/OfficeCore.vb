' Stand-in for the Office interop assembly (Microsoft.Office.Core): the ribbon interfaces and the
' command bars of the VBA editor. Only the members the project and its examples call.
Namespace Microsoft.Office.Core
    Public Interface IRibbonExtensibility
        Function GetCustomUI(RibbonID As String) As String
    End Interface

    Public Interface IRibbonControl
        ReadOnly Property Id As String
    End Interface

    Public Enum MsoControlType
        msoControlButton = 1
    End Enum

    ''' <summary>The host's command bars by name; a bar is made when its name is first asked for.</summary>
    Public Class CommandBars
        Private ReadOnly _Bars As New Dictionary(Of String, CommandBar)(StringComparer.OrdinalIgnoreCase)

        Default Public ReadOnly Property Item(Index As String) As CommandBar
            Get
                ' Unlike Office, where asking for a bar name that does not exist fails, any name
                ' here gives a bar, made on first use and matched without regard to case.
                If Not _Bars.ContainsKey(Index) Then _Bars(Index) = New CommandBar(Index)
                Return _Bars(Index)
            End Get
        End Property
    End Class

    Public Class CommandBar
        Public ReadOnly Property Name As String
        Public ReadOnly Property Controls As New CommandBarControls

        Public Sub New(Name As String)
            Me.Name = Name
        End Sub
    End Class

    Public Class CommandBarControls
        Implements IEnumerable

        Friend ReadOnly Items As New List(Of CommandBarControl)

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        ''' <summary>
        ''' The Type argument is ignored in this stub: every control added is a CommandBarButton,
        ''' whereas Office adds a control of the type asked for.
        ''' </summary>
        Public Function Add(Optional Type As MsoControlType = MsoControlType.msoControlButton) As CommandBarControl
            Dim Control As New CommandBarButton(Me)
            Items.Add(Control)
            Return Control
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.ToArray.GetEnumerator
        End Function
    End Class

    Public Class CommandBarControl
        Private ReadOnly _Parent As CommandBarControls
        Public Property Caption As String = ""
        Public Property Visible As Boolean
        Public Property Enabled As Boolean = True
        Public ReadOnly Property Type As MsoControlType

        Friend Sub New(Parent As CommandBarControls, Type As MsoControlType)
            _Parent = Parent
            Me.Type = Type
        End Sub

        Public Sub Delete()
            _Parent.Items.Remove(Me)
        End Sub

        ''' <summary>What a click on the control does.</summary>
        Public Overridable Sub Execute()
        End Sub
    End Class

    Public Class CommandBarButton
        Inherits CommandBarControl

        Public Event Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean)

        Friend Sub New(Parent As CommandBarControls)
            MyBase.New(Parent, MsoControlType.msoControlButton)
        End Sub

        Public Overrides Sub Execute()
            Dim CancelDefault As Boolean
            RaiseEvent Click(Me, CancelDefault)
        End Sub
    End Class
End Namespace
