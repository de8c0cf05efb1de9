''' <summary>
''' Captures by the hotkey (or the Simulate button), uploaded to the upload stand-in.
''' </summary>
Public Class CaptureTests
    Implements IClassFixture(Of UploadStandIn)

    Private ReadOnly m_Service As UploadStandIn

    Public Sub New(ByVal service As UploadStandIn)
        m_Service = service
        m_Service.Clear()
    End Sub

    Private Shared Sub AssertColour(ByVal expected As Color, ByVal actual As Color)
        ' Each channel may differ by at most 12. For example, expected (200, 40, 90) passes for
        ' (210, 30, 90) and fails for (213, 40, 90).
        Assert.True(Math.Abs(CInt(expected.R) - actual.R) <= 12 AndAlso Math.Abs(CInt(expected.G) - actual.G) <= 12 AndAlso Math.Abs(CInt(expected.B) - actual.B) <= 12, "expected " & expected.ToString & ", got " & actual.ToString)
    End Sub

    <Fact>
    Public Sub HotkeyCapturesTheWindowInFrontUploadsAndShowsIt()
        Using host As New FormHost
            Dim colour As Color = Color.FromArgb(200, 40, 90)
            ' ShowWindow returns only once the window is drawn, and PressHotkeyOn raises and
            ' focuses it before sending Ctrl+Shift+F9, so the capture sees this window in front.
            FormHost.PressHotkeyOn(host.ShowWindow(colour, New Size(600, 300)))
            Assert.True(host.WaitForRunEnd("Completed uploading file."), host.Log)

            ' Assert.Single fails on zero uploads or on more than one, and returns the one file's
            ' path.
            Dim uploaded As String = Assert.Single(m_Service.Uploaded())
            Using picture As New Bitmap(uploaded)
                ' Watermarking scales the 600 x 300 window to 500 pixels on its long side.
                Assert.Equal({500, 250}, {picture.Width, picture.Height})
                AssertColour(colour, picture.GetPixel(10, 10))
            End Using
            Assert.Equal("http://capture-portal.example/ws/_uploads/demo/" & Path.GetFileName(uploaded), host.Do(Function(f) f.txtFullPath.Text))
            Assert.True(host.Do(Function(f) f.llCopyToClipboard.Visible AndAlso f.PictureBox1.Image IsNot Nothing))
            Assert.Contains("(014a) Processing Current Window (non-ie)", host.Log)
            Assert.Contains("(025) Full Path to Uploaded File", host.Log)
        End Using
    End Sub

    <Fact>
    Public Sub HotkeyCapturesTheWholeBrowserPageScrolledAndStitched()
        Using host As New FormHost
            Dim program As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "InternetExplorer.exe")
            Using browser As Diagnostics.Process = Diagnostics.Process.Start("mono", """" & program & """ ""Test page"" 900 2000 400 300")
                Try
                    ' With --sync, xdotool waits until a visible IEFrame window exists, then
                    ' prints its id, which serves as the handle.
                    FormHost.PressHotkeyOn(New IntPtr(CLng(FormHost.Xdo("search --sync --onlyvisible --class IEFrame"))))
                    Assert.True(host.WaitForRunEnd("Completed uploading file."), host.Log)
                Finally
                    browser.Kill()
                End Try
            End Using
            Assert.Contains("Done (ie process)...", host.Results)
            Assert.Contains("Window (ie browser) Captured.", host.Results)
            Assert.Contains("(007a) Processing 'Tabbed Browser'", host.Log)

            ' The page's 20 bands, 100 pixels each in colour (12 i, 255 - 12 i, 160), come out in
            ' order, scaled to 500 pixels high; the watermark's rows are left out.
            Using picture As New Bitmap(Assert.Single(m_Service.Uploaded()))
                Assert.Equal(500, picture.Height)
                For band As Integer = 0 To 19
                    ' Each sample row is traced through this formula. Band 0 gives 47 x 500 /
                    ' 1994, which rounds to 12. Band 9 gives 237, band 10 gives 263 and band 11
                    ' gives 288. So only band 10 falls in the skipped rows 245 to 280.
                    Dim y As Integer = CInt((band * 100 + 50 - 3) * 500 / 1994)
                    If y < 245 OrElse y > 280 Then AssertColour(Color.FromArgb(band * 12, 255 - band * 12, 160), picture.GetPixel(picture.Width * 3 \ 4, y))
                Next
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub HotkeyWithTheProgramInFrontRefusesToCaptureItself()
        Using host As New FormHost
            ' Here the hotkey is pressed with Form1's own window in front.
            FormHost.PressHotkeyOn(host.Do(Function(f) f.Handle))
            Assert.True(host.WaitForRunEnd("Error - unable to capture self."), host.Log)
            Assert.Contains("(009b) Self Check Completed (exiting)", host.Log)
            Assert.Empty(m_Service.Uploaded())
        End Using
    End Sub

    <Fact>
    Public Sub UploadThatCantReachTheServiceOrIsRefusedShowsError022()
        Using host As New FormHost
            Dim window As IntPtr = host.ShowWindow(Color.Olive, New Size(300, 200))
            Dim address As String = FormHost.SetServiceAddress("http://localhost:8644/ws/Service1.asmx")
            Try
                FormHost.PressHotkeyOn(window)
                Assert.True(host.WaitForRunEnd("Error 022 - Image Not Uploaded"), host.Log)
                Assert.Contains("(022) Error: Image Not Uploaded", host.Log)
            Finally
                FormHost.SetServiceAddress(address)
            End Try

            m_Service.Clear(refuse:=True)
            ' Clearing the display first keeps WaitForRunEnd from matching the first run's error
            ' text, which is still in txtResults.
            host.Do(Sub(f) f.ClearDisplay())
            FormHost.PressHotkeyOn(window)
            Assert.True(host.WaitForRunEnd("Error 022 - Image Not Uploaded"), host.Log)
            Assert.DoesNotContain("(023) Completed file upload process", host.Log)
        End Using
    End Sub

    <Fact>
    Public Sub DebugModeLogsEveryLineOfACaptureToTheLogFile()
        Using host As New FormHost
            Dim window As IntPtr = host.ShowWindow(Color.Navy, New Size(300, 200))
            ' The navy window takes the keyboard focus so that btnTest's capture has it in front.
            ' PerformClick does not move focus.
            FormHost.Xdo("windowfocus --sync " & window.ToString)
            host.Do(Sub(f)
                        f.TabControl1.SelectedTab = f.tabSettings
                        f.rbDebugOn.PerformClick()
                        f.btnTest.PerformClick()
                    End Sub)
            Assert.True(host.WaitForRunEnd("Completed uploading file."), host.Log)
            host.Do(Sub(f) f.rbDebugOff.PerformClick())

            ' Each log file line loses everything up to its first tab. A line without a tab is
            ' kept whole, since IndexOf gives -1 and Substring(0) follows.
            Dim logged As String() = File.ReadAllLines(Path.Combine(host.Folder, "WelsaVan_Log.log")).Select(Function(line) line.Substring(line.IndexOf(vbTab) + 1)).ToArray()
            Assert.Equal("(000) Debug Mode Enabled", logged.First())
            ' Between the first line and the last two, the file must match the list box line for
            ' line. Skip(1) and Take(Length - 3) drop those three lines.
            Assert.Equal(host.Log.Split(CChar(vbLf)), logged.Skip(1).Take(logged.Length - 3))
            Assert.Equal({"(900) Processing Complete", "(999) Debug Mode Disabled"}, logged.Skip(logged.Length - 2))
        End Using
    End Sub

    <Fact>
    Public Sub ManualProxyCarriesTheUploadAndNoProxyDoesNot()
        Using host As New FormHost
            Dim window As IntPtr = host.ShowWindow(Color.Teal, New Size(300, 200))
            host.Do(Sub(f)
                        f.TabControl1.SelectedTab = f.tabSettings
                        f.rb2.PerformClick()
                        f.txtProxyServer.Text = "127.0.0.1"
                        f.txtProxyPort.Text = "8643"
                        f.btnSaveProxySettings.PerformClick()
                    End Sub)
            ' A name that only the proxy, the stand-in itself, answers for.
            Dim address As String = FormHost.SetServiceAddress("http://uploads.example/ws/Service1.asmx")
            Try
                FormHost.PressHotkeyOn(window)
                Assert.True(host.WaitForRunEnd("Completed uploading file."), host.Log)
                Assert.Contains("(021) Proxy with supplied credentials being used", host.Log)
                ' Exactly one file arrived, carried through the proxy.
                Assert.Single(m_Service.Uploaded())

                host.Do(Sub(f)
                            f.TabControl1.SelectedTab = f.tabSettings
                            ' Selecting rb0 and saving turns the proxy off. Nothing is cleared
                            ' between the two runs, so the count staying at one shows that the
                            ' second upload never arrived.
                            f.rb0.PerformClick()
                            f.btnSaveProxySettings.PerformClick()
                            f.ClearDisplay()
                        End Sub)
                FormHost.PressHotkeyOn(window)
                Assert.True(host.WaitForRunEnd("Error 022 - Image Not Uploaded"), host.Log)
                Assert.Single(m_Service.Uploaded())
            Finally
                FormHost.SetServiceAddress(address)
            End Try
        End Using
    End Sub

End Class
