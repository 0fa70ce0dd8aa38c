' Exposes a Windows Forms panel as a COM-visible ActiveX control registered through
' RegistrationHelper. Construction gives it a sunken 3D border and a light blue background.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Imports Microsoft.Win32

<ComVisible(True)>
<Guid("AAA00961-7605-8392-AAAA-000000000036")>
<Category("ActiveXControl")>
Public Class Panel
    Inherits System.Windows.Forms.Panel

    <ComRegisterFunction()>
    Public Shared Sub Register(ByVal t As Type)
        Dim r As RegistrationHelper = New RegistrationHelper()
        r.RegisterActiveXControl(t)
    End Sub

    Public Sub New()
        MyBase.New()
        ' Styling errors are logged rather than failing construction.
        Try
            Me.BorderStyle = BorderStyle.Fixed3D
            Me.BackColor = Color.LightBlue
        Catch ex As Exception
            If ErrMsg(ex) Then Stop
        End Try
    End Sub
End Class
