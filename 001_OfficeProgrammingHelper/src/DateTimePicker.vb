' Exposes the Windows Forms date picker as a COM-visible ActiveX control. It adds a parameterless
' Changed event that fires after either the value or the text changes, and handler errors are
' logged through ErrMsg instead of escaping.
Imports System
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Security.Permissions

<ComVisible(True)>
<Guid("AA009639-6956-8032-AAAA-000000000035")>
<Category("ActiveXControl")>
Public Class DateTimePicker
  Inherits System.Windows.Forms.DateTimePicker
  Public Event Changed()

  ''' <summary>
  ''' Called during COM registration of the assembly; it hands the type to RegistrationHelper for
  ''' ActiveX registration.
  ''' </summary>
  <ComRegisterFunction()>
  Public Shared Sub Register(ByVal t As Type)
    Dim r As RegistrationHelper = New RegistrationHelper()
    r.RegisterActiveXControl(t)
  End Sub

  Public Sub New()
  End Sub


  Public Overloads Property Value() As Date
    Get
      Return MyBase.Value
    End Get
    Set(ByVal value As Date)
      MyBase.Value = value
    End Set
  End Property

  Protected Overrides Sub OnValueChanged(eventargs As EventArgs)
    Try
      MyBase.OnValueChanged(eventargs)
      RaiseEvent Changed()
    Catch ex As Exception
      If ErrMsg(ex) Then Stop
    End Try
  End Sub

  Protected Overrides Sub OnTextChanged(e As EventArgs)
    Try
      MyBase.OnTextChanged(e)
      RaiseEvent Changed()
    Catch ex As Exception
      If ErrMsg(ex) Then Stop
    End Try
  End Sub
End Class
