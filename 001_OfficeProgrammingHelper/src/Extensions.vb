Option Compare Text
Imports OfficeProgrammingHelper.Addin

Imports IEnum = System.Collections.Generic.IEnumerable(Of System.Type)

Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Text

Imports Microsoft.Win32
''' <summary>Extensions to manage Addins</summary>
Public Module Extensions

  ''' <summary>
  ''' Add String Data to StringBuilder str.
  ''' </summary>
  ''' <param name="str"></param>
  ''' <param name="Data"></param>
  <System.Runtime.CompilerServices.Extension()>
  Public Sub AppendLineEx(str As StringBuilder, Data As String)
    ' Surrounds Data with a blank line before and after.
    str.AppendLine()
    str.AppendLine(Data)
    str.AppendLine()
  End Sub


  ''' <summary> Delete Subkey and all subkeys</summary>
  ''' <param name="MainKey"></param>
  ''' <param name="Key"></param>
  <System.Runtime.CompilerServices.Extension()>
  Public Sub DeleteSubKeyEx(MainKey As RegistryKey,
    Key As String)

    ' The read-only probe lets a missing key return quietly. An unexpected exception falls
    ' through to the delete attempt below.
    Try
      '       Does subkey exist?

      'If it exists, OpenSubKey() will return the Subkey, else null.

      Dim RegKey As RegistryKey = MainKey.OpenSubKey(Key, False)

      'If MachineName\SubKey Does not exist...

      If RegKey Is Nothing Then
        Exit Sub
      Else
        RegKey.Close()
      End If

    Catch ex As ArgumentNullException

      ' Thrown if Key is null.
      ' This suggests an Error or a Programming Error.

      ErrMsg("Key Is null")
      If ErrMsg(ex) Then Stop
      Return

    Catch ex As ObjectDisposedException

      ' Thrown if MainKey is Closed.
      ' This suggests an Error or a Programming Error.

      ErrMsg("MainKey is closed")
      If ErrMsg(ex) Then Stop
      Return

    Catch ex As System.Security.SecurityException

      ' Thrown if the user does not have access Permissions.

      ErrMsg("The user does not have the permissions required to access the registry key in" & vbCrLf & "            'the specified mode.")
      If ErrMsg(ex) Then Stop
      Return

    Catch ex As Exception

      ' Log Undefined error

      If ErrMsg(ex) Then Stop

    End Try

    ' Removes the key and all its descendants. Failures are logged, not rethrown.
    Try
      '       We know the key exists so delete it

      MainKey.DeleteSubKeyTree(Key)

    Catch ex As Exception
      If ErrMsg(ex) Then Stop
    End Try

  End Sub


  ''' <param name="vAssembly"></param>
  <System.Runtime.CompilerServices.Extension()> Public Function Version(vAssembly As Assembly) As String
    Return vAssembly.GetName.Version.ToString
  End Function

  ''' <param name="vAssembly"></param>
  <System.Runtime.CompilerServices.Extension()> Public Function FileName(vAssembly As Assembly) As String
    ' An assembly with an empty Location, e.g. one loaded from bytes, returns "".
    Return Path.GetFileName(vAssembly.Location)
  End Function

  ''' <param name="vType"></param>
  <System.Runtime.CompilerServices.Extension()> Public Function GetAddins(ByVal vType As System.Type) As IList(Of Addin.Addin)
    Dim l As New List(Of Addin.Addin)

    Try
      If vType Is Nothing Then Return New Addin.Addin() {}
      Dim Attributes() As Object = vType.GetCustomAttributes(False)
      ' Passing False ignores inherited attributes, unlike GetAttribute, which passes True.
      If If(Attributes?.Length, 0) = 0 Then Return New Addin.Addin() {}
      Dim s = Attributes.OfType(Of AddinAttribute)
      If If(s?.Count, 0) = 0 Then Return New Addin.Addin() {}
      For Each item As AddinAttribute In s
        ' Group values expand into the lists held by RegistrationHelper. Entries are not
        ' de-duplicated, so overlapping attributes add repeats.
        Select Case item.Addin
          Case Addin.Addin.OfficeAddins
            l.AddRange(RegistrationHelper.OfficeAddins)
          Case Addin.Addin.OfficeAddinsNoOutlook
            l.AddRange(RegistrationHelper.OfficeAddinsNoOutlook)
          Case Addin.Addin.AnyAddin
            l.AddRange(RegistrationHelper.AnyAddin)
          Case Addin.Addin.CustomTools
            l.AddRange(RegistrationHelper.CustomTools)
          ' VBAx64 always expands into two entries.
          Case Addin.Addin.VBAx64
            l.Add(Addin.Addin.VBAx64Part1Andx86)
            l.Add(Addin.Addin.VBAx64Part2)
          Case Else
            l.Add(item.Addin)
        End Select
      Next
    Catch ex As Exception
      If ErrMsg(ex) Then Stop
    End Try

    Return l

  End Function


  ''' <summary>
  ''' Get object property, e.g. Application.Version, where Application is object and Version member name
  ''' For windows componentes, read value of property in DEsign mode
  ''' </summary>
  ''' <param name="ComponentObject">Is any object</param>
  ''' <param name="propName">Member Name</param>
  ''' <returns>Null on error</returns>
  Private ReadOnly Property Properties(ByVal ComponentObject As Object, ByVal propName As String) As Object
    Get
      If ComponentObject Is Nothing Then
        Return Nothing
      End If

      ' TypeDescriptor is tried first so that components return design-time property values.
      ' Late binding through CallByName is the fallback. A null value and a failure both return
      ' Nothing.
      Dim Descriptor As System.ComponentModel.PropertyDescriptor = System.ComponentModel.TypeDescriptor.GetProperties(ComponentObject)(propName)
      If Descriptor IsNot Nothing Then
        Try
          Return (Descriptor.GetValue(ComponentObject))
        Catch e As Exception
          Return (Nothing)
        End Try
      Else
        Try
          Return (CallByName(ComponentObject, propName, CallType.Get))
        Catch e As Exception
          Return (Nothing)
        End Try
      End If
    End Get
  End Property

  ''' <summary> Get Generic Attribute</summary>
  ''' <typeparam name="T"></typeparam>
  ''' <param name="vType"></param>
  <System.Runtime.CompilerServices.Extension()>
  Private Function GetAttribute(Of T As {System.Attribute})(ByVal vType As Type) As T
    Try
      ' Assembly and derived types are rejected. The throw is caught below, logged, and Nothing
      ' is returned.
      If GetType(System.Reflection.Assembly).IsAssignableFrom(vType) Then
        If DebugInVisualStudio() Then Stop
        Throw New ApplicationException("Parameter vType is Assembly")
      End If

      Try
        ' Passing True lets base-class attributes count, and only the first match is used.
        Dim attributes As Object() = vType.GetCustomAttributes(GetType(T), True)
        If attributes.Length = 0 Then
          Return Nothing
        End If

        Return CType(attributes(0), T)
      Catch
        Return Nothing
      End Try
    Catch ex As Exception
      If ErrMsg(ex) Then Stop
      Return Nothing
    End Try
  End Function

  ''' <summary> Returns ProgId of vType</summary>
  ''' <param name="vType"></param>
  <System.Runtime.CompilerServices.Extension()>
  Public Function ProgId(ByVal vType As System.Type) As String
    If vType Is Nothing Then Return String.Empty
    Try
      ' Returns the ProgId attribute value or, without one, the full type name.
      Return RegistrationHelper._RegistrationServices.GetProgIdForType(vType)
    Catch ex As Exception
      If ErrMsg(ex) Then Stop
      Return ""
    End Try
  End Function

  ''' <summary>
  ''' Return the Guid of vType
  ''' </summary>
  ''' <param name="vType"></param>
  <System.Runtime.CompilerServices.Extension()>
  Public Function GuidString(ByVal vType As System.Type) As String
    If vType Is Nothing Then Return String.Empty
    ' Braced upper-case form used in the registry, e.g. "{AAA00961-7605-8392-AAAA-000000000036}"
    ' for Panel.
    Return "{" & vType.GUID.ToString().ToUpper() & "}"
  End Function

  ''' <summary> Return Addin Diplay Name</summary>
  ''' <param name="vType"></param>
  <System.Runtime.CompilerServices.Extension()>
  Public Function GetDisplayName(ByVal vType As System.Type) As String
    If vType Is Nothing Then Return String.Empty
    ' Falls back to FullName, never an empty string, when the attribute is missing.
    Return If(GetAttribute(Of DisplayNameAttribute)(vType)?.DisplayName, vType.FullName)
  End Function

  ''' <summary> Get Addin Description</summary>
  ''' <param name="vType"></param>
  <System.Runtime.CompilerServices.Extension()>
  Public Function GetDescription(ByVal vType As System.Type) As String
    If vType Is Nothing Then Return String.Empty
    ' Falls back to FullName when there is no Description attribute.
    Return If(GetAttribute(Of DescriptionAttribute)(vType)?.Description, vType.FullName)
  End Function
  ''' <summary> Check 'Addin base class</summary>
  ''' <param name="typeObj"></param>
  ''' <param name="criteriaObj"></param>
  Private Function MyInterfaceFilter(ByVal typeObj As Type, ByVal criteriaObj As [Object]) As Boolean
    ' Matching by full name string finds IDTExtensibility2 from any interop assembly without
    ' referencing it.
    If typeObj.ToString() = criteriaObj.ToString() Then
      Return True
    Else
      Return False
    End If
  End Function

  ''' <summary> Check 'Addin' base class</summary>
  ''' <param name="vType"></param>
  <System.Runtime.CompilerServices.Extension()>
  Public Function IsIDTExtensibility(vType As Type) As Boolean
    Dim myFilter As New TypeFilter(AddressOf MyInterfaceFilter)
    Dim myTypeInterfaces As Type() = vType.FindInterfaces(myFilter, "Extensibility.IDTExtensibility2")
    If (myTypeInterfaces Is Nothing) Then
      Return False
    Else
      If myTypeInterfaces.Length = 0 Then
        Return False
      Else
        Return True
      End If
    End If
  End Function

  ''' <summary> Enumerates all Addins registered for COM in vAssembly and all inhereted Addins and SubAddins</summary>
  ''' <param name="vAssembly"></param>
  <System.Runtime.CompilerServices.Extension()>
  Public Iterator Function GetAddinsTypes(ByVal vAssembly As [Assembly]) As IEnum

    '       Get all types defined in vAssembly

    If vAssembly IsNot Nothing Then
      ' This runs lazily. GetExportedTypes is called only when enumeration starts, and any
      ' exception surfaces in the caller's loop.
      Dim types As Type() = vAssembly.GetExportedTypes()
      If types IsNot Nothing Then
        For Each exportedType As Type In types
          '             Does class have a Com interface?

          Dim hasClassInterfaceAttribute As Boolean = If(GetAttribute(Of ClassInterfaceAttribute)(exportedType)?.Value, ClassInterfaceType.None) <> ClassInterfaceType.None
          Dim isComVisible As Boolean = If(GetAttribute(Of ComVisibleAttribute)(exportedType)?.Value, False)
          Dim hasProgID As Boolean = Not String.IsNullOrEmpty(GetAttribute(Of ComClassAttribute)(exportedType)?.ClassID)

          ' Interfaces, abstract classes and open generics cannot be created through COM, so
          ' they are skipped.
          If Not exportedType.IsInterface AndAlso Not exportedType.IsAbstract AndAlso Not exportedType.IsGenericTypeDefinition Then
            If hasProgID OrElse isComVisible OrElse hasClassInterfaceAttribute Then
              Yield exportedType
            ElseIf IsIDTExtensibility(exportedType) Then
              Yield exportedType
            End If
          End If
        Next
      End If
    End If
  End Function


End Module
