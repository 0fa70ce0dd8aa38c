' Reads the .NET Framework setup keys under HKLM to build a text list of installed versions, or to
' test whether the v4 Full key holds a Release value. A version key with its own Version value
' gives one line. Otherwise each of its subkeys gives a line, prefixed by the parent's text.
Option Compare Text
Imports Microsoft.Win32
Public Class DotNETFrameworkVersions


  Public Shared Function GetVersionsListFromRegistry() As String
    'see: https://msdn.microsoft.com/en-us/library/hh925568.aspx
    Dim Ver As String = ""

    Dim OutV, OutV1 As String

    Using ndpKey As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\NET Framework Setup\NDP\")

      For Each versionKeyName In ndpKey.GetSubKeyNames()
        If versionKeyName.StartsWith("v") Then

          OutV = ""
          OutV1 = ""

          Dim versionKey As RegistryKey = ndpKey.OpenSubKey(versionKeyName)
          Dim name As String = CStr(versionKey.GetValue("Version", ""))
          Dim sp As String = versionKey.GetValue("SP", "").ToString()
          Dim install As String = versionKey.GetValue("Install", "").ToString()

          If install = "" Then
            ' Left pads or cuts the key name to five characters, e.g. "v4" becomes "v4" plus three
            ' spaces, so the versions line up in a column.
            OutV = Left(versionKeyName & Space(5), 5) & "  " & name
          Else
            If sp <> "" AndAlso install = "1" Then
              OutV = Left(versionKeyName & Space(5), 5) & "  " & name & "  SP" & sp
            End If
          End If

          ' A key with its own Version is complete. It is closed here because Continue For skips
          ' the Close after the subkey loop.
          If name <> "" Then
            Ver &= OutV & Environment.NewLine
            versionKey.Close()
            Continue For
          End If

          For Each subVKeyName In versionKey.GetSubKeyNames()
            Dim subVKey As RegistryKey = versionKey.OpenSubKey(subVKeyName)
            OutV1 = ""
            name = CStr(subVKey.GetValue("Version", ""))
            ' SP is reread only when the subkey has a Version, so otherwise the parent's SP value
            ' carries over into the line below.
            If name <> "" Then
              sp = subVKey.GetValue("SP", "").ToString()
            End If
            install = subVKey.GetValue("Install", "").ToString()
            If install = "" Then
              OutV1 = Left(versionKeyName & Space(5), 5) & " " & name
            Else
              If sp <> "" AndAlso install = "1" Then
                OutV1 = " " & subVKeyName & " " & name & "  SP" & sp
              ElseIf install = "1" Then
                OutV1 = " " & subVKeyName & " " & name
              End If

            End If

            Ver &= OutV & OutV1 & Environment.NewLine
            subVKey.Close()
          Next
          versionKey.Close()
        End If
      Next

    End Using

    Return Ver

  End Function

  Public Shared Function Get45or451FromRegistry() As Boolean
    'see: https://msdn.microsoft.com/en-us/library/hh925568.aspx

    Using ndpKey As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Full\")
      ' When the key is missing, ndpKey is Nothing and Using skips Dispose, so an absent v4 Full
      ' key simply gives False.
      If ndpKey IsNot Nothing AndAlso ndpKey.GetValue("Release") IsNot Nothing Then
        Return True
      Else
        Return False
      End If
    End Using
  End Function

  ' Checking the version using >= enables forward compatibility.
  Private Shared Function CheckFor45Version(ByVal releaseKey As Integer) As String
    ' Thresholds are tested from highest down, so the first one met wins, e.g. 379000 fails 393273
    ' and 379893 but meets 378675, giving "4.5.1 or later".
    If releaseKey >= 393273 Then
      Return "4.6 RC or later"
    End If
    If releaseKey >= 379893 Then
      Return "4.5.2 or later"
    End If
    If releaseKey >= 378675 Then
      Return "4.5.1 or later"
    End If
    If releaseKey >= 378389 Then
      Return "4.5 or later"
    End If
    ' This line should never execute. A non-null release key should mean
    ' that 4.5 or later is installed.
    Return "No 4.5 or later version detected"
  End Function

  Private Function CurrentUsedVersion() As String
    Return Environment.Version.ToString
  End Function
End Class
