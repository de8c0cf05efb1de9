' Captures the window that has focus, saves it as an image at a temporary .jpg path, uploads it
' through a web service and reports each step to a Form1 through delegates run with Invoke. Run
' calls processScreen, which reads the foreground window's title and looks for tab child windows
' to work out a page title. It then searches the open shell windows for a browser whose handle and
' document title match. A matching browser is scrolled and captured tile by tile into one stitched
' bitmap by PerformScrollCapture; any other window is captured whole. processManual skips the
' capture and uploads a file the user chose. Every form update happens only when InvokeRequired is
' true, so these methods report to the form only when called off its UI thread.
#Region " Option Statements "

Option Explicit On

#End Region

#REgion " Imports "

Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Web
Imports System.Drawing.Imaging
Imports mshtml
Imports System.IO
Imports SHDocVw

#End Region

''' <summary>
''' Holds one form and a delegate bound to each of its update methods. All progress, log and result
''' output goes through these delegates, so a form must be given at construction before any other
''' member is used.
''' </summary>
Public Class process

    ' Setup
    Public Const GW_CHILD As Integer = 5
    ''' <summary>
    ''' GW_CHILD (5) and GW_HWNDNEXT (2) are the standard GetWindow commands for "first child" and
    ''' "next sibling below". PerformScrollCapture uses them to walk from the browser frame down to
    ''' its rendering window.
    ''' </summary>
    Public Const GW_HWNDNEXT As Integer = 2

    ' Declare DllLinit Functions
    Public Declare Function GetForegroundWindow Lib "user32" () As IntPtr
    ''' <summary>
    ''' sWindowTitle is typed IntPtr, so passing Nothing sends a zero pointer and the search matches
    ''' a child of the given class whatever its title is.
    ''' </summary>
    <DllImport("user32.dll", CharSet:=CharSet.Auto)> _
    Public Shared Function FindWindowEx(ByVal parent As IntPtr, _
      ByVal [next] As IntPtr, ByVal sClassName As String, ByVal sWindowTitle _
      As IntPtr) As IntPtr
    End Function
    <DllImport("user32.dll", ExactSpelling:=True, CharSet:=CharSet.Auto)> _
    Public Shared Function GetWindow(ByVal hWnd As IntPtr, _
       ByVal uCmd As Integer) As IntPtr
    End Function
    ''' <summary>
    ''' Declared as a Sub, so the length GetClassName returns is dropped. Callers read the class
    ''' name from the StringBuilder, which holds at most nMaxCount characters.
    ''' </summary>
    <DllImport("user32")> _
    Public Shared Sub GetClassName(ByVal hwnd As IntPtr, ByVal lpString As StringBuilder, ByVal nMaxCount As Integer)
    End Sub
    ''' <summary>
    ''' With flags 0, PrintWindow draws the whole window into the given device context, even where
    ''' other windows cover it.
    ''' </summary>
    <DllImport("user32.dll")> _
    Private Shared Function PrintWindow(ByVal hwnd As IntPtr, ByVal hdcBlt As IntPtr, ByVal nFlags As Integer) As Boolean
    End Function
    ''' <summary>
    ''' Frees a GDI handle such as the HBITMAP from Bitmap.GetHbitmap, which the garbage collector
    ''' does not release.
    ''' </summary>
    <DllImport("gdi32.dll")> _
    Private Shared Function DeleteObject(ByVal hObject As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' Entry point for one screen capture. The Finally block sends "stop" even when processScreen
    ''' throws, so the icon's start and stop calls stay paired.
    ''' </summary>
    Public Sub Run()
        Try
            If m_MyForm.InvokeRequired = True Then
                Dim aryFlash() As String = {"start"}
                ' Casting the one-element String array to Object() makes it the argument list, so
                ' flashIcon receives the single string "start".
                m_MyForm.Invoke(m_flashIconDelegate, CType(aryFlash, Object()))
            End If
            updateLogText("(001) Executing process")
            processScreen()
        Catch ex As Exception
        Finally
            If m_MyForm.InvokeRequired = True Then
                Dim aryFlash() As String = {"stop"}
                m_MyForm.Invoke(m_flashIconDelegate, CType(aryFlash, Object()))
            End If
        End Try
    End Sub

    Public Sub testing()
        Dim stest As String = "testing"
    End Sub

    ' Delegate declarations
    Private Delegate Sub ClearDisplayDelegateType()
    Private Delegate Sub ShowTheFormDelegateType()
    Private Delegate Sub DisplayUpdateDelegateType(ByVal sText As String)
    Private Delegate Sub FullPathUpdateDelegateType(ByVal sText As String)
    ''' <summary>
    ''' Callers pass the image path, then the width and height as text, in that order.
    ''' </summary>
    Private Delegate Sub DisplayCapturedImageDelegateType(ByRef sThisTempFile As String, ByRef sThisWidth As String, ByRef sThisHeight As String)
    Private Delegate Sub processingCompleteDelegateType()
    Private Delegate Sub updateLogDelegateType(ByVal sText As String)
    Private Delegate Sub flashIcon(ByVal sAction As String)

    ' Delegate instantiation
    Private m_MyForm As Form1
    Private m_ClearDisplayDelegate As ClearDisplayDelegateType
    Private m_DisplayUpdateDelegate As DisplayUpdateDelegateType
    Private m_FullPathUpdateDelegate As FullPathUpdateDelegateType
    Private m_ShowTheFormDelegate As ShowTheFormDelegateType
    Private m_DisplayCapturedImageDelegate As DisplayCapturedImageDelegateType
    Private m_processingCompleteDelegate As processingCompleteDelegateType
    Private m_updateLogDelegate As updateLogDelegateType
    Private m_flashIconDelegate As flashIcon

    ''' <summary>
    ''' Binds every delegate to the given form instance. Invoke later marshals each call to the
    ''' thread that owns that form.
    ''' </summary>
    Public Sub New(ByVal MyForm As Form1)
        m_MyForm = MyForm
        m_ClearDisplayDelegate = AddressOf MyForm.ClearDisplay
        m_ShowTheFormDelegate = AddressOf MyForm.ShowTheForm
        m_DisplayUpdateDelegate = AddressOf MyForm.UpdateDisplay
        m_FullPathUpdateDelegate = AddressOf MyForm.UpdateFullPath
        m_DisplayCapturedImageDelegate = AddressOf MyForm.DisplayCapturedImage
        m_processingCompleteDelegate = AddressOf MyForm.processingComplete
        m_updateLogDelegate = AddressOf MyForm.UpdateLog
        m_flashIconDelegate = AddressOf MyForm.flashIcon
    End Sub

    ' manual filename
    Private _sManualFilename As String
    ''' <summary>
    ''' Path read by processManual. When it is empty, processManual does nothing.
    ''' </summary>
    Public Property sManualFilename() As String
        Get
            Return _sManualFilename
        End Get
        Set(ByVal Value As String)
            _sManualFilename = Value
        End Set
    End Property

    ''' <summary>
    ''' Uploads the file named in sManualFilename without capturing anything. It reads the image
    ''' size, uploads, then shows the short name and the image on the form. For an empty filename
    ''' the Else branch only sets a local.
    ''' </summary>
    Public Sub processManual()

        'http://www.codeproject.com/KB/winforms/delegatevoidparams.aspx

        If _sManualFilename > "" Then
            Try
                ' The display is cleared and the form shown before anything else, so the later
                ' status messages land on a fresh display.
                If m_MyForm.InvokeRequired = True Then m_MyForm.Invoke(m_ClearDisplayDelegate)
                If m_MyForm.InvokeRequired = True Then m_MyForm.Invoke(m_ShowTheFormDelegate)

                ' Grab image size
                Dim oTempImage As Image
                Dim iWidth As Integer
                Dim iHeight As Integer
                ' The image is loaded only to read its size. Disposing it at once releases the
                ' lock Image.FromFile holds on the file, so the upload can then open the file for
                ' reading. A missing or non-image file throws here and ends in the Catch below.
                oTempImage = Image.FromFile(_sManualFilename)
                iWidth = oTempImage.Width
                iHeight = oTempImage.Height
                oTempImage.Dispose()

                Dim oTempFileInfo As New FileInfo(_sManualFilename)
                If m_MyForm.InvokeRequired = True Then
                    Dim aryDisplayUpdate() As String = {"Uploading File..."}
                    m_MyForm.Invoke(m_DisplayUpdateDelegate, CType(aryDisplayUpdate, Object()))
                End If
                ' A False result comes back from DoFileUploadViaWebService itself, with no
                ' exception, and is reported as error 3002. Only exceptions raised elsewhere in
                ' this Try reach the 3003 message.
                If DoFileUploadViaWebService(oTempFileInfo) = True Then
                    If m_MyForm.InvokeRequired = True Then
                        Dim aryDisplayUpdate() As String = {"Completed uploading file."}
                        m_MyForm.Invoke(m_DisplayUpdateDelegate, CType(aryDisplayUpdate, Object()))
                    End If

                    Dim sShortFilename As String
                    sShortFilename = JustFilename(_sManualFilename)

                    If m_MyForm.InvokeRequired = True Then
                        Dim aryPathUpdate() As String = {sShortFilename}
                        m_MyForm.Invoke(m_FullPathUpdateDelegate, CType(aryPathUpdate, Object()))
                    End If

                    If m_MyForm.InvokeRequired = True Then
                        ' The original path is passed, not a copy, so the form shows the file the
                        ' user picked.
                        Dim aryDisplayImage() As String = {_sManualFilename, iWidth.ToString, iHeight.ToString}
                        m_MyForm.Invoke(m_DisplayCapturedImageDelegate, CType(aryDisplayImage, Object()))
                    End If
                Else
                    Dim sTestString As String = "debug stop"
                    If m_MyForm.InvokeRequired = True Then
                        Dim aryDisplayUpdate() As String = {"Error 3002 - Image Not Uploaded"}
                        m_MyForm.Invoke(m_DisplayUpdateDelegate, CType(aryDisplayUpdate, Object()))
                    End If
                End If
            Catch ex As Exception
                ' Every exception in the Try lands here, from image loading to form calls, and
                ' each is reported with the same "not a valid .jpg image" text.
                If m_MyForm.InvokeRequired = True Then
                    Dim aryDisplayUpdate() As String = {"Error 3003 - the selected file is not a valid .jpg image"}
                    m_MyForm.Invoke(m_DisplayUpdateDelegate, CType(aryDisplayUpdate, Object()))
                End If
            End Try
        Else
            Dim sTmp As String = "break"
        End If
    End Sub

    ''' <summary>
    ''' Does the full capture in steps: get a temp path, identify the foreground window and a title
    ''' to match, refuse to capture this application's own form, find a matching browser, capture,
    ''' then upload. The numbered log texts mark how far it got. The outer Try covers creating the
    ''' temp name and the ScreenCapture. The inner Try covers everything after that.
    ''' </summary>
    Private Sub processScreen()
        updateLogText("(002) Process Started")
        If m_MyForm.InvokeRequired = True Then m_MyForm.Invoke(m_ClearDisplayDelegate)
        updateLogText("(003) Cleared 'main' display")

        Dim oScreen As ScreenCapture
        Dim oImage As System.Drawing.Image
        Dim sTempFile As String
        Dim iWidth As Integer
        Dim iHeight As Integer
        Try
            Try
                ' GetTempFileName creates an empty .tmp file. It is deleted and the extension
                ' changed so the capture is saved as a new file. For example, "...\tmpA1B2.tmp"
                ' becomes "...\tmpA1B2.jpg". If this fails, only the log records it and sTempFile
                ' stays unset.
                sTempFile = System.IO.Path.GetTempFileName()
                File.Delete(sTempFile)
                sTempFile = sTempFile.Replace(".tmp", ".jpg")
                updateLogText("(004a) Acquired temp file name")
            Catch ex As Exception
                updateLogText("(004b) Unable to acquire temp file name")
            End Try

            oScreen = New ScreenCapture

            Try
            ' Comparing ptSelf with ptFore further down stops the application from capturing
            ' itself when its own form has focus.
            Dim ptSelf As IntPtr = Me.m_MyForm.Handle
            Dim ptFore As IntPtr = GetForegroundWindow()
            Dim ptCurrent As IntPtr = ptFore

            updateLogText("(005) WHTC determined")

            If m_MyForm.InvokeRequired = True Then
                Dim aryDisplayUpdate() As String = {"Processing started"}
                m_MyForm.Invoke(m_DisplayUpdateDelegate, CType(aryDisplayUpdate, Object()))
            End If

            Dim oWins As New WindowsEnumerator
            ' Only the title of the first window returned is kept, because the loop exits after
            ' one pass. That title is compared with tab titles below.
            Dim myTopLevelWindows As ArrayList = oWins.GetTopLevelWindows(ptCurrent.ToInt32)
            Dim oAppWin As ApiWindow
            Dim sTestTitle As String = ""
            Dim sTitleMatch As String = ""

            ' Try to match and find top .title of WHTC
            For Each oAppWin In myTopLevelWindows
                sTestTitle = oAppWin.MainWindowTitle
                Exit For
            Next oAppWin

            If Len(sTestTitle) > 0 Then
                updateLogText("(006a) Title Found")
            Else
                updateLogText("(006b) Title Not Found")
            End If

            ' Get Ready to loop thru children under Top-Level = "TabWindowClass"
            Dim myChildWindows As ArrayList
            ' A non-empty list of children of class "TabWindowClass" is taken to mean a tabbed
            ' browser. An empty list sends the code to the single-window title handling.
            myChildWindows = oWins.GetChildWindows(ptCurrent.ToInt32, "TabWindowClass")

            If myChildWindows.Count > 0 Then

                updateLogText("(007a) Processing 'Tabbed Browser'")
                updateLogText("(007a.1) Children Found: " & myChildWindows.Count.ToString)

                Dim oChildWin As ApiWindow
                For Each oChildWin In myChildWindows

                    ' does this hwndChildBrowser.MainWindowTitle = sTestTitle then set some variable to it
                    ' remember the variable "sTestTitle" is the Title of the WHTC
                    ' remember the variable "oChildWin.MainWindowTitle" is the title of the CURRENT tab
                    '    If this variable is set to something, its probably the CURRENT TAB TO CAPTURE
                    '    when the MainWindowTitle of the CURRENT tab is equal to the .Title of the WHTC
                    '    The MainWindowTitle of CurrentTab will be equal to the .Title of WHTC
                    '    when the CurrentTab is NOT set as the activeTab. If it IS the ActiveTab,
                    '    the word "MICROSOFT INTERNET EXPLORER:" will prefix the CurrentTab.Title,
                    '    making the .Title of CurrentTab to not be equal to the .Title of WHTC

                    If sTestTitle = oChildWin.MainWindowTitle Then
                        ' The title match is recorded inside the InvokeRequired block, so it is
                        ' set only when running off the UI thread. If several tabs match, the last
                        ' one wins.
                        If m_MyForm.InvokeRequired = True Then
                            Dim aryDisplayUpdate() As String = {oChildWin.ClassName & "::" & oChildWin.MainWindowTitle & "::" & oChildWin.hWnd.ToString}
                            m_MyForm.Invoke(m_DisplayUpdateDelegate, CType(aryDisplayUpdate, Object()))
                            ' Just in case the active-tab is the one that is currently being captured,
                            sTitleMatch = oChildWin.MainWindowTitle
                        End If
                    End If

                Next oChildWin

            Else
                updateLogText("(007b) Processing non-tab browser")
                ' Strips the browser suffix from every place it appears, ignoring case. For
                ' example, "News - Microsoft Internet Explorer" becomes "News", which can then
                ' equal a document title.
                sTitleMatch = Replace(sTestTitle, " - Microsoft Internet Explorer", "", 1, -1, CompareMethod.Text)
            End If

            If Len(sTitleMatch) > 0 Then
                updateLogText("(008a) Title II Found")
            Else
                updateLogText("(008b) Title II Not Found")
            End If

            oWins = Nothing

            Dim sDebugStop As String = "break"
            ' Exit Sub here returns before the processingComplete notification at the end of the
            ' method.
            If ptFore.ToInt32 <> ptSelf.ToInt32 Then
                updateLogText("(009a) Self Check Completed (continuing)")
            Else
                updateLogText("(009b) Self Check Completed (exiting)")
                If m_MyForm.InvokeRequired = True Then
                    Dim aryDisplayUpdate() As String = {"Error - unable to capture self.  Set focus to desired window (click on it), then press hotkeys again."}
                    m_MyForm.Invoke(m_DisplayUpdateDelegate, CType(aryDisplayUpdate, Object()))
                End If
                Exit Sub
            End If

            Dim bro As SHDocVw.WebBrowser = Nothing
            Try
                ' ShellWindows lists every open shell and browser window. Each entry is checked
                ' for a handle equal to the foreground window and then for a matching document
                ' title.
                Dim sw As SHDocVw.ShellWindows = New SHDocVw.ShellWindowsClass()

                Dim intCounter As Integer = 1
                Dim oBrowser As SHDocVw.WebBrowser_V1
                Dim ptTest As Integer
                For Each oBrowser In sw
                    updateLogText("(010) Process Iteration: " & intCounter.ToString)
                    Try
                        ' typically an error is thrown when using this here
                        ' "ptTest = CType( webBrowser.HWND, IntPtr).ToInt32" works above....???
                        ptTest = IntPtr.op_Explicit(CObj(oBrowser).HWND).ToInt32
                    Catch ex As Exception
                        ptTest = 0
                    End Try
                    If ptTest = ptFore.ToInt32 Then
                        updateLogText("(011) Found a Top-Level Match")
                        Try
                            ' Only the first 95 characters are compared. Two titles that differ
                            ' only after character 95 count as a match, and an empty sTitleMatch
                            ' matches only an empty document title.
                            If Mid(oBrowser.Document.Title, 1, 95) = Mid(sTitleMatch, 1, 95) Then
                                updateLogText("(012) Found a Sub-Level Match")
                                bro = CType(oBrowser, SHDocVw.WebBrowser)
                                updateLogText("(013) BO Created")
                                Exit For
                            End If
                        Catch exNon As Exception
                            ' Reading Document.Title throws for a window with no HTML document.
                            ' The search then stops with bro still Nothing, so the whole-window
                            ' capture is used.
                            updateLogText("(012)(013) Processing a NON-Browser Window")
                            Exit For
                        End Try
                    End If
                    intCounter += 1
                Next oBrowser
            Catch ex As Exception
                Dim sEx As String = ex.ToString
                updateLogText("(010)(011)(012)(013) Error condition encountered: " & ex.ToString)
            End Try

            If bro Is Nothing Then
                updateLogText("(014a) Processing Current Window (non-ie)")
                ' Without a matching browser, the foreground window is captured as shown. The
                ' watermark step writes the result to sTempFile.
                oImage = oScreen.CaptureWindow(ptFore)
                updateLogText("(015a) Image Captured")
                Dim objWatermark As New watermark
                If objWatermark.ProcessImage(CType(oImage, Bitmap), sTempFile) = True Then
                Else

                End If
                updateLogText("(016a) Image (temp) saved.")
                If m_MyForm.InvokeRequired = True Then
                    Dim aryDisplayUpdate() As String = {"Window (non-browser) Captured."}
                    m_MyForm.Invoke(m_DisplayUpdateDelegate, CType(aryDisplayUpdate, Object()))
                End If
                ' Width and height are read before the image is disposed, because they are passed
                ' to the form after the upload.
                iWidth = oImage.Width
                iHeight = oImage.Height

                oImage.Dispose()

                updateLogText("(017a) Released BO")
            Else
                updateLogText("(014b) Processing Current Window (IE)")
                updateLogText("temp file: " & sTempFile)

                ' PerformScrollCapture fills iWidth and iHeight through ByRef and writes the
                ' stitched image to sTempFile. A False result is shown as an error, but the upload
                ' is still attempted.
                If PerformScrollCapture(bro, sTempFile, iWidth, iHeight) = True Then
                    If m_MyForm.InvokeRequired = True Then
                        Dim aryDisplayUpdate() As String = {"Window (ie browser) Captured."}
                        m_MyForm.Invoke(m_DisplayUpdateDelegate, CType(aryDisplayUpdate, Object()))
                    End If
                Else
                    If m_MyForm.InvokeRequired = True Then
                        Dim aryDisplayUpdate() As String = {"ERROR:  Unable to successfully capture window (ie browser)"}
                        m_MyForm.Invoke(m_DisplayUpdateDelegate, CType(aryDisplayUpdate, Object()))
                    End If
                End If
            End If

            ' upload the eCapture (temp) file
            Dim oTempFileInfo As New FileInfo(sTempFile)
            ' The upload runs for both capture paths. If no file was written,
            ' DoFileUploadViaWebService finds nothing and returns False, which leads to error 022.
            If m_MyForm.InvokeRequired = True Then
                Dim aryDisplayUpdate() As String = {"Uploading File..."}
                m_MyForm.Invoke(m_DisplayUpdateDelegate, CType(aryDisplayUpdate, Object()))
            End If
            If DoFileUploadViaWebService(oTempFileInfo) = True Then
                If m_MyForm.InvokeRequired = True Then
                    Dim aryDisplayUpdate() As String = {"Completed uploading file."}
                    m_MyForm.Invoke(m_DisplayUpdateDelegate, CType(aryDisplayUpdate, Object()))
                End If
                updateLogText("(024) Upload Function Complete")

                Dim sShortFilename As String
                sShortFilename = JustFilename(sTempFile)

                If m_MyForm.InvokeRequired = True Then
                    Dim aryPathUpdate() As String = {sShortFilename}
                    m_MyForm.Invoke(m_FullPathUpdateDelegate, CType(aryPathUpdate, Object()))
                End If

                Dim sServerLocation As String
                ' The server location is built only for the log, by adding the short temp file
                ' name to a fixed base path.
                sServerLocation = "http://uploads.example/ws/_uploads/demo/" & sShortFilename
                updateLogText("(025) Full Path to Uploaded File: " & sServerLocation)

                If m_MyForm.InvokeRequired = True Then
                    Dim aryDisplayImage() As String = {sTempFile, iWidth.ToString, iHeight.ToString}
                    m_MyForm.Invoke(m_DisplayCapturedImageDelegate, CType(aryDisplayImage, Object()))
                End If
            Else
                Dim sTestString As String = "debug stop"
                updateLogText("(022) Error: Image Not Uploaded")
                If m_MyForm.InvokeRequired = True Then
                    Dim aryDisplayUpdate() As String = {"Error 022 - Image Not Uploaded"}
                    m_MyForm.Invoke(m_DisplayUpdateDelegate, CType(aryDisplayUpdate, Object()))
                End If
            End If

            Catch exx As System.Exception
                ' Catches failures from the title search through the upload, so the
                ' processingComplete call below is still reached.
                updateLogText("(200) Exception Encountered: " & exx.ToString)
                Dim sError As String = exx.ToString
            End Try
        Catch ex As Exception
            updateLogText("(100) Error Encountered: " & ex.ToString)
        End Try

        ' Sent after every path that gets this far, including failures caught above, so the form
        ' can leave its processing state.
        If m_MyForm.InvokeRequired = True Then m_MyForm.Invoke(m_processingCompleteDelegate)
    End Sub

    ''' <summary>
    ''' In standards mode the document's scroll and client metrics sit on the html element. In
    ''' BackCompat (quirks) mode, or with no documentElement, they sit on body, so the attribute is
    ''' read from whichever element applies.
    ''' </summary>
    Private Function GetDocumentAttribute(ByVal theHTMLDocument As IHTMLDocument2, ByVal theAttributeName As String) As Object
        Dim theHTMLDocument3 As IHTMLDocument3
        Dim theHTMLDocument5 As IHTMLDocument5 = CType(theHTMLDocument, IHTMLDocument5)
        theHTMLDocument3 = CType(theHTMLDocument, IHTMLDocument3)
        If Not theHTMLDocument3.documentElement Is Nothing AndAlso Not theHTMLDocument5.compatMode.Equals("BackCompat") Then
            Return theHTMLDocument3.documentElement.getAttribute(theAttributeName, 0)
        Else
            Return theHTMLDocument.body.getAttribute(theAttributeName, 0)
        End If
    End Function
    ''' <summary>
    ''' Uses the same element choice as GetDocumentAttribute, so a value written here (for example
    ''' scrollTop) is the one read back there.
    ''' </summary>
    Private Sub SetDocumentAttribute(ByVal theHTMLDocument As IHTMLDocument2, ByVal theAttributeName As String, ByVal theAttributeValue As Object)
        Dim theHTMLDocument3 As IHTMLDocument3
        Dim theHTMLDocument5 As IHTMLDocument5 = CType(theHTMLDocument, IHTMLDocument5)
        theHTMLDocument3 = CType(theHTMLDocument, IHTMLDocument3)
        If Not theHTMLDocument3.documentElement Is Nothing AndAlso Not theHTMLDocument5.compatMode.Equals("BackCompat") Then
            theHTMLDocument3.documentElement.setAttribute(theAttributeName, theAttributeValue, 0)
        Else
            theHTMLDocument.body.setAttribute(theAttributeName, theAttributeValue, 0)
        End If
    End Sub

    ''' <summary>
    ''' Captures a full web page larger than the window. It finds the browser's rendering child
    ''' window, then scrolls through a grid of screen-sized positions. Each view is printed into a
    ''' tile bitmap and drawn into one page-sized bitmap at the scroll offset the browser actually
    ''' applied. The result is saved through the watermark step, and its size is returned through
    ''' iWidth and iHeight.
    ''' </summary>
    Private Function PerformScrollCapture(ByRef m_browser As SHDocVw.WebBrowser, ByRef sTempPathAndFilename As String, ByRef iWidth As Integer, ByRef iHeight As Integer) As Boolean
        updateLogText("(015b) Processing ie browser")

        Try
            Dim bmp As Bitmap
            Dim bmpCombined As Bitmap
            Dim iSingleScreenX, iSingleScreenY, iPageHeight, iPageWidth, iClientHeight, iClientWidth, iFullScreenX, iFullScreenY, iLeft, iTop As Integer
            Dim htmlDoc As IHTMLDocument2 = CType(m_browser.Document, IHTMLDocument2)

            ' Scrolling is turned on for the body so that setting scrollTop and scrollLeft can
            ' move the view.
            htmlDoc.body.setAttribute("scroll", "yes", 0)

            iPageHeight = CInt(GetDocumentAttribute(htmlDoc, "scrollHeight"))
            iPageWidth = CInt(GetDocumentAttribute(htmlDoc, "scrollWidth"))
            iClientHeight = CInt(GetDocumentAttribute(htmlDoc, "clientHeight"))
            iClientWidth = CInt(GetDocumentAttribute(htmlDoc, "clientWidth"))

            iLeft = 0
            iTop = 0

            ' The negative offsets shift every tile 4 px left and 3 px up, and also shrink the
            ' combined bitmap. For example, a 1200 x 3000 page gives a 1196 x 2994 bitmap: 1200 -
            ' 4 wide, and 3000 - 3 - 3 high.
            Dim marginLeft As Integer = 4
            Dim marginTop As Integer = 3

            iLeft -= marginLeft
            iTop -= marginTop

            ' size image for a single screen dimensions
            bmp = New Bitmap(iClientWidth, iClientHeight, PixelFormat.Format16bppRgb555)
            ' size image for total page width x total page height
            bmpCombined = New Bitmap(iPageWidth + iLeft, (iPageHeight + iTop) - marginTop, PixelFormat.Format16bppRgb555)

            Dim grfCombined As Graphics = Graphics.FromImage(bmpCombined)

            iSingleScreenY = 0

            ' The walk below starts from the browser's top-level frame. It ends on the "Internet
            ' Explorer_Server" window, whose contents PrintWindow copies for each tile.
            Dim hWnd As IntPtr = CType(m_browser.HWND, IntPtr)
            Dim ptrChild As IntPtr = hWnd

            ' Get first Child, from that Child loop thru NextWindow
            ' to get to final winClass="TabWindowClass"
            '  From that Parent, get first Child
            '   From that Child, NextWindow until winClass="Shell DocObject View"
            '   From that Child, Loop thru childWindows with winClass="Internet Explorer_Server"
            '   Last of the series, winClass="Internet Explorer_Server", equals dimensions
            '    of total screen area, with relation to each of the single-screen captures

            ' 1) get the first "child" window
            ptrChild = GetWindow(ptrChild, GW_CHILD)
            updateLogText("(016b) CH determined")

            ' 2) change nothing, keep looping NextWindow(2) until
            '    winClass = "TabWindowClass"
            Dim strClassName As New System.Text.StringBuilder(256)
            ' When the first child's class contains "WorkerW", the search for the tab container is
            ' skipped and the sibling search for "Shell DocObject View" starts from that child.
            GetClassName(ptrChild, strClassName, 256)
            If strClassName.ToString.IndexOf("WorkerW", 0) = -1 Then

                ' A zero handle ends the loop. GetWindow returns zero after the last sibling, so
                ' this stops even when no "TabWindowClass" window exists.
                While CBool(ptrChild.ToInt32)
                    GetClassName(ptrChild, strClassName, 256)
                    If strClassName.ToString.IndexOf("TabWindowClass", 0) > -1 Then
                        updateLogText("(017b) TWC found")
                        Exit While
                    End If
                    ptrChild = GetWindow(ptrChild, GW_HWNDNEXT)
                End While

                ' 3) get this 'TabWindowClass' first child
                ptrChild = GetWindow(ptrChild, GW_CHILD)
                updateLogText("(018b) CW Instantiated")
            End If

            ' 4) change nothing, keep looping NextWindow(2) until
            '    winClass = "Shell DocObject View"
            While CBool(ptrChild.ToInt32)

                GetClassName(ptrChild, strClassName, 256)
                ' FindWindowEx takes the first "Internet Explorer_Server" child of the document
                ' view. That handle is the PrintWindow target for every tile.
                If strClassName.ToString.IndexOf("Shell DocObject View", 0) > -1 Then
                    ' 5) get the "child" window of "Shell DocObject View"
                    ' winClass of "Server" window hasn't been tested for multiple children
                    ptrChild = FindWindowEx(ptrChild, IntPtr.Zero, "Internet Explorer_Server", Nothing)

                    updateLogText("(019b) BDOH Found")
                    Exit While
                End If
                ptrChild = GetWindow(ptrChild, GW_HWNDNEXT)
            End While

            ' Counts vertical screens, scrolling as it goes. For a page 3000 high and a client
            ' area 800 high, the loop runs for 0, 1, 2 and 3, stops at 4 because 3000 is not
            ' greater than 3200, and the decrement leaves 3. That gives four rows. Each step is
            ' client height minus 5, so neighbouring tiles overlap by 5 px.
            While iPageHeight > (iSingleScreenY * iClientHeight)
                ' move down by a single screen's worth
                SetDocumentAttribute(htmlDoc, "scrollTop", (((iClientHeight - 5) * iSingleScreenY)))
                iSingleScreenY += 1
            End While
            ' decrement counter as we looped once too many
            iSingleScreenY -= 1

            iSingleScreenX = 0
            ' For each column, the requested scrollLeft is read back, because the browser clamps
            ' it. With a page 1200 wide and a client area 1000 wide, column 1 asks for 996, gets
            ' 200, and is drawn at 196 after the margin.
            While iPageWidth > (iSingleScreenX * iClientWidth)
                ' add left margin for each position
                SetDocumentAttribute(htmlDoc, "scrollLeft", ((iClientWidth - 4) * iSingleScreenX))
                iFullScreenX = CInt(GetDocumentAttribute(htmlDoc, "scrollLeft"))

                ' Rows are captured from the bottom up. The last row's scrollTop is clamped the
                ' same way as scrollLeft. For example, a request for 2385 becomes 2200 on a 3000
                ' page with an 800 client area, so the bottom tile still lines up with the page
                ' end.
                For iCurrentScreenY As Integer = iSingleScreenY To 0 Step -1

                    ' attach graphics handle for the image we want to take screenshot to
                    ' use them to get device content handle
                    Dim grfScreen As Graphics = Graphics.FromImage(bmp)
                    Dim hdcScreen As IntPtr = grfScreen.GetHdc()

                    SetDocumentAttribute(htmlDoc, "scrollTop", (((iClientHeight - 5) * iCurrentScreenY)))
                    iFullScreenY = CInt(GetDocumentAttribute(htmlDoc, "scrollTop"))

                    PrintWindow(ptrChild, hdcScreen, 0)

                    ' The device context is released before the bitmap is used again. GDI+ does
                    ' not allow other drawing on a bitmap while its HDC is held.
                    grfScreen.ReleaseHdc(hdcScreen)

                    grfScreen.Flush()
                    grfScreen.Dispose()

                    Dim hBitmap As IntPtr = bmp.GetHbitmap()
                    Dim ic As Image = Image.FromHbitmap(hBitmap)
                    DeleteObject(hBitmap)
                    ic.Dispose()

                    ' Each tile is drawn at the scroll offset the browser reported plus the
                    ' negative margins. Overlapping tiles simply overdraw earlier pixels.
                    grfCombined.DrawImage(bmp, iFullScreenX + iLeft, iFullScreenY + iTop)

                Next
                iSingleScreenX += 1
            End While

            ' 1st - clear the image that contains a screen-sized image
            bmp.Dispose()
            bmp = Nothing

            ' Flushing and disposing the Graphics finishes all drawing into bmpCombined before the
            ' watermark step reads it.
            grfCombined.Flush()
            grfCombined.Dispose()
            grfCombined = Nothing

            Dim objWatermark As New watermark
            If objWatermark.ProcessImage(bmpCombined, sTempPathAndFilename) = True Then
            Else

            End If

            ' The size is copied out before bmpCombined is disposed, because the caller needs it
            ' after this method returns.
            iWidth = bmpCombined.Width
            iHeight = bmpCombined.Height

            bmpCombined.Dispose()
            bmpCombined = Nothing

            updateLogText("(020b) Image (temp) created")

            If m_MyForm.InvokeRequired = True Then
                Dim aryDisplayUpdate() As String = {"Done (ie process)..."}
                m_MyForm.Invoke(m_DisplayUpdateDelegate, CType(aryDisplayUpdate, Object()))
            End If
            Return True
        Catch exIE As Exception
            ' Any failure in the walk, scroll or drawing ends here with False. No image is written
            ' in that case, unless the watermark step itself already ran.
            updateLogText("(021b) Exception encountered: " & exIE.ToString)
            If m_MyForm.InvokeRequired = True Then
                Dim aryDisplayUpdate() As String = {exIE.ToString}
                m_MyForm.Invoke(m_DisplayUpdateDelegate, CType(aryDisplayUpdate, Object()))
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Forwards a log line to the form only when InvokeRequired is true. Called on the form's own
    ''' thread, the text is dropped.
    ''' </summary>
    Private Sub updateLogText(ByVal sText As String)
        ' Write to log here
        If m_MyForm.InvokeRequired = True Then
            Dim aryDisplayUpdate() As String = {sText}
            m_MyForm.Invoke(m_updateLogDelegate, CType(aryDisplayUpdate, Object()))
        End If
    End Sub

    ' IMAGE FUNCTIONS
    ' = = = = = = = =

    Private Shared Function GetEncoderInfo(ByVal mimeType As [String]) As ImageCodecInfo
        ' Returns the first installed encoder whose MIME type equals the argument exactly, or
        ' Nothing when none does.
        For Each element As ImageCodecInfo In ImageCodecInfo.GetImageEncoders()
            If element.MimeType = mimeType Then
                Return element
            End If
        Next
        Return Nothing
    End Function

    ' WEB SERVICE UPLOAD IMAGE FUNCTION
    ' = = = = = = = = = = = = = = = =

    Private Function DoFileUploadViaWebService(ByVal oFileInfo As System.IO.FileInfo) As Boolean
        ' Reads the whole file into memory and sends it to the web service. It returns True only
        ' when the service reports success. A missing file, a failed call or a False reply all
        ' give False.
        Dim oPub As New com.bzbdigital.www.Service1
        ' Mode 1 uses the system default proxy with the current user's credentials. Mode 2 builds
        ' host:port from the form's settings with the given user name and password. Any other
        ' value sends the request with no proxy set.
        Select Case m_MyForm.iProxyServerMode
            Case 1
                Dim myProxyObject As System.Net.WebProxy = System.Net.WebProxy.GetDefaultProxy()
                myProxyObject.Credentials = System.Net.CredentialCache.DefaultCredentials
                oPub.Proxy = myProxyObject
                updateLogText("(021) Proxy with default credentials being used")
            Case 2
                ' The True argument makes requests to local addresses skip the proxy.
                Dim myProxyObject As System.Net.WebProxy = New System.Net.WebProxy(m_MyForm.sProxyServer & ":" & CStr(m_MyForm.iProxyPort), True)
                myProxyObject.Credentials = New System.Net.NetworkCredential(m_MyForm.sProxyUser, m_MyForm.sProxyPass)
                oPub.Proxy = myProxyObject
                updateLogText("(021) Proxy with supplied credentials being used")
            Case Else
                updateLogText("(021) No Proxy being used")
        End Select
        Dim sError As String = ""
        Dim bSuccess As Boolean = False

        Dim oFS As System.IO.FileStream = Nothing
        Try
            If System.IO.File.Exists(oFileInfo.FullName) = True Then
                updateLogText("(022) Beginning file upload process")
                oFS = System.IO.File.Open(oFileInfo.FullName, IO.FileMode.Open, IO.FileAccess.Read)
                Dim fileContent() As Byte
                ' ReDim takes an upper bound, so Length - 1 gives exactly Length bytes. For
                ' example, a 5000-byte file gives indices 0 to 4999.
                ReDim fileContent(CInt(oFS.Length - 1))
                oFS.Read(fileContent, 0, CInt(oFS.Length))

                bSuccess = oPub.UploadFile("demo", "YOUR_PASSWORD", oFileInfo.Name, fileContent, sError)

                ' A False reply is turned into an exception carrying the service's error text. The
                ' Catch turns that into a False return.
                If bSuccess = False Then
                    Throw New Exception(sError)
                Else
                    DoFileUploadViaWebService = True
                    updateLogText("(023) Completed file upload process")
                End If
            Else
                updateLogText("(022) ERROR: Temp File could not be found")
            End If
        Catch ex As Exception
            DoFileUploadViaWebService = False
        Finally
            oPub = Nothing
            Dim oThisFile As System.IO.File = Nothing
            ' The stream is closed on every path, including when the upload throws, so the temp
            ' file is not left locked.
            If oFS IsNot Nothing Then oFS.Close()
        End Try
    End Function

    ' JUST FILENAME
    ' = = = = = =  

    Private Function JustFilename(ByVal sThisFullPath As String) As String
        Dim aryTemp As String()
        ' Returns the text after the last backslash or directory separator, or the whole string
        ' when there is none.
        aryTemp = sThisFullPath.Split("\"c, Path.DirectorySeparatorChar)
        ' The result is both shown as the short name on the form and appended to the server path
        ' in the log.
        JustFilename = aryTemp(UBound(aryTemp))
    End Function

End Class
