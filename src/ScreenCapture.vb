' Copies the pixels of the desktop or of a given window into a .NET Image through GDI calls.
' CaptureWindow does the work: it reads the window's rectangle for the size, copies from the
' window's device context into a bitmap selected into a compatible memory context, frees the GDI
' handles, and wraps the result with Bitmap.FromHbitmap. CaptureScreen feeds it the desktop window
' handle. The two file methods save the captured Image in the caller's format and then dispose it.
Imports System
Imports System.Drawing.Imaging
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Text
'*************************************************************************************************************************************
'******POTENTIAL TO VIEW SCREEN CAPTURE******
'*************************************************************************************************************************************
Public Class ScreenCapture
	''' <summary>
	''' Raster operation for BitBlt that copies source pixels unchanged onto the destination.
	''' </summary>
	Private Const SRCCOPY As Int32 = &HCC0020


	Public Structure PicBox
		Public width As Int32
		Public height As Int32
		Public top As Int32
		Public left As Int32
	End Structure

	''' <summary>
	''' Laid out like the Win32 RECT so GetWindowRect can fill it by reference; values are screen
	''' coordinates, and right and bottom lie one past the window's edge.
	''' </summary>
	Structure RECT
		Public left As Int32
		Public top As Int32
		Public right As Int32
		Public bottom As Int32
	End Structure

	Private Declare Function BitBlt Lib "gdi32" Alias "BitBlt" (ByVal hObject As IntPtr, _
		ByVal nXDest As Int32, ByVal nYDest As Int32, ByVal nWidth As Int32, ByVal nHeight As Int32, _
		ByVal hObjectSource As IntPtr, ByVal nXSrc As Int32, ByVal nYSrc As Int32, ByVal dwRop As Int32) As Boolean
	Private Declare Function CreateCompatibleBitmap Lib "gdi32" Alias "CreateCompatibleBitmap" (ByVal hDC As IntPtr, ByVal nWidth As Int32, ByVal nHeight As Int32) As IntPtr
	Private Declare Function CreateCompatibleDC Lib "gdi32" Alias "CreateCompatibleDC" (ByVal hDC As IntPtr) As IntPtr
	Private Declare Function DeleteDC Lib "gdi32" Alias "DeleteDC" (ByVal hDC As IntPtr) As Boolean
	Private Declare Function DeleteObject Lib "gdi32" Alias "DeleteObject" (ByVal hObject As IntPtr) As Boolean
	Private Declare Function SelectObject Lib "gdi32" Alias "SelectObject" (ByVal hDC As IntPtr, ByVal hObject As IntPtr) As IntPtr
	Private Declare Function GetDesktopWindow Lib "user32" Alias "GetDesktopWindow" () As IntPtr
	Private Declare Function GetWindowDC Lib "user32" Alias "GetWindowDC" (ByVal hWnd As IntPtr) As IntPtr
	Private Declare Function ReleaseDC Lib "user32" Alias "ReleaseDC" (ByVal hWnd As IntPtr, ByVal hDC As IntPtr) As IntPtr
	Private Declare Function GetWindowRect Lib "user32" Alias "GetWindowRect" (ByVal hWnd As IntPtr, ByRef rect As RECT) As IntPtr
	''' <summary>
	''' Public so callers can get a handle to pass to CaptureWindow or CaptureWindowToFile.
	''' </summary>
	Public Declare Function GetForegroundWindow Lib "user32" Alias "GetForegroundWindow" () As IntPtr
	Private Declare Function GetActiveWindow Lib "user32" Alias "GetActiveWindow" () As IntPtr
	Private Declare Auto Function GetWindowText Lib "user32" Alias "GetWindowText" (ByVal hWnd As IntPtr, ByVal lpString As System.Text.StringBuilder, ByVal cch As Integer) As Integer


	''' <summary>
	''' CaptureScreen takes the desktop handle from this nested class; CaptureWindow calls the outer
	''' class's own declarations.
	''' </summary>
	Private Class User32
		Public Declare Function GetDesktopWindow Lib "user32" Alias "GetDesktopWindow" () As IntPtr
		Public Declare Function GetWindowDC Lib "user32" Alias "GetWindowDC" (ByVal hwnd As IntPtr) As IntPtr
		Public Declare Function ReleaseDC Lib "user32" Alias "ReleaseDC" (ByVal hwnd As IntPtr, ByVal hdc As IntPtr) As IntPtr
	End Class

	Private Class GDI32
		Public Declare Function BitBlt Lib "gdi32" Alias "BitBlt" (ByVal hDestDC As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hSrcDC As IntPtr, ByVal xSrc As Integer, ByVal ySrc As Integer, ByVal dwRop As Integer) As Boolean
		Public Declare Function CreateCompatibleBitmap Lib "gdi32" Alias "CreateCompatibleBitmap" (ByVal hdc As IntPtr, ByVal nWidth As Integer, ByVal nHeight As Integer) As IntPtr
		Public Declare Function CreateCompatibleDC Lib "gdi32" Alias "CreateCompatibleDC" (ByVal hdc As IntPtr) As IntPtr
		Public Declare Function DeleteDC Lib "gdi32" Alias "DeleteDC" (ByVal hdc As IntPtr) As Boolean
		Public Declare Function DeleteObject Lib "gdi32" Alias "DeleteObject" (ByVal hObject As IntPtr) As Boolean
		Public Declare Function SelectObject Lib "gdi32" Alias "SelectObject" (ByVal hdc As IntPtr, ByVal hObject As IntPtr) As IntPtr
	End Class

	Public Function CaptureScreen() As System.Drawing.Image
		Return CaptureWindow(User32.GetDesktopWindow())
	End Function

	''' <summary>
	''' The handle must name a window, and its GetWindowDC context covers the whole window, title
	''' bar and borders included. The bitmap is selected into the memory context before BitBlt so
	''' the copy lands in it. The old selection is restored before that context is deleted.
	''' </summary>
	Public Function CaptureWindow(ByVal handle As IntPtr) As Image

	Dim hDC As IntPtr
    Dim hMemDC As IntPtr
    Dim hBitmap As IntPtr
    Dim hOldBitmap As IntPtr
    Dim nHeight, nWidth As Integer
    Dim r As RECT
    Dim hWndDC As IntPtr


    ' get the window device context
            hWndDC = GetWindowDC(handle)

    '--create title------------------
    Dim Caption As New System.Text.StringBuilder(256)
            GetWindowText(handle, Caption, Caption.Capacity)
    If Caption.ToString = "DorteLix" Then

            Dim parent01 As Short = 1
    End If
            
    ' get the area of this window
            r = New RECT()

            ' Only the size of the rectangle is used; BitBlt reads from 0,0 of the window's own
            ' context, not from screen coordinates.
            Call GetWindowRect(handle, r)


    ' For example, left 100 and right 900 give a width of 800 pixels; the height comes the same
    ' way from top and bottom.
    nWidth = (r.right - r.left)
    nHeight = (r.bottom - r.top)

            
    ' create a device context we can copy to
            hMemDC = CreateCompatibleDC(hWndDC)
            
    ' create a bitmap we can copy it too
    hBitmap = CreateCompatibleBitmap(hWndDC, nWidth, nHeight)

    ' select the bitmap object
    hOldBitmap = SelectObject(hMemDC, hBitmap)

    ' bitblt over
    Call BitBlt(hMemDC, 0, 0, nWidth, nHeight, hWndDC, 0, 0, SRCCOPY)

            ' restore selection
            Call SelectObject(hMemDC, hOldBitmap)

            ' clean up 
            Call DeleteDC(hMemDC)
            ' Must be given the same handle that GetWindowDC was called with.
            Call ReleaseDC(handle, hWndDC)

			' get a .NET image object for it
			Dim cImage As Image

			' FromHbitmap makes a GDI+ copy of the pixels, which is why hBitmap can be deleted
			' right after.
			cImage = Bitmap.FromHbitmap(hBitmap)
			' free up the Bitmap object
			Call DeleteObject(hBitmap)

			Return cImage
        
        End Function

	''' <summary>
	''' The Finally block disposes the image even when Save throws; the exception still reaches the
	''' caller.
	''' </summary>
	Public Sub CaptureWindowToFile(ByVal handle As IntPtr, ByVal filename As String, ByVal format As System.Drawing.Imaging.ImageFormat)
		Dim img As Image = CaptureWindow(handle)
		Try
			img.Save(filename, format)
		Finally
			img.Dispose()
		End Try
		

	End Sub

	''' <summary>
	''' Same as CaptureWindowToFile, using the desktop capture.
	''' </summary>
	Public Sub CaptureScreenToFile(ByVal filename As String, ByVal format As System.Drawing.Imaging.ImageFormat)
        Dim img As Image = CaptureScreen()

        Try
            img.Save(filename, format)
        Finally
            img.Dispose()
        End Try
    End Sub
End Class
