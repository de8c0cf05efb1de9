' Stand-in for the mshtml document objects (see Xlib.vb), over the stand-in browser's windows:
' the page's size is the page window's, the client area the view's, and the scroll offset is where
' the page window sits in the view.
Namespace Global.mshtml

    Public Interface IHTMLElement
        Function getAttribute(ByVal strAttributeName As String, Optional ByVal lFlags As Integer = 0) As Object
        Sub setAttribute(ByVal strAttributeName As String, ByVal AttributeValue As Object, Optional ByVal lFlags As Integer = 1)
    End Interface

    Public Interface IHTMLDocument2
        ReadOnly Property title As String
        ReadOnly Property body As IHTMLElement
    End Interface

    Public Interface IHTMLDocument3
        ReadOnly Property documentElement As IHTMLElement
    End Interface

    Public Interface IHTMLDocument5
        ReadOnly Property compatMode As String
    End Interface

    Public Class HTMLDocument
        Implements IHTMLDocument2, IHTMLDocument3, IHTMLDocument5

        Private ReadOnly m_Frame As IntPtr
        Private ReadOnly m_Element As HTMLElement

        Friend Sub New(ByVal frame As IntPtr)
            m_Frame = frame
            ' IEFrame > TabWindowClass > Shell DocObject View > Internet Explorer_Server > page
            Dim view As IntPtr = frame
            For i As Integer = 1 To 3
                view = Xlib.Children(view)(0)
            Next
            m_Element = New HTMLElement(view, Xlib.Children(view)(0))
        End Sub

        Public ReadOnly Property title As String Implements IHTMLDocument2.title
            Get
                ' Here the title is the frame window's caption with the suffix removed, whereas
                ' mshtml takes it from the page's own title element.
                Dim name As String = WindowName(m_Frame)
                If name.EndsWith(" - Microsoft Internet Explorer") Then name = name.Substring(0, name.Length - Len(" - Microsoft Internet Explorer"))
                Return name
            End Get
        End Property

        Public ReadOnly Property body As IHTMLElement Implements IHTMLDocument2.body
            Get
                ' Here body and documentElement give the same element; in mshtml they are separate
                ' objects, the body element and the html element.
                Return m_Element
            End Get
        End Property

        Public ReadOnly Property documentElement As IHTMLElement Implements IHTMLDocument3.documentElement
            Get
                Return m_Element
            End Get
        End Property

        Public ReadOnly Property compatMode As String Implements IHTMLDocument5.compatMode
            Get
                ' Fixed in this stub; mshtml gives BackCompat for a page shown in quirks mode.
                Return "CSS1Compat"
            End Get
        End Property
    End Class

    Public Class HTMLElement
        Implements IHTMLElement

        Private ReadOnly m_View, m_Page As IntPtr
        Private ReadOnly m_Attributes As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(ByVal view As IntPtr, ByVal page As IntPtr)
            m_View = view
            m_Page = page
        End Sub

        Public Function getAttribute(ByVal strAttributeName As String, Optional ByVal lFlags As Integer = 0) As Object Implements IHTMLElement.getAttribute
            Dim page As Integer() = Geometry(m_Page), view As Integer() = Geometry(m_View)
            Select Case LCase(strAttributeName)
                Case "scrollwidth" : Return page(2)
                Case "scrollheight" : Return page(3)
                Case "clientwidth" : Return view(2)
                Case "clientheight" : Return view(3)
                Case "scrollleft" : Return -page(0)
                Case "scrolltop" : Return -page(1)
            End Select
            Dim value As Object = Nothing
            m_Attributes.TryGetValue(strAttributeName, value)
            Return value
        End Function

        ''' <summary>
        ''' Scrolling moves the page window, clamped at the page's end as a browser does, and
        ''' returns once the X server has done it.
        ''' </summary>
        Public Sub setAttribute(ByVal strAttributeName As String, ByVal AttributeValue As Object, Optional ByVal lFlags As Integer = 1) Implements IHTMLElement.setAttribute
            Dim page As Integer() = Geometry(m_Page), view As Integer() = Geometry(m_View)
            Select Case LCase(strAttributeName)
                Case "scrollleft"
                    XMoveWindow(Display(), m_Page, -Math.Max(0, Math.Min(CInt(AttributeValue), page(2) - view(2))), page(1))
                    XSync(Display(), 0)
                Case "scrolltop"
                    XMoveWindow(Display(), m_Page, page(0), -Math.Max(0, Math.Min(CInt(AttributeValue), page(3) - view(3))))
                    XSync(Display(), 0)
                Case Else
                    m_Attributes(strAttributeName) = AttributeValue
            End Select
        End Sub
    End Class

End Namespace
