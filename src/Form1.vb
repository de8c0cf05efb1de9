Imports System.Threading
Imports mshtml
Imports SHDocVw
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography

Public Class Form1

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    'Paths to various objects
    Public Const sUSERNAME As String = "demo"
    Public Const sSHORTUSERNAME As String = "demo"

    'the icon for this app
    Dim iIconCount As Int16 = 0
    ''' <summary>
    ''' Four elements, indexes 0 to 3, matching the wrap in Timer1_Tick.
    ''' </summary>
    Dim aIcons(3) As Icon

    Dim hotkeyID As Int16
    Dim myDataSet As DataSet

    Private Const MOD_ALT As Int32 = &H1
    Private Const MOD_CONTROL As Int32 = &H2
    Private Const MOD_SHIFT As Int32 = &H4
    Private Const MOD_WIN As Int32 = &H8
    Private Declare Function RegisterHotKey Lib "user32" (ByVal hwnd As IntPtr, ByVal id As Int32, ByVal fsModifiers As Int32, ByVal vk As Int32) As Int32
    Private Declare Function UnregisterHotKey Lib "user32" (ByVal hwnd As IntPtr, ByVal id As Int32) As Int32
    ''' <summary>
    ''' Atoms from &amp;HC000 up come back as negative Int16 values. Only 0 means failure, so the
    ''' zero check still holds.
    ''' </summary>
    Private Declare Function GlobalAddAtom Lib "kernel32" Alias "GlobalAddAtomA" (ByVal lpString As String) As Int16
    Private Declare Function GlobalDeleteAtom Lib "kernel32" (ByVal nAtom As Int16) As Int16

    Private Const sLogFileName As String = "WelsaVan_Log.log"

    Private swLogFile As System.IO.StreamWriter

    'Proxy Server settings
    Public iProxyServerMode As Int16 = 0
    Public sProxyServer As String
    Public iProxyPort As Int32 = 80
    Public sProxyUser As String
    Public sProxyPass As String

    Public bDebug As Boolean = False


    ' ******************************************************************************
    ' Windows Message
    ' ******************************************************************************
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        MyBase.WndProc(m)
        Console.WriteLine(m.Msg)
        ' &H312 is WM_HOTKEY. The base handler runs first. Each press then starts its own
        ' background thread, so several runs can overlap, and none of them keeps the process alive
        ' after the form closes.
        If m.Msg = &H312 Then
            Dim p As New process(Me)
            Dim vThread As New Threading.Thread(AddressOf p.Run)
            vThread.IsBackground = True
            vThread.Start()
        End If
    End Sub


    Public Sub UpdateLog(ByVal txt As String)
        'update list box
        lstLog.Items.Add(txt)
        lstLog.SelectedIndex = lstLog.Items.Count - 1
        ' The debug radio handlers set and clear bDebug and swLogFile together, so while the form
        ' is open swLogFile exists whenever bDebug is True.
        If bDebug = True Then
            swLogFile.WriteLine(Now.ToString & vbTab & txt)
        End If
    End Sub
    Public Sub UpdateDisplay(ByVal txt As String)

        txtResults.Text &= vbCrLf & txt
        txtResults.Select(txtResults.Text.Length - 1, 0)
        txtResults.ScrollToCaret()

    End Sub
    Public Sub ClearDisplay()
        'effectively a "reset" when we clear the UI
        'clear the main image
        If Not PictureBox1.Image Is Nothing Then PictureBox1.Image.Dispose()
        PictureBox1.Image = Nothing
        llCopyToClipboard.Visible = False
        lblURLCopied.Text = ""
        txtFullPath.Text = ""
        txtResults.Text = "idle..."

    End Sub
    ''' <summary>
    ''' Any action other than "start", in any letter case, stops the flashing and restores icon 0.
    ''' </summary>
    Public Sub flashIcon(ByVal sAction As String)
        If LCase(sAction) = "start" Then
            Timer1.Start()
            Return
        Else
            Timer1.Stop()
            Me.NotifyIcon1.Icon = aIcons(0)
            Return
        End If
    End Sub

    Public Sub processingComplete()
        ' The log is open only while debug mode is on. Flushing here puts each completed run on
        ' disk.
        If IsNothing(swLogFile) = False Then
            swLogFile.WriteLine(Now.ToString & vbTab & "(900) Processing Complete")
            swLogFile.Flush()
        End If
        Call bringSelfToFront()
    End Sub

    Public Sub bringSelfToFront()
        ' A minimised form is restored first so Show and Activate bring it up at normal size.
        If WindowState = FormWindowState.Minimized Then
            WindowState = FormWindowState.Normal
        End If

        If Me.Visible = False Then
            Me.Show()
        End If
        Me.Activate()
    End Sub

    Public Sub UpdateFullPath(ByVal txt As String)

        ' With txt "cap1.png" this gives .../_uploads/demo/cap1.png.
        txtFullPath.Text = "http://capture-portal.example/ws/_uploads/" & sUSERNAME & "/" & txt
        llCopyToClipboard.Visible = True
    End Sub


    Public Sub ShowTheForm()
        If Me.Visible = False Then
            Me.Visible = True
        End If
        If Me.Focus() = False Then
            Me.Focus()
        End If
    End Sub

    ''' <summary>
    ''' The width and height strings convert implicitly to Integer. If that or the load throws, the
    ''' picture is retried at 100 x 100, and a second failure leaves this method.
    ''' </summary>
    Public Sub DisplayCapturedImage(ByRef sThisTempFile As String, ByRef sThisWidth As String, ByRef sThisHeight As String)
        Try
            ResizeAndPopulatePictureBox(sThisTempFile, sThisWidth, sThisHeight)
            TabControl1.SelectedIndex = 0
        Catch ex As Exception
            Call ResizeAndPopulatePictureBox(sThisTempFile, 100, 100)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on every resize, including minimise and restore. Both branches hide the taskbar button
    ''' and register Ctrl+Shift+F9 again.
    ''' </summary>
    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        If Me.Visible = True Then
            ' when visible, allow Sys tray
            Me.ShowInTaskbar = False
            ' Keys values for plain keys match Windows virtual-key codes, so F9 passes through
            ' unchanged. MOD_CONTROL Or MOD_SHIFT is &H6.
            RegisterGlobalHotKey(Keys.F9, MOD_CONTROL Or MOD_SHIFT)
        Else
            ' when not visible (SysTray mode) disable taskbar
            Me.ShowInTaskbar = False
            RegisterGlobalHotKey(Keys.F9, MOD_CONTROL Or MOD_SHIFT)
        End If

    End Sub

    Private Sub mnuRestore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRestore.Click
        Call bringSelfToFront()
    End Sub

    Private Sub mnuQuit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuQuit.Click

        Me.Close()
    End Sub

    Private Sub btnMinimize_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMinimize.Click
        Me.Hide()

    End Sub

    Private Sub btnTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTest.Click
        Dim p As New process(Me)
        Dim vThread As New Threading.Thread(AddressOf p.Run)
        vThread.IsBackground = True
        vThread.Start()
    End Sub
