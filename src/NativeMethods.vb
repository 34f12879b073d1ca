Imports System.Runtime.InteropServices

''' <summary>
''' Bare Win32 declarations for platform invoke, each call going straight to user32.dll or
''' oleacc.dll with no wrapping.
''' </summary>
Public Class NativeMethods
    <DllImport("user32.dll", CharSet:=CharSet.Auto)>
    Public Shared Function FindWindowEx(ByVal hwndParent As IntPtr, ByVal hwndChildAfter As IntPtr, ByVal lpszClass As String, ByVal lpszWindow As String) As IntPtr
    End Function

    <DllImport("user32.dll")>
    Public Shared Function IsWindowVisible(ByVal hWnd As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' Returns the same message id for the same string in every process, or zero on failure.
    ''' </summary>
    <DllImport("user32.dll", CharSet:=CharSet.Auto)>
    Public Shared Function RegisterWindowMessage(ByVal lpString As String) As UInteger
    End Function

    <DllImport("user32.dll", CharSet:=CharSet.Auto)>
    Public Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal Msg As UInteger, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
    End Function

    ''' <summary>
    ''' With PreserveSig off, a failing HRESULT is thrown as an exception instead of being returned;
    ''' the result is the object behind an accessibility LRESULT, as the interface named by riid.
    ''' </summary>
    <DllImport("oleacc.dll", PreserveSig:=False)>
    Public Shared Function ObjectFromLresult(ByVal lResult As IntPtr, <MarshalAs(UnmanagedType.LPStruct)> ByVal riid As Guid, ByVal wParam As IntPtr) As <MarshalAs(UnmanagedType.Interface)> Object
    End Function
End Class
