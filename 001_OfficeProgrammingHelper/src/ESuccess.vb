''' <summary>
''' The result of RegistrationHelper's Register and Unregister calls.
''' </summary>
Public Enum ESuccess
    Success
    Fail
End Enum
