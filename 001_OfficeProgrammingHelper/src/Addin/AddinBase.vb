Imports System.Runtime.InteropServices
Imports Microsoft.Office.Core
Imports Microsoft.Vbe.Interop
Imports Extensibility

Namespace Addin

    ''' <summary>
    ''' Base of the add-ins that an Office application loads. Application is the host, used
    ''' late-bound.
    ''' </summary>
    <ComVisible(False)> _
    Public MustInherit Class CommonAddin
        Implements IDTExtensibility2

        Public Property Application As Object
        Public Property AddIn As Object

        ''' <summary>
        ''' Because the base constructor calls the overridable InitializeAddin, an override runs
        ''' before the derived class's own field initializers and constructor body.
        ''' </summary>
        Public Sub New()
            InitializeAddin()
        End Sub

        Protected Overridable Sub InitializeAddin()
        End Sub

        ''' <summary>
        ''' Only stores the host and the add-in instance; ConnectMode and custom are ignored, so an
        ''' override must call MyBase.OnConnection to keep Application set.
        ''' </summary>
        Public Overridable Sub OnConnection(ByVal vApplication As Object, ByVal ConnectMode As ext_ConnectMode, ByVal addInInst As Object, ByRef custom As System.Array) Implements IDTExtensibility2.OnConnection
            Application = vApplication
            AddIn = addInInst
        End Sub

        Protected Overridable Sub OnDisconnection(ByVal RemoveMode As ext_DisconnectMode, ByRef custom As System.Array)
        End Sub

        ''' <summary>
        ''' The interface method stays private and forwards here, so subclasses override the
        ''' protected hook rather than the interface member.
        ''' </summary>
        Private Sub IDTExtensibility2_OnDisconnection(ByVal RemoveMode As ext_DisconnectMode, ByRef custom As System.Array) Implements IDTExtensibility2.OnDisconnection
            OnDisconnection(RemoveMode, custom)
        End Sub
    End Class

    ''' <summary>
    ''' Base of the add-ins that the VBA editor loads. On connection each command gets a button on
    ''' the editor's Add-Ins bar; a click on it runs the command, and OnEnd takes the buttons away.
    ''' </summary>
    <ComVisible(False)> _
    Public MustInherit Class VBAAddinBase
        Implements IDTExtensibility2

        Public Property Application As VBE
        Public Property AddIn As Object
        ''' <summary>
        ''' Holds the buttons this instance made, so OnEnd removes exactly these, while Delete works
        ''' by caption across the whole bar.
        ''' </summary>
        Private ReadOnly _Buttons As New List(Of CommandBarButton)

        ''' <summary>
        ''' Called once per OnConnection; each item becomes one button.
        ''' </summary>
        Protected MustOverride Function Commands() As IEnumerable(Of CommandInfo)

        Public Overridable Sub OnConnection(ByVal vApplication As Object, ByVal ConnectMode As ext_ConnectMode, ByVal addInInst As Object, ByRef custom As System.Array) Implements IDTExtensibility2.OnConnection
            Try
                Application = CType(vApplication, VBE)
                AddIn = addInInst
                For Each Command As CommandInfo In Commands()
                    ' Controls.Add returns a CommandBarControl, so the cast is needed to reach the
                    ' button's Click event.
                    Dim Button As CommandBarButton = CType(Application.CommandBars("Add-Ins").Controls.Add(Type:=MsoControlType.msoControlButton), CommandBarButton)
                    Button.Caption = Command.Caption
                    Button.Visible = True
                    Button.Enabled = True
                    ' VB gives each For Each pass its own Command variable, so each button runs
                    ' its own command; the event arguments are ignored and the default action is
                    ' not cancelled.
                    AddHandler Button.Click, Sub(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Command.Execute()
                    _Buttons.Add(Button)
                Next
            Catch ex As Exception
                ' Any failure ends the loop; the buttons already made stay in _Buttons for OnEnd
                ' to remove. When ErrMsg returns True, Stop breaks into the debugger.
                If _ErrMsg.ErrMsg(ex) Then Stop
            End Try
        End Sub

        ''' <summary>
        ''' Removes the buttons whatever RemoveMode says.
        ''' </summary>
        Private Sub OnDisconnection(ByVal RemoveMode As ext_DisconnectMode, ByRef custom As System.Array) Implements IDTExtensibility2.OnDisconnection
            OnEnd()
        End Sub

        ''' <summary>
        ''' Removes the controls of the Add-Ins bar that carry this caption.
        ''' </summary>
        Protected Sub Delete(ByVal sCaption As String)
            Try
                For Each Control As CommandBarControl In Application.CommandBars("Add-Ins").Controls
                    ' Any control with this caption is removed, including one that another add-in
                    ' made.
                    If Control.Caption = sCaption Then Control.Delete()
                Next
            Catch ex As Exception
                If _ErrMsg.ErrMsg(ex) Then Stop
            End Try
        End Sub

        Public Sub OnEnd()
            Try
                For Each Button As CommandBarButton In _Buttons
                    Button.Delete()
                Next
                ' Runs only after every Delete succeeds; if one throws, the list still holds all
                ' its buttons. A second call finds the list empty and does nothing.
                _Buttons.Clear()
            Catch ex As Exception
                If _ErrMsg.ErrMsg(ex) Then Stop
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' A command of an add-in: the caption of its button and what it runs.
    ''' </summary>
    Public MustInherit Class CommandInfo
        Public ReadOnly Property Caption As String
        ''' <summary>
        ''' Kept alongside Caption; VBAAddinBase reads only Caption.
        ''' </summary>
        Public ReadOnly Property Description As String

        Protected Sub New(ByVal Caption As String, ByVal Description As String)
            Me.Caption = Caption
            Me.Description = Description
        End Sub

        Public MustOverride Sub Execute()
    End Class

    Public Class VBACommandInfo
        Inherits CommandInfo

        Private ReadOnly _Handler As Action

        Public Sub New(ByVal Handler As Action, ByVal Caption As String, ByVal Description As String)
            MyBase.New(Caption, Description)
            _Handler = Handler
        End Sub

        Public Overrides Sub Execute()
            ' With a Nothing handler this call throws.
            _Handler()
        End Sub
    End Class
End Namespace
