' Stand-in for Internet Explorer, which this machine lacks. Its program opens, with Xlib, a
' browser-shaped tree of X windows (IEFrame > TabWindowClass > Shell DocObject View >
' Internet Explorer_Server > the page), and SHDocVw and mshtml here give the browser objects over
' those windows to the program that captures them. This file holds the Xlib calls that both use.
Imports System.Runtime.InteropServices

Friend Module Xlib

    Friend Structure XClassHint
        Public res_name As IntPtr
        Public res_class As IntPtr
    End Structure

    Friend Declare Function XOpenDisplay Lib "libX11" (ByVal name As IntPtr) As IntPtr
    Friend Declare Function XDefaultScreen Lib "libX11" (ByVal display As IntPtr) As Integer
    Friend Declare Function XRootWindow Lib "libX11" (ByVal display As IntPtr, ByVal screen As Integer) As IntPtr
    Friend Declare Function XDefaultDepth Lib "libX11" (ByVal display As IntPtr, ByVal screen As Integer) As Integer
    Friend Declare Function XCreateSimpleWindow Lib "libX11" (ByVal display As IntPtr, ByVal parent As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal borderWidth As Integer, ByVal border As IntPtr, ByVal background As IntPtr) As IntPtr
    Friend Declare Function XStoreName Lib "libX11" (ByVal display As IntPtr, ByVal window As IntPtr, ByVal name As String) As Integer
    Friend Declare Function XSetClassHint Lib "libX11" (ByVal display As IntPtr, ByVal window As IntPtr, ByRef hint As XClassHint) As Integer
    Friend Declare Function XGetClassHint Lib "libX11" (ByVal display As IntPtr, ByVal window As IntPtr, ByRef hint As XClassHint) As Integer
    Friend Declare Function XFetchName Lib "libX11" (ByVal display As IntPtr, ByVal window As IntPtr, ByRef name As IntPtr) As Integer
    Friend Declare Function XQueryTree Lib "libX11" (ByVal display As IntPtr, ByVal window As IntPtr, ByRef root As IntPtr, ByRef parent As IntPtr, ByRef children As IntPtr, ByRef count As Integer) As Integer
    Friend Declare Function XGetGeometry Lib "libX11" (ByVal display As IntPtr, ByVal drawable As IntPtr, ByRef root As IntPtr, ByRef x As Integer, ByRef y As Integer, ByRef width As Integer, ByRef height As Integer, ByRef border As Integer, ByRef depth As Integer) As Integer
    Friend Declare Function XMoveWindow Lib "libX11" (ByVal display As IntPtr, ByVal window As IntPtr, ByVal x As Integer, ByVal y As Integer) As Integer
    Friend Declare Function XMapWindow Lib "libX11" (ByVal display As IntPtr, ByVal window As IntPtr) As Integer
    Friend Declare Function XCreatePixmap Lib "libX11" (ByVal display As IntPtr, ByVal drawable As IntPtr, ByVal width As Integer, ByVal height As Integer, ByVal depth As Integer) As IntPtr
    Friend Declare Function XCreateGC Lib "libX11" (ByVal display As IntPtr, ByVal drawable As IntPtr, ByVal mask As IntPtr, ByVal values As IntPtr) As IntPtr
    Friend Declare Function XSetForeground Lib "libX11" (ByVal display As IntPtr, ByVal gc As IntPtr, ByVal pixel As IntPtr) As Integer
    Friend Declare Function XFillRectangle Lib "libX11" (ByVal display As IntPtr, ByVal drawable As IntPtr, ByVal gc As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer) As Integer
    Friend Declare Function XDrawString Lib "libX11" (ByVal display As IntPtr, ByVal drawable As IntPtr, ByVal gc As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal text As String, ByVal length As Integer) As Integer
    Friend Declare Function XSetWindowBackgroundPixmap Lib "libX11" (ByVal display As IntPtr, ByVal window As IntPtr, ByVal pixmap As IntPtr) As Integer
    Friend Declare Function XFlush Lib "libX11" (ByVal display As IntPtr) As Integer
    Friend Declare Function XSync Lib "libX11" (ByVal display As IntPtr, ByVal discard As Integer) As Integer
    Friend Declare Function XFree Lib "libX11" (ByVal data As IntPtr) As Integer

    Private m_Display As IntPtr

    ''' <summary>
    ''' The connection that the browser objects use, opened on first use.
    ''' </summary>
    Friend Function Display() As IntPtr
        If m_Display = IntPtr.Zero Then m_Display = XOpenDisplay(IntPtr.Zero)
        Return m_Display
    End Function

    Friend Function Children(ByVal window As IntPtr) As IntPtr()
        Dim root, parent, list As IntPtr
        Dim count As Integer
        If XQueryTree(Display(), window, root, parent, list, count) = 0 Then Return New IntPtr() {}
        Dim result(count - 1) As IntPtr
        For i As Integer = 0 To count - 1
            result(i) = Marshal.ReadIntPtr(list, i * IntPtr.Size)
        Next
        If list <> IntPtr.Zero Then XFree(list)
        Return result
    End Function

    Friend Function ClassOf(ByVal window As IntPtr) As String
        Dim hint As New XClassHint
        If XGetClassHint(Display(), window, hint) = 0 Then Return ""
        Dim result As String = Marshal.PtrToStringAnsi(hint.res_class)
        XFree(hint.res_name)
        XFree(hint.res_class)
        Return result
    End Function

    Friend Function WindowName(ByVal window As IntPtr) As String
        Dim name As IntPtr
        If XFetchName(Display(), window, name) = 0 OrElse name = IntPtr.Zero Then Return ""
        Dim result As String = Marshal.PtrToStringAnsi(name)
        XFree(name)
        Return result
    End Function

    ''' <summary>
    ''' Position and size of a window in its parent: x, y, width, height.
    ''' </summary>
    Friend Function Geometry(ByVal window As IntPtr) As Integer()
        Dim root As IntPtr
        Dim x, y, width, height, border, depth As Integer
        XGetGeometry(Display(), window, root, x, y, width, height, border, depth)
        Return New Integer() {x, y, width, height}
    End Function

End Module
