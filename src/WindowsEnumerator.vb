Imports System.Text

''' <summary>
''' Lists windows through user32: the top-level window with a given handle, and the windows of one
''' class anywhere under a window.
''' </summary>
Public Class WindowsEnumerator

    ''' <summary>
    ''' Signature of the callback that EnumWindows and EnumChildWindows call once per window. Both
    ''' handlers below always return nonzero, which keeps the enumeration going to the last window.
    ''' </summary>
    Private Delegate Function EnumCallBackDelegate(ByVal hWnd As IntPtr, ByVal lParam As IntPtr) As Int32

    Private Declare Function EnumWindows Lib "user32" (ByVal lpEnumFunc As EnumCallBackDelegate, ByVal lParam As IntPtr) As Int32
    Private Declare Function EnumChildWindows Lib "user32" (ByVal hWndParent As IntPtr, ByVal lpEnumFunc As EnumCallBackDelegate, ByVal lParam As IntPtr) As Int32
    Private Declare Function GetWindowText Lib "user32" (ByVal hWnd As IntPtr, ByVal lpString As StringBuilder, ByVal nMaxCount As Int32) As Int32
    Private Declare Function GetClassName Lib "user32" (ByVal hWnd As IntPtr, ByVal lpClassName As StringBuilder, ByVal nMaxCount As Int32) As Int32

    ''' <summary>
    ''' These three fields carry each request from its public method into its callback. Each public
    ''' call must therefore finish before another starts on the same instance, and every call
    ''' replaces the list it returns.
    ''' </summary>
    Private m_Windows As ArrayList
    Private m_hWnd As Int32
    Private m_ClassName As String

    Public Function GetTopLevelWindows(ByVal hWnd As Int32) As ArrayList
        m_Windows = New ArrayList
        m_hWnd = hWnd
        ' EnumWindows calls OnTopLevelWindow synchronously for each top-level window, so the list
        ' is complete on return: one entry if hWnd is a top-level window, none otherwise.
        EnumWindows(AddressOf OnTopLevelWindow, IntPtr.Zero)
        Return m_Windows
    End Function

    Public Function GetChildWindows(ByVal hWnd As Int32, ByVal className As String) As ArrayList
        m_Windows = New ArrayList
        m_ClassName = className
        ' EnumChildWindows visits every descendant, not just direct children, so matching windows
        ' at any depth under hWnd are collected.
        EnumChildWindows(New IntPtr(hWnd), AddressOf OnChildWindow, IntPtr.Zero)
        Return m_Windows
    End Function

    Private Function OnTopLevelWindow(ByVal hWnd As IntPtr, ByVal lParam As IntPtr) As Int32
        If hWnd.ToInt32 = m_hWnd Then m_Windows.Add(GetWindowIdentification(hWnd))
        Return 1
    End Function

    Private Function OnChildWindow(ByVal hWnd As IntPtr, ByVal lParam As IntPtr) As Int32
        Dim oWin As ApiWindow = GetWindowIdentification(hWnd)
        If oWin.ClassName = m_ClassName Then m_Windows.Add(oWin)
        Return 1
    End Function

    Private Function GetWindowIdentification(ByVal hWnd As IntPtr) As ApiWindow
        ' Both buffers hold 256 characters, so a longer title is cut to fit, and a window with no
        ' title yields an empty MainWindowTitle.
        Dim sTitle As New StringBuilder(256)
        Dim sClass As New StringBuilder(256)
        GetWindowText(hWnd, sTitle, sTitle.Capacity)
        GetClassName(hWnd, sClass, sClass.Capacity)
        Dim oWin As New ApiWindow
        oWin.MainWindowTitle = sTitle.ToString
        oWin.ClassName = sClass.ToString
        oWin.hWnd = hWnd.ToInt32
        Return oWin
    End Function

End Class