#Region " ResizeAndPopulatePictureBox "

    Structure PicBox
        Dim width As Integer
        Dim height As Integer
        Dim top As Integer
        Dim left As Integer
    End Structure

    Private Sub ResizeAndPopulatePictureBox(ByVal sThisFile As String, ByVal iThisWidth As Integer, ByVal iThisHeight As Integer)

        ' build a structure to store all the picture box values after computing the dimensions
        Dim pb As New PicBox
        pb = setPicBoxDimensions(iThisWidth, iThisHeight)
        PictureBox1.Width = pb.width
        PictureBox1.Height = pb.height
        PictureBox1.Left = pb.left
        PictureBox1.Top = pb.top
        PictureBox1.SizeMode = PictureBoxSizeMode.StretchImage
        ' Image.FromFile keeps the file open for as long as the Image object lives.
        Dim imShown As Image = PictureBox1.Image
        PictureBox1.Image = Image.FromFile(sThisFile)
        If Not imShown Is Nothing Then imShown.Dispose()

    End Sub

    ''' <summary>
    ''' Fits a capture into the 300 x 225 box at (56, 88) and centres it on the axis it doesn't
    ''' fill. Images that already fit keep their size, e.g. 200 x 125 gets top 138 and left 106.
    ''' </summary>
    Private Function setPicBoxDimensions(ByVal iThisWidth As Integer, ByVal iThisHeight As Integer) As PicBox

        ' size constants

        Dim PICBOX_WIDTH As Int16 = 300
        Dim PICBOX_HEIGHT As Int16 = 225
        Dim PICBOX_TOP As Int16 = 88
        Dim PICBOX_LEFT As Int16 = 56

        ' control how the picture is resized
        Static KEEP_ASPECT_RATIO As Decimal = 0.75

        Dim bStretchTopBottom, bStretchSides, bShrinkTopBottom As Boolean
        Dim dScaleFactor, dThisRatio As Decimal
        Dim pb As New PicBox

        ' KEEP_ASPECT_RATIO 0.75 equals 225/300, so whichever axis is scaled to the box edge, the
        ' other always stays inside the box.
        If iThisWidth <= PICBOX_WIDTH And iThisHeight <= PICBOX_HEIGHT Then
            'included size smaller than picture box
            pb.height = iThisHeight
            pb.top = ((PICBOX_HEIGHT - pb.height) / 2) + PICBOX_TOP
            pb.width = iThisWidth
            pb.left = ((PICBOX_WIDTH - pb.width) / 2) + PICBOX_LEFT
        Else
            'included image has either width or height larger than picturebox, or both
            If iThisWidth > iThisHeight Then
                dThisRatio = iThisHeight / iThisWidth
                ' For a wide image, 1000 x 350 has ratio 0.35: width becomes 300 at scale 0.3,
                ' height 105 and top 148. 600 x 500 has ratio 0.83, so it is scaled by height
                ' instead.
                If dThisRatio <= KEEP_ASPECT_RATIO Then
                    'image is short and wide
                    bStretchSides = True
                Else
                    bShrinkTopBottom = True
                End If
            Else
                dThisRatio = iThisWidth / iThisHeight
                ' For a tall image, 200 x 450 has ratio 0.44: height becomes 225 at scale 0.5,
                ' width 100 and left 156. A square image larger than the box takes the shrink
                ' branch.
                If dThisRatio <= KEEP_ASPECT_RATIO Then
                    bStretchTopBottom = True
                Else
                    bShrinkTopBottom = True
                End If
            End If

            'now do the math to shrink or stretch the sides or top/bottom to fit
            Select Case True
                ' Exactly one flag is set by now. Both top/bottom cases fit the height, e.g. 600 x
                ' 500 scales by 0.45 to 270 x 225 with left 71.
                Case bShrinkTopBottom
                    dScaleFactor = PICBOX_HEIGHT / iThisHeight

                    pb.height = PICBOX_HEIGHT
                    pb.top = PICBOX_TOP
                    pb.width = iThisWidth * dScaleFactor
                    pb.left = ((PICBOX_WIDTH - pb.width) / 2) + PICBOX_LEFT

                Case bStretchSides
                    dScaleFactor = PICBOX_WIDTH / iThisWidth

                    pb.width = PICBOX_WIDTH
                    pb.left = PICBOX_LEFT
                    pb.height = iThisHeight * dScaleFactor
                    pb.top = ((PICBOX_HEIGHT - pb.height) / 2) + PICBOX_TOP


                Case bStretchTopBottom
                    dScaleFactor = PICBOX_HEIGHT / iThisHeight

                    pb.height = PICBOX_HEIGHT
                    pb.top = PICBOX_TOP
                    pb.width = iThisWidth * dScaleFactor
                    pb.left = ((PICBOX_WIDTH - pb.width) / 2) + PICBOX_LEFT

            End Select
        End If

        Return pb

    End Function

