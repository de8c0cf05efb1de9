' The stand-in browser: InternetExplorer.exe TITLE PAGEWIDTH PAGEHEIGHT VIEWWIDTH VIEWHEIGHT opens
' an IEFrame window named TITLE whose view shows a page drawn in bands of colour 100 pixels high,
' each with its y written in it, and stays open until it is ended.
Module Program

    Private Function CreateWindow(ByVal display As IntPtr, ByVal parent As IntPtr, ByVal width As Integer, ByVal height As Integer, ByVal className As String, ByVal title As String) As IntPtr
        Dim window As IntPtr = XCreateSimpleWindow(display, parent, 0, 0, width, height, 0, IntPtr.Zero, New IntPtr(&HFFFFFF))
        Dim hint As New XClassHint With {.res_name = Runtime.InteropServices.Marshal.StringToHGlobalAnsi(className), .res_class = Runtime.InteropServices.Marshal.StringToHGlobalAnsi(className)}
        XSetClassHint(display, window, hint)
        If title <> "" Then XStoreName(display, window, title)
        Return window
    End Function

    Sub Main(ByVal args As String())
        Dim title As String = args(0)
        Dim pageWidth As Integer = CInt(args(1)), pageHeight As Integer = CInt(args(2))
        Dim viewWidth As Integer = CInt(args(3)), viewHeight As Integer = CInt(args(4))

        Dim display As IntPtr = XOpenDisplay(IntPtr.Zero)
        If display = IntPtr.Zero Then
            Console.Error.WriteLine("InternetExplorer: no X display")
            Environment.Exit(1)
        End If
        Dim screen As Integer = XDefaultScreen(display)
        Dim frame As IntPtr = CreateWindow(display, XRootWindow(display, screen), viewWidth, viewHeight, "IEFrame", title)
        Dim tabWindow As IntPtr = CreateWindow(display, frame, viewWidth, viewHeight, "TabWindowClass", title)
        Dim docView As IntPtr = CreateWindow(display, tabWindow, viewWidth, viewHeight, "Shell DocObject View", "")
        Dim view As IntPtr = CreateWindow(display, docView, viewWidth, viewHeight, "Internet Explorer_Server", "")
        Dim page As IntPtr = XCreateSimpleWindow(display, view, 0, 0, pageWidth, pageHeight, 0, IntPtr.Zero, IntPtr.Zero)

        ' The page is drawn once into its background, which the X server shows wherever it moves.
        Dim pixmap As IntPtr = XCreatePixmap(display, page, pageWidth, pageHeight, XDefaultDepth(display, screen))
        Dim gc As IntPtr = XCreateGC(display, pixmap, IntPtr.Zero, IntPtr.Zero)
        For y As Integer = 0 To pageHeight - 1 Step 100
            Dim band As Integer = y \ 100
            XSetForeground(display, gc, New IntPtr(((band * 12) Mod 256) << 16 Or ((255 - band * 12) And 255) << 8 Or 160))
            XFillRectangle(display, pixmap, gc, 0, y, pageWidth, 100)
            XSetForeground(display, gc, IntPtr.Zero)
            XDrawString(display, pixmap, gc, 10, y + 50, "y=" & y, Len("y=" & y))
        Next
        XSetWindowBackgroundPixmap(display, page, pixmap)

        For Each window As IntPtr In New IntPtr() {page, view, docView, tabWindow, frame}
            XMapWindow(display, window)
        Next
        XFlush(display)
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

End Module
