' Stand-in for COM's class-object table behind System.Runtime.InteropServices.RegistrationServices:
' Mono throws NotImplementedException from RegisterTypeForComClients and UnregisterTypeForComClients.
' Here the registered types are kept by cookie in this process; every other member is the
' framework's own. Being in the global namespace, it is found before the imported class.
Imports System.Runtime.InteropServices

Public Class RegistrationServices
    Inherits System.Runtime.InteropServices.RegistrationServices

    ''' <summary>The types registered for COM clients in this process, by cookie.</summary>
    Private Shared ReadOnly Registered As New Dictionary(Of Integer, Type)
    Private Shared LastCookie As Integer

    Public Overrides Function RegisterTypeForComClients(type As Type, classContext As RegistrationClassContext, flags As RegistrationConnectionType) As Integer
        If type Is Nothing Then Throw New ArgumentNullException(NameOf(type))
        SyncLock Registered
            LastCookie += 1
            Registered.Add(LastCookie, type)
            Return LastCookie
        End SyncLock
    End Function

    Public Overrides Sub RegisterTypeForComClients(type As Type, ByRef g As Guid)
        RegisterTypeForComClients(type, RegistrationClassContext.LocalServer, RegistrationConnectionType.MultipleUse)
    End Sub

    Public Overrides Sub UnregisterTypeForComClients(cookie As Integer)
        SyncLock Registered
            If Not Registered.Remove(cookie) Then Throw New ArgumentException("No type is registered under cookie " & cookie & ".", NameOf(cookie))
        End SyncLock
    End Sub
End Class