#End Region

#Region "Hotkey functions"
    ''' <summary>
    ''' The atom name is the thread ID in eight hex digits plus the form name, e.g. thread 1234
    ''' gives "000004D2Form1". A hotkey registered before is released first, since registering the
    ''' same keys again fails. Any failure is swallowed: the hotkey ends unregistered, hotkeyID is 0
    ''' and the caller gets no signal.
    ''' </summary>
    Public Sub RegisterGlobalHotKey(ByVal hotkey As Keys, ByVal modifiers As Int32)
        UnregisterGlobalHotKey()
        Try
            ' Here the atom name is generated. An atom table is
            ' a system-defined lookup table for resource names

            Dim szAtomName As String = System.AppDomain.GetCurrentThreadId().ToString("X8") & Me.Name

            ' Add an atom to the global atom table for this application
            ' The name isn't used directly. The ID generated is used to register
            ' the hotkey. If the atom name already exists in the atom table then
            ' it is not added again but the ID is returned anyway

            hotkeyID = GlobalAddAtom(szAtomName)

            ' Atom ID should be between 0xC000 and 0xFFFF
            ' GlobalAddAtom returns 0 in case of errors

            If (hotkeyID = 0) Then Throw New Exception( _
                        "Unable to generate unique hotkey ID. Error code: " _
                        & Marshal.GetLastWin32Error().ToString)

            ' Register the hotkey

            If RegisterHotKey(Me.Handle, hotkeyID, modifiers, hotkey) = 0 Then Throw New Exception( _
                        "Unable to register hotkey. Error code: " _
                        & Marshal.GetLastWin32Error().ToString)

        Catch ex As Exception
            ' Clean up after a failed registration
            UnregisterGlobalHotKey()
        End Try
    End Sub

    ''' <summary>
    ''' hotkeyID 0 means nothing is registered. Resetting it makes repeat calls do nothing.
    ''' </summary>
    Public Sub UnregisterGlobalHotKey()
        If (hotkeyID <> 0) Then
            ' Unregister the hotkey
            UnregisterHotKey(Me.Handle, hotkeyID)
            ' Clean up the atom list
            GlobalDeleteAtom(hotkeyID)
            hotkeyID = 0
        End If
    End Sub

#End Region

#Region "form event handlers"
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txtUserId.Text = sSHORTUSERNAME

        'load the status icons
        aIcons(0) = New Icon("resources/Icon11.ico")
        aIcons(1) = New Icon("resources/Icon12.ico")
        aIcons(2) = New Icon("resources/Icon13.ico")
        aIcons(3) = New Icon("resources/Icon14.ico")
        RegisterGlobalHotKey(Keys.F9, MOD_CONTROL Or MOD_SHIFT)
        AddHandler Me.NotifyIcon1.DoubleClick, AddressOf NotifyIcon1_DoubleClick

        'check if config file exists, and read the proxy settings from it if it does
        If File.Exists("bzbconfig.xml") Then
            Try
                'pump in to the dataset
                myDataSet = New DataSet
                ' InferSchema ignores the schema that WriteXml embeds, so every column comes back
                ' as text and is converted on assignment. An empty file, a missing column or a
                ' value that won't convert lands in the catch, which rebuilds a blank dataset.
                myDataSet.ReadXml("bzbconfig.xml", XmlReadMode.InferSchema)

                'set the settings
                'MODE
                iProxyServerMode = myDataSet.Tables.Item(0).Rows.Item(0)("MODE")

                ' Setting Checked fires that button's CheckedChanged handler, which stores the
                ' same mode and enables or disables the proxy text boxes. A MODE outside 0 to 2
                ' leaves whichever button was already checked.
                Select Case iProxyServerMode
                    Case 0
                        rb0.Checked = True
                    Case 1
                        rb1.Checked = True
                    Case 2
                        rb2.Checked = True
                End Select
                'SERVER
                sProxyServer = myDataSet.Tables.Item(0).Rows.Item(0)("SERVER")
                txtProxyServer.Text = sProxyServer
                'PORT
                iProxyPort = myDataSet.Tables.Item(0).Rows.Item(0)("PORT")
                txtProxyPort.Text = iProxyPort.ToString
                'USER
                sProxyUser = myDataSet.Tables.Item(0).Rows.Item(0)("USER")
                txtProxyUserName.Text = sProxyUser
                'PASS
                sProxyPass = UnprotectProxyPassword(myDataSet.Tables.Item(0).Rows.Item(0)("PASS"))
                txtProxyPassword.Text = sProxyPass

                Dim sTest As String = "break"
            Catch ex As Exception
                'dataset was definitely not populated
                Call initializeDataset()
            End Try
            'we don't really care what the results of the else clause. if the file is not found, it could not have been populated
            'and we will be creating a default file anyway
        Else
            ' File.Create returns an open stream; closing it frees the file for the later
            ' WriteXml. The next load reads this empty file, fails and falls back to
            ' initializeDataset.
            File.Create("bzbconfig.xml").Close()
        End If

    End Sub

    ''' <summary>
    ''' CurrentUser scope means only the same Windows user can unprotect the value. ASCII encoding
    ''' turns any character above 127 into "?" before protection.
    ''' </summary>
    Private Shared Function ProtectProxyPassword(ByVal sPlain As String) As String
        Dim abProtected As Byte() = ProtectedData.Protect(System.Text.Encoding.ASCII.GetBytes(sPlain), Nothing, DataProtectionScope.CurrentUser)
        Return System.Convert.ToBase64String(abProtected)
    End Function

    Private Shared Function UnprotectProxyPassword(ByVal sStored As String) As String
        ' The Base64 decode sits outside the Try, so text that isn't Base64 throws FormatException
        ' to the caller. Any CryptographicException, including one for data protected by another
        ' Windows user, falls back to reading the bytes as ASCII.
        Dim abStored As Byte() = System.Convert.FromBase64String(sStored)
        Try
            Return System.Text.Encoding.ASCII.GetString(ProtectedData.Unprotect(abStored, Nothing, DataProtectionScope.CurrentUser))
        Catch ex As CryptographicException
            'config files from earlier versions hold the plain password bytes
            Return System.Text.Encoding.ASCII.GetString(abStored)
        End Try
    End Function

    ''' <summary>
    ''' Every read and write uses row 0 of table 0, so the fallback is one "settings" table with
    ''' five string columns and one empty row.
    ''' </summary>
    Private Sub initializeDataset()
        myDataSet = New DataSet
        With myDataSet
            Dim dt As DataTable
            dt = .Tables.Add("settings")
            With dt
                .Columns.Add("MODE", Type.GetType("System.String"))
                .Columns.Add("SERVER", Type.GetType("System.String"))
                .Columns.Add("PORT", Type.GetType("System.String"))
                .Columns.Add("USER", Type.GetType("System.String"))
                .Columns.Add("PASS", Type.GetType("System.String"))
            End With

            Dim row As DataRow
            row = myDataSet.Tables(0).NewRow
            myDataSet.Tables(0).Rows.Add(row)
        End With

    End Sub

    Private Sub NotifyIcon1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        If WindowState = FormWindowState.Minimized Then WindowState = FormWindowState.Normal
        If Not Me.Visible Then Me.Visible = True
        Call bringSelfToFront()

    End Sub

    ''' <summary>
    ''' Releases the hotkey and atom while the window handle still exists, takes the icon out of
    ''' the tray, then closes the log if debug mode left it open.
    ''' </summary>
    Private Sub Form1_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        UnregisterGlobalHotKey()
        NotifyIcon1.Dispose()


        If IsNothing(swLogFile) = False Then
            swLogFile.Flush()
            swLogFile.Close()
            swLogFile = Nothing
        End If
    End Sub


    Private Sub llCopyToClipboard_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)

    End Sub

    Private Sub MenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem2.Click
        UpdateDisplay("Error 4001 - Manual upload not available in the Demo")
    End Sub

#Region "set proxy server mode"
    Private Sub rb0_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rb0.CheckedChanged
        iProxyServerMode = 0
        disableProxyTextboxes()

    End Sub

    Private Sub rb1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rb1.CheckedChanged
        iProxyServerMode = 1
        disableProxyTextboxes()

    End Sub

    Private Sub rb2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rb2.CheckedChanged
        iProxyServerMode = 2
        lblProxySaveMessage.Text = ""
        If txtProxyServer.Enabled = False Then txtProxyServer.Enabled = True
        If txtProxyPort.Enabled = False Then txtProxyPort.Enabled = True
        If txtProxyUserName.Enabled = False Then txtProxyUserName.Enabled = True
        If txtProxyPassword.Enabled = False Then txtProxyPassword.Enabled = True

    End Sub
    Private Sub disableProxyTextboxes()
        lblProxySaveMessage.Text = ""
        If txtProxyServer.Enabled = True Then txtProxyServer.Enabled = False
        If txtProxyPort.Enabled = True Then txtProxyPort.Enabled = False
        If txtProxyUserName.Enabled = True Then txtProxyUserName.Enabled = False
        If txtProxyPassword.Enabled = True Then txtProxyPassword.Enabled = False
    End Sub
#End Region

    ''' <summary>
    ''' Writes the single settings row and overwrites bzbconfig.xml. A non-numeric port keeps the
    ''' previous iProxyPort. A numeric one outside the Int32 range throws OverflowException.
    ''' </summary>
    Private Sub btnSaveProxySettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveProxySettings.Click
        'if the config file not loaded, do so
        If IsNothing(myDataSet) Then Call initializeDataset()

        'we are assuming that the config file was loaded in the FORM_LOAD
        'set the settings
        'MODE
        myDataSet.Tables.Item(0).Rows.Item(0)("MODE") = iProxyServerMode
        'SERVER
        sProxyServer = txtProxyServer.Text
        myDataSet.Tables.Item(0).Rows.Item(0)("SERVER") = sProxyServer
        'PORT
        If IsNumeric(txtProxyPort.Text) Then iProxyPort = txtProxyPort.Text
        myDataSet.Tables.Item(0).Rows.Item(0)("PORT") = iProxyPort
        'USER
        sProxyUser = txtProxyUserName.Text
        myDataSet.Tables.Item(0).Rows.Item(0)("USER") = sProxyUser
        'PASS
        'To convert to base64 string...
        sProxyPass = txtProxyPassword.Text
        myDataSet.Tables.Item(0).Rows.Item(0)("PASS") = ProtectProxyPassword(sProxyPass)

        'now save the whole thing to file
        myDataSet.WriteXml("bzbconfig.xml", XmlWriteMode.WriteSchema)

        'display message
        lblProxySaveMessage.Text = "Proxy Server Settings Saved"
        Return
    End Sub

    Private Sub rbDebugOn_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbDebugOn.CheckedChanged
        If rbDebugOn.Checked = True Then
            bDebug = True
            ' StreamWriter without an append flag replaces any earlier log. The name is relative,
            ' so the file lands in the current directory.
            swLogFile = New StreamWriter(sLogFileName)
            swLogFile.WriteLine(Now.ToString & vbTab & "(000) Debug Mode Enabled")
        End If
    End Sub

    Private Sub rbDebugOff_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbDebugOff.CheckedChanged
        If rbDebugOff.Checked = True Then
            bDebug = False
            If IsNothing(swLogFile) = False Then
                swLogFile.WriteLine(Now.ToString & vbTab & "(999) Debug Mode Disabled")
                swLogFile.Flush()
                swLogFile.Close()
                swLogFile = Nothing
            End If
        End If
    End Sub

    Private Sub llCopyToClipboard_LinkClicked_1(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llCopyToClipboard.LinkClicked
        Dim strTextFileName As String
        Try
            strTextFileName = txtFullPath.Text
            ' SetDataObject throws when the clipboard can't be taken, and the catch reports it in
            ' red.
            System.Windows.Forms.Clipboard.SetDataObject(strTextFileName)
            lblURLCopied.ForeColor = Color.Green
            lblURLCopied.Text = "- URL Copied to clipboard."
        Catch ex As Exception
            lblURLCopied.ForeColor = Color.Red
            lblURLCopied.Text = "- Unable to copy URL."
        End Try

    End Sub

    ''' <summary>
    ''' Cycles aIcons 0 to 3 at the designer's 300 ms interval, a full cycle every 1.2 seconds.
    ''' iIconCount isn't reset on stop, so the next start resumes mid-cycle.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Me.NotifyIcon1.Icon = aIcons(iIconCount)
        If iIconCount < 3 Then
            iIconCount += 1
        Else
            iIconCount = 0
        End If

    End Sub

#End Region

End Class
