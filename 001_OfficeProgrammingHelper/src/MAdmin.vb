Imports System.Security.Principal

Module MAdmin
    ''' <summary>
    ''' True when this process has administrator rights.
    ''' </summary>
    Public Function IsRunsAsAdmin() As Boolean
        Try
            Return New WindowsPrincipal(WindowsIdentity.GetCurrent).IsInRole(WindowsBuiltInRole.Administrator)
        Catch ex As Exception
            If _ErrMsg.ErrMsg(ex) Then Stop
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Throws when this process has no administrator rights, so that a command that needs them
    ''' does not run.
    ''' </summary>
    Public Sub TestAdmin()
        If Not IsRunsAsAdmin() Then Throw New UnauthorizedAccessException("Administrator rights are needed, run the program as administrator.")
    End Sub
End Module
