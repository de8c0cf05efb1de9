Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the window itself does: start, settings, clipboard, tray and Web tab.
''' </summary>
Public Class FormTests

    ''' <summary>
    ''' RegisterHotKey returns nonzero on success and zero when the key combination is already held,
    ''' so the test can use it to see whether the program owns a hotkey.
    ''' </summary>
    Private Declare Function RegisterHotKey Lib "user32" (ByVal hwnd As IntPtr, ByVal id As Int32, ByVal fsModifiers As Int32, ByVal vk As Int32) As Int32
    Private Declare Function UnregisterHotKey Lib "user32" (ByVal hwnd As IntPtr, ByVal id As Int32) As Int32
    ''' <summary>
    ''' Registering against the desktop window's handle means the test needs no window of its own.
    ''' </summary>
    Private Declare Function GetDesktopWindow Lib "user32" () As IntPtr

    ''' <summary>
    ''' Raises an event as a user's click does; the tray icon and the link have no public way to.
    ''' </summary>
    Private Shared Sub Raise(ByVal control As Object, ByVal onEvent As String, ByVal e As EventArgs)
        ' The flags find a protected instance On... method on the control's runtime type. The
        ' argument array holds only e, so the method must take exactly one parameter. An unknown
        ' name gives Nothing from GetMethod, and Invoke then fails.
        control.GetType().GetMethod(onEvent, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(control, {e})
    End Sub

    ''' <summary>
    ''' This fires the click for the label's first link only, so a label with no links fails at
    ''' Links(0).
    ''' </summary>
    Private Shared Sub Click(ByVal link As LinkLabel)
        Raise(link, "OnLinkClicked", New LinkLabelLinkClickedEventArgs(link.Links(0)))
    End Sub

    <Fact>
    Public Sub StartOpensTheWindowWithItsTabsIconsUserAndSettingsFile()
        Using host As New FormHost
            Assert.Equal("BZBezCapture", host.Do(Function(f) f.Text))
            Assert.Equal({"Main", "Settings", "Log", "Web"}, host.Do(Function(f) f.TabControl1.TabPages.Cast(Of TabPage).Select(Function(p) p.Text).ToArray()))
            Assert.NotNull(host.Do(Function(f) f.Icon))
            Dim resxIcon As Icon = host.Do(Function(f) f.NotifyIcon1.Icon)
            Assert.NotNull(resxIcon)
            ' Stopping the flashing shows the first status icon, read from resources/Icon11.ico.
            host.Do(Sub(f) f.flashIcon("stop"))
            ' NotSame compares references, so it passes only if stopping the flashing replaced the
            ' icon object loaded at start rather than keeping it.
            Assert.NotSame(resxIcon, host.Do(Function(f) f.NotifyIcon1.Icon))
            Assert.NotNull(host.Do(Function(f) f.NotifyIcon1.Icon))
            Assert.Equal("demo", host.Do(Function(f) f.txtUserId.Text))
            Assert.True(File.Exists(Path.Combine(host.Folder, "bzbconfig.xml")))
        End Using
    End Sub

    <Fact>
    Public Sub ManualProxySettingsAreSavedAndReadBackOnTheNextStart()
        ' The folder outlives the first host so that the restarted form reads the same
        ' bzbconfig.xml.
        Dim folder As String
        Using host As New FormHost
            folder = host.Folder
            host.Do(Sub(f)
                        f.TabControl1.SelectedTab = f.tabSettings
                        ' rb2 is manual mode, which enables all four proxy fields, as the next
                        ' assertion checks.
                        f.rb2.PerformClick()
                    End Sub)
            Assert.True(host.Do(Function(f) f.txtProxyServer.Enabled AndAlso f.txtProxyPort.Enabled AndAlso f.txtProxyUserName.Enabled AndAlso f.txtProxyPassword.Enabled))
            host.Do(Sub(f)
                        f.txtProxyServer.Text = "proxy.example"
                        f.txtProxyPort.Text = "40000"
                        f.txtProxyUserName.Text = "alice"
                        f.txtProxyPassword.Text = "s3cret-pass"
                        f.btnSaveProxySettings.PerformClick()
                    End Sub)
            Assert.Equal("Proxy Server Settings Saved", host.Do(Function(f) f.lblProxySaveMessage.Text))
            Dim saved As String = File.ReadAllText(Path.Combine(folder, "bzbconfig.xml"))
            Assert.Contains("proxy.example", saved)
            ' The password must not appear as plain text in the saved file, yet a restart reads it
            ' back, so it is stored in another form and restored on load.
            Assert.DoesNotContain("s3cret-pass", saved)
            ' Switching back to rb1 without saving disables the fields but leaves the saved file
            ' alone, so the restart still shows rb2 checked.
            host.Do(Sub(f) f.rb1.PerformClick())
            Assert.False(host.Do(Function(f) f.txtProxyServer.Enabled OrElse f.txtProxyPort.Enabled OrElse f.txtProxyUserName.Enabled OrElse f.txtProxyPassword.Enabled))
        End Using
        Using restarted As New FormHost(folder)
            Assert.True(restarted.Do(Function(f) f.rb2.Checked))
            ' Mode 2 is the value saved together with rb2.
            Assert.Equal(2, restarted.Do(Function(f) CInt(f.iProxyServerMode)))
            Assert.Equal({"proxy.example", "40000", "alice", "s3cret-pass"}, restarted.Do(Function(f) {f.txtProxyServer.Text, f.txtProxyPort.Text, f.txtProxyUserName.Text, f.txtProxyPassword.Text}))
        End Using
    End Sub

    <Fact>
    Public Sub CopyUrlPutsTheUploadAddressOnTheClipboard()
        Using host As New FormHost
            host.Do(Sub(f)
                        ' The copied address is built from the portal's upload path, the user id
                        ' demo and this file name.
                        f.UpdateFullPath("tmp1234.jpg")
                        Click(f.llCopyToClipboard)
                    End Sub)
            Assert.Equal("http://capture-portal.example/ws/_uploads/demo/tmp1234.jpg", host.Do(Function(f) Clipboard.GetText()))
            Assert.Equal("- URL Copied to clipboard.", host.Do(Function(f) f.lblURLCopied.Text))
        End Using
    End Sub

    <Fact>
    Public Sub TrayHidesRestoresShowsTheDemoLimitAndQuitReleasesHotkeyAndLog()
        Using host As New FormHost
            host.Do(Sub(f)
                        f.TabControl1.SelectedTab = f.tabSettings
                        ' Debug mode is turned on so that the log written on closing contains the
                        ' "Debug Mode Enabled" line.
                        f.rbDebugOn.PerformClick()
                        f.btnMinimize.PerformClick()
                    End Sub)
            Assert.False(host.Do(Function(f) f.Visible))
            ' Double-clicking the tray icon is the way back once minimizing has hidden the window.
            host.Do(Sub(f) Raise(f.NotifyIcon1, "OnDoubleClick", EventArgs.Empty))
            Assert.True(host.Do(Function(f) f.Visible))
            host.Do(Sub(f) f.btnMinimize.PerformClick())
            host.Do(Sub(f) f.mnuRestore.PerformClick())
            Assert.True(host.Do(Function(f) f.Visible))
            ' MenuItem2 asks for a manual upload, which the demo account refuses with error 4001,
            ' reported through host.Results.
            host.Do(Sub(f) f.MenuItem2.PerformClick())
            Assert.Contains("Error 4001 - Manual upload not available in the Demo", host.Results)

            ' While the program runs, Ctrl+Shift+F9 is its own.
            Dim desktop As IntPtr = GetDesktopWindow()
            ' A modifier value of 6 is Control (2) plus Shift (4). Registration must fail here
            ' because the running program already holds the combination.
            Assert.Equal(0, RegisterHotKey(desktop, 1, 6, Keys.F9))
            Dim trayIconDisposed As Boolean
            ' The handler is attached before quitting so that disposing of the tray icon during
            ' shutdown can be observed.
            host.Do(Sub(f) AddHandler f.NotifyIcon1.Disposed, Sub() trayIconDisposed = True)
            host.Do(Sub(f) f.mnuQuit.PerformClick())
            host.WaitClosed()
            ' The tray icon leaves the tray while the X connection still exists.
            Assert.True(trayIconDisposed)
            ' SpinUntil retries for up to 5000 ms, because the hotkey may be released a little
            ' after the window closes. Success proves that quitting unregistered it.
            Assert.True(Threading.SpinWait.SpinUntil(Function() RegisterHotKey(desktop, 1, 6, Keys.F9) <> 0, 5000))
            ' Releasing the hotkey again keeps the test from holding it for later tests.
            UnregisterHotKey(desktop, 1)
            ' The log is written on closing only.
            Assert.Contains("(000) Debug Mode Enabled", File.ReadAllText(Path.Combine(host.Folder, "WelsaVan_Log.log")))
        End Using
    End Sub

    <Fact>
    Public Sub WebTabShowsThePortalAndTheDemoAccount()
        Using host As New FormHost
            ' Label5 and Label6 show the demo account's user name and password.
            Assert.Equal({"http://capture-portal.example/ui/login.aspx", "demo", "demo", "password"}, host.Do(Function(f) {f.txtWeb.Text, f.txtUserId.Text, f.Label5.Text, f.Label6.Text}))
        End Using
    End Sub

    ''' <summary>
    ''' A capture that fits the 300 x 225 box keeps its size and is centred; a larger one is scaled
    ''' to the box on its long side.
    ''' </summary>
    <Theory>
    <InlineData(200, 125, 200, 125, 106, 138)>
    <InlineData(1000, 350, 300, 105, 56, 148)>
    <InlineData(200, 450, 100, 225, 156, 88)>
    Public Sub CapturedImageIsFittedIntoThePictureBox(ByVal width As Integer, ByVal height As Integer, ByVal boxWidth As Integer, ByVal boxHeight As Integer, ByVal boxLeft As Integer, ByVal boxTop As Integer)
        Using host As New FormHost
            Dim picture As String = Path.Combine(host.Folder, "capture.jpg")
            Using image As New Bitmap(width, height)
                image.Save(picture, Imaging.ImageFormat.Jpeg)
            End Using
            ' Width and height are passed as strings, the form DisplayCapturedImage takes them in.
            host.Do(Sub(f) f.DisplayCapturedImage(picture, width.ToString, height.ToString))
            ' The box starts at (56, 88). A 200 x 125 image fits and is centred: 56 + 50 = 106 and
            ' 88 + 50 = 138. A 1000 x 350 image scales by 0.3 to 300 x 105 and sits at top 88 + 60
            ' = 148. A 200 x 450 image scales by 0.5 to 100 x 225 and sits at left 56 + 100 = 156.
            Assert.Equal({boxWidth, boxHeight, boxLeft, boxTop}, host.Do(Function(f) {f.PictureBox1.Width, f.PictureBox1.Height, f.PictureBox1.Left, f.PictureBox1.Top}))
            Assert.NotNull(host.Do(Function(f) f.PictureBox1.Image))
        End Using
    End Sub

    ''' <summary>
    ''' One watermark scales each picture on its own: a small one keeps its size and a later large
    ''' one still gets the 500 pixel cap.
    ''' </summary>
    <Fact>
    Public Sub WatermarkScalesAPictureToFiveHundredPixelsOnItsLongSide()
        ' A single instance serves both pictures, so anything left over from the first must not
        ' change how the second is scaled.
        Dim marker As New watermark()
        ' Each array holds the source width and height, then the expected saved width and height.
        ' The 1000 x 400 picture halves to 500 x 200, while the 300 x 200 picture is under the cap
        ' and unchanged.
        For Each sizes As Integer() In {({300, 200, 300, 200}), ({1000, 400, 500, 200})}
            Dim picture As String = Path.Combine(FormHost.NewFolder(), "capture.jpg")
            Using image As New Bitmap(sizes(0), sizes(1))
                Assert.True(marker.ProcessImage(image, picture))
            End Using
            ' FromFile keeps the file locked until the image is disposed, which Using does at
            ' once.
            Using saved As Image = Image.FromFile(picture)
                Assert.Equal({sizes(2), sizes(3)}, {saved.Width, saved.Height})
            End Using
        Next
    End Sub

End Class
