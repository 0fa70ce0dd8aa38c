' Exposes the Windows Forms month calendar as a COM-visible ActiveX control, registered through
' RegistrationHelper when COM registration calls its Register function.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Imports Microsoft.Win32

<ComVisible(True)>
<Guid("AAA00961-7605-8392-AAAA-000000000034")>
<Category("ActiveXControl")>
Public Class MonthCalendar
  Inherits System.Windows.Forms.MonthCalendar

  <ComRegisterFunction()>
  Public Shared Sub Register(ByVal t As Type)
    Dim r As RegistrationHelper = New RegistrationHelper()
    r.RegisterActiveXControl(t)
  End Sub

  Public Sub New()
  End Sub
End Class
