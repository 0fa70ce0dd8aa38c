' Defines an attribute that records which add-in group a class targets, plus a COM-visible Office
' add-in that boots a VBA editor helper and adds a ribbon button to open the editor. The shared
' Connected flag lets only the first OnConnection in the process store Instance and Application
' and call BootAddin. GetCustomUI and OpenVBAEditor return early while Application is Nothing, so
' they depend on that connection having run. Option Compare Text makes the application-name
' comparisons below case-insensitive.
Option Compare Text

Imports System.ComponentModel
Imports System.Runtime.InteropServices

'
' Addin Attribute
' Usage to choose on which productgroup to register
'
Namespace Addin

''' <summary>
''' One per class, and Inherited lets subclasses of a marked class carry the same value.
''' </summary>
<AttributeUsage(AttributeTargets.Class, AllowMultiple:=False, Inherited:=True)> _
Public Class AddinAttribute
	Inherits Attribute
	Private _Addin As Addin
	Public Property Addin() As Addin
		Get
			Return _Addin
		End Get
		Set(ByVal value As Addin)
			_Addin = value
		End Set
	End Property
	Public Sub New(ByVal vAddin As Addin)
		Addin = vAddin
	End Sub
End Class


<Description("VBA code formater and error handler and help library"), _
Guid("AAA00961-7605-8392-AAAA-000000000032"), _
ClassInterface(ClassInterfaceType.AutoDual), _
DisplayName("Office Programming Helper"), _
Addin(Addin.OfficeAddinsNoOutlook), _
ComVisible(True)> _
Public Class OfficeSharedAddin
	Inherits CommonAddin
	Implements Microsoft.Office.Core.IRibbonExtensibility

	Public Const Guid As String = "AAA00961-7605-8392-AAAA-000000000032"
	Public Const Description As String = "VBA code formater and error handler and help library"
	Public Const DisplayName As String = "Office Programming Helper"
	Private Shared Connected As Boolean
	Public Shared Instance As OfficeSharedAddin
	Private _VBAAddin As VBAAddin
	Public IgnoreControl As Boolean

	Sub New()
		MyBase.New()
	End Sub

	Protected Overrides Sub InitializeAddin()
	End Sub

	''' <summary>
	''' Called during COM registration with the type being registered, and passes it to
	''' RegistrationHelper under the OfficeAddins group.
	''' </summary>
	<System.Runtime.InteropServices.ComRegisterFunction()> Public Shared Sub Register(ByVal t As Type)
		Dim oReg As New RegistrationHelper
		oReg.RegisterAddin(t, RegistrationHelper.OfficeAddins)
	End Sub

	Private Sub BootAddin()
		_VBAAddin = New VBAAddin
		' When IgnoreControl is set, the VBA add-in object is still created but never connected to
		' the editor.
		If Not IgnoreControl Then _VBAAddin.OnConnection(Application.VBE, Extensibility.ext_ConnectMode.ext_cm_External, Nothing, Nothing)
	End Sub

	Protected Overrides Sub OnDisconnection(ByVal RemoveMode As Extensibility.ext_DisconnectMode, ByRef custom As System.Array)
		Try
			If Application Is Nothing OrElse _VBAAddin Is Nothing Then
				Exit Sub
			End If

			Dim oVBE As Object = Nothing
			' If reading VBE throws, the error is ignored and oVBE stays Nothing, so disconnection
			' ends quietly.
			Try
				oVBE = Application.VBE
			Catch
			End Try
			If oVBE Is Nothing Then
				Exit Sub
			End If
			' OnEnd runs only when the editor reports no loaded add-ins.
			If Application.VBE.Addins.Count = 0 Then
				_VBAAddin.OnEnd()
			End If
		Catch ex As Exception
			ErrMsg(ex)
		End Try
	End Sub

	Public Overrides Sub OnConnection(ByVal vApplication As Object, ByVal ConnectMode As Extensibility.ext_ConnectMode, ByVal addInInst As Object, ByRef custom As System.Array)
		' Connected is Shared, so a second call, even on another instance, does nothing.
		If Connected = False Then
			Connected = True
			Try
				Instance = Me
				Application = vApplication
				Me.AddIn = addInInst
				' A missing application is reported, but BootAddin still runs, and any exception
				' it raises is caught below.
				If vApplication Is Nothing Then
					ErrMsg("OfficeProgrammingHelper OfficeSharedAddin OnConnection vApplication Is Nothing", False, "", False)
				End If
				BootAddin()
			Catch ex As Exception
				ErrMsg(ex)
			End Try
		End If
	End Sub

	Public Function ApplicationName() As String
		Try
			Return Application.Name
		Catch
			Return ""
		End Try
	End Function

	'IRibbonExtensibility interface
	Public Function GetCustomUI(ByVal RibbonID As String) As String Implements Microsoft.Office.Core.IRibbonExtensibility.GetCustomUI
		If Application Is Nothing Then
			Return ""
		End If
		' For example, "Microsoft Access" selects TabHomeAccess, "Outlook" selects TabAddIns, and
		' any other name keeps TabHome.
		Dim TabHome As String = "TabHome"
		Dim AppName As String = ApplicationName()
		If AppName = "Microsoft Access" Then
			TabHome = "TabHomeAccess"
		ElseIf AppName = "Outlook" Then
			TabHome = "TabAddIns"
		End If
		' The onAction value must match the OpenVBAEditor method name for the button to work.
		Return "<customUI xmlns=""http://schemas.microsoft.com/office/2006/01/customui"">" & vbCrLf & _
		"<ribbon>" & vbCrLf & _
		"<tabs>" & vbCrLf & _
		"<tab idMso=""" & TabHome & """>" & vbCrLf & _
		"<group id=""CustomGroup"" label=""VBA"">" & vbCrLf & _
		"<button id=""VBAEH"" label=""Open VBE Window"" size=""large"" screentip=""Open VBE Window"" " & vbCrLf & _
		"onAction=""OpenVBAEditor"" imageMso=""ModuleInsert""/>" & vbCrLf & _
		"</group>" & vbCrLf & _
		"</tab>" & vbCrLf & _
		"</tabs>" & vbCrLf & _
		"</ribbon>" & vbCrLf & _
		"</customUI>"
	End Function

	Public ReadOnly Property VBAAddin() As VBAAddin
		Get
			Return _VBAAddin
		End Get
	End Property

	Sub OpenVBAEditor(ByVal control As Microsoft.Office.Core.IRibbonControl)
		Try
			If Application Is Nothing Then
				Exit Sub
			End If
			Try
				' A call without a ribbon control does nothing.
				If Not (control Is Nothing) Then
					Select Case ApplicationName()
						Case "Microsoft Access"
							Application.RunCommand(525)
						Case "Microsoft Word"
							Application.ShowVisualBasicEditor = True
						Case Else
							' Other hosts get the Alt+F11 keystroke.
							My.Computer.Keyboard.SendKeys("%{F11}")
					End Select
				End If
			Catch ex As Exception
				ErrMsg(ex)
			End Try
		Catch ex As Exception
			ErrMsg(ex)
		End Try
	End Sub

	'for backward compatibility with Ribbonx Codepack 2.0
	Function GetImage(ByVal control As Microsoft.Office.Core.IRibbonControl) As Object
		' Returning Nothing means no custom image is supplied.
		Return Nothing
	End Function
End Class
End Namespace
