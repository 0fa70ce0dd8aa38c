' Stand-in for RegAsm.exe, the Windows SDK tool that registers a .NET library for COM, as the program
' calls it: "RegAsm.exe /nologo /silent <library> /tlb:<file> /codebase" and "RegAsm.exe /nologo
' /Unregister <library>". It does only the part that runs the library's own code: it calls each
' <ComRegisterFunction()> method (<ComUnregisterFunction()> for /Unregister) of the library's
' COM-visible classes with that class. It writes no type library and no class keys.
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions

Module RegAsm
    Sub Main(args As String())
        ' A switch is "/name" or "/name:value"; the library is the argument that is not one.
        Dim Library As String = args.FirstOrDefault(Function(a) Not Regex.IsMatch(a, "^/\w+(:|$)"))
        If Library Is Nothing Then Return
        Dim Hook As Type = If(args.Any(Function(a) String.Equals(a, "/Unregister", StringComparison.OrdinalIgnoreCase)),
                              GetType(ComUnregisterFunctionAttribute), GetType(ComRegisterFunctionAttribute))
        For Each vType As Type In Assembly.LoadFrom(Library).GetExportedTypes()
            Dim Visible As ComVisibleAttribute = If(vType.GetCustomAttribute(Of ComVisibleAttribute)(), vType.Assembly.GetCustomAttribute(Of ComVisibleAttribute)())
            If Not vType.IsClass OrElse vType.IsAbstract OrElse (Visible IsNot Nothing AndAlso Not Visible.Value) Then Continue For
            For Each Method As MethodInfo In vType.GetMethods(BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly)
                If Not Method.IsDefined(Hook, False) Then Continue For
                Console.WriteLine("RegAsm: " & vType.FullName & "." & Method.Name & "(" & vType.Name & ")")
                Method.Invoke(Nothing, New Object() {vType})
            Next
        Next
    End Sub
End Module
