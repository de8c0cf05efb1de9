' Stand-in for the SHDocVw browser objects (see Xlib.vb): ShellWindows lists the open IEFrame
' windows of the X display as browsers.
Namespace Global.SHDocVw

    Public Interface WebBrowser_V1
        ReadOnly Property Document As Object
    End Interface

    Public Interface WebBrowser
        ReadOnly Property Document As Object
        ReadOnly Property HWND As Integer
    End Interface

    Public Interface ShellWindows
        Inherits IEnumerable
    End Interface

    Public Class ShellWindowsClass
        Implements ShellWindows

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Dim browsers As New ArrayList
            For Each window As IntPtr In Children(XRootWindow(Display(), XDefaultScreen(Display())))
                If ClassOf(window) = "IEFrame" Then browsers.Add(New InternetExplorer(window))
            Next
            Return browsers.GetEnumerator()
        End Function
    End Class

    ''' <summary>
    ''' One browser: HWND is its IEFrame window, Document the page it shows.
    ''' </summary>
    Public Class InternetExplorer
        Implements WebBrowser_V1, WebBrowser

        Private ReadOnly m_Frame As IntPtr

        Friend Sub New(ByVal frame As IntPtr)
            m_Frame = frame
        End Sub

        Public ReadOnly Property HWND As Integer Implements WebBrowser.HWND
            Get
                Return m_Frame.ToInt32
            End Get
        End Property

        Public ReadOnly Property Document As Object Implements WebBrowser_V1.Document, WebBrowser.Document
            Get
                Return New mshtml.HTMLDocument(m_Frame)
            End Get
        End Property
    End Class

End Namespace
