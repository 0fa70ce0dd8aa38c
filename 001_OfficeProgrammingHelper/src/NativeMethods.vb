' Declares user32 window functions and builds two caption searches on them. Both searches start
' from the first top-level window that FindWindow returns when given no class or title. Each
' caption is read into a null-filled buffer, and GetWindow with GW_HWNDNEXT moves to the next
' window until a match is found or the handle is zero. The first matching handle is returned, or
' IntPtr.Zero when nothing matches.
Imports Microsoft.Office.Interop
Imports System.Text
Imports System.Reflection
Imports System.Runtime.InteropServices

Public Module NativeMethods

    ''' <summary>
    ''' GetWindow command that returns the window below the given one in Z order.
    ''' </summary>
    Public Const GW_HWNDNEXT As UInteger = &H2
    Public Function GetHandleFromCaptionPartial(sCaption As String) As IntPtr
        Dim winHandle As IntPtr = FindWindow(vbNullString, vbNullString) 'Pass null to search though all top level windows
        Dim holdString As String
        While Not (winHandle = IntPtr.Zero)
            ' The buffer is one character longer than the caption, leaving room for the
            ' terminating null, so a 5-character caption gets 6 slots.
            holdString = StrDup(GetWindowTextLength(winHandle) + 1, ChrW(0))
            GetWindowText(winHandle, holdString, Len(holdString))
            ' Drops the extra last slot, leaving as many characters as GetWindowTextLength
            ' reported.
            holdString = Left(holdString, Len(holdString) - 1)
            ' Case-insensitive containment test. An empty sCaption matches the first window
            ' visited, because InStr then returns 1.
            If InStr(1, holdString, sCaption, CompareMethod.Text) > 0 Then Return winHandle
            winHandle = GetWindow(winHandle, GW_HWNDNEXT)
        End While
        Return IntPtr.Zero
    End Function
    Public Function GetHandleFromCaptionStart(sCaption As String) As IntPtr
        Dim winHandle As IntPtr = FindWindow(vbNullString, vbNullString) 'Pass null to search though all top level windows
        Dim holdString As String
        While Not (winHandle = IntPtr.Zero)
            holdString = StrDup(GetWindowTextLength(winHandle) + 1, ChrW(0))
            GetWindowText(winHandle, holdString, Len(holdString))
            holdString = Left(holdString, Len(holdString) - 1)
            ' Case-insensitive prefix test. An empty sCaption also matches the first window
            ' visited.
            If holdString.StartsWith(sCaption, StringComparison.OrdinalIgnoreCase) Then Return winHandle
            winHandle = GetWindow(winHandle, GW_HWNDNEXT)
        End While
        Return IntPtr.Zero
    End Function

    Declare Auto Function GetWindowText Lib "user32.dll" (ByVal hwnd As IntPtr,
       ByVal lpString As StringBuilder, ByVal cch As Integer) As Integer
    Declare Auto Function GetWindowText Lib "user32.dll" (ByVal hwnd As IntPtr,
                                                       ByVal lpString As String, ByVal cch As Integer) As Integer
    Declare Auto Function GetWindowTextLength Lib "user32.dll" (ByVal hwnd As IntPtr) As Integer
    Declare Auto Function FindWindow Lib "user32.dll" (<MarshalAs(UnmanagedType.LPTStr)> ByVal lpClassName As String, <MarshalAs(UnmanagedType.LPTStr)> ByVal lpWindowTitle As String) As IntPtr 'can use without class name just pass in nothing
    Declare Auto Function FindWindow Lib "user32.dll" (ByVal lpClassName As String, ByVal zero As IntPtr) As IntPtr 'can use without class name just pass in nothing
    <DllImport("user32.dll")>
    Public Function GetWindow(ByVal hWnd As IntPtr, ByVal uCmd As UInteger) As IntPtr
    End Function
    Declare Auto Function FindWindow Lib "user32.dll" (ByVal zero As IntPtr, ByVal lpWindowTitle As String) As IntPtr
    <DllImport("user32.dll", CharSet:=CharSet.Auto)>
    Public Function GetClassName(ByVal hWnd As IntPtr, lpClassName As StringBuilder, ByVal nMaxCount As Integer) As Integer
    End Function
    Declare Auto Function SetParent Lib "user32.dll" (ByVal hWndChild As IntPtr, ByVal hWndNewParent As IntPtr) As IntPtr
End Module
