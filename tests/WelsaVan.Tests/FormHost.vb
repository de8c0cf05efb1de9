Imports System.Configuration
Imports System.Threading

''' <summary>
''' Runs a Form1 as the program does, on its own UI thread, in a working folder holding the status
''' icons (a fresh one unless given, so that settings and log start empty).
''' </summary>
Friend Class FormHost
    Implements IDisposable

    Public Form As Form1
    Public ReadOnly Folder As String
    Private ReadOnly m_Thread As Thread

    Public Sub New(Optional ByVal folder As String = Nothing)
        If folder Is Nothing Then
            folder = NewFolder()
            Directory.CreateDirectory(Path.Combine(folder, "resources"))
            For Each icon As String In Directory.GetFiles(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "resources"))
                File.Copy(icon, Path.Combine(folder, "resources", Path.GetFileName(icon)))
            Next
        End If
        Me.Folder = folder
        Environment.CurrentDirectory = folder
        Dim shown As New ManualResetEvent(False)
        m_Thread = New Thread(Sub()
                                  Form = New Form1
                                  AddHandler Form.Shown, Sub() shown.Set()
                                  Application.Run(Form)
                              End Sub)
        m_Thread.SetApartmentState(ApartmentState.STA)
        m_Thread.Start()
        Assert.True(shown.WaitOne(20000), "Form1 did not open")
    End Sub

    Public Shared Function NewFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "welsavan-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>
    ''' Runs code on the form's UI thread, as its own event handlers run.
    ''' </summary>
    Public Function [Do](Of T)(ByVal work As Func(Of Form1, T)) As T
        Return CType(Form.Invoke(work, Form), T)
    End Function

    Public Sub [Do](ByVal work As Action(Of Form1))
        Form.Invoke(work, Form)
    End Sub

    ''' <summary>
    ''' Waits until the condition, read on the UI thread, holds.
    ''' </summary>
    Public Function WaitFor(ByVal condition As Func(Of Form1, Boolean), Optional ByVal seconds As Integer = 30) As Boolean
        Dim until As Date = Now.AddSeconds(seconds)
        Do
            If [Do](condition) Then Return True
            Thread.Sleep(100)
        Loop While Now < until
        Return False
    End Function

    Public ReadOnly Property Log As String
        Get
            Return [Do](Function(f) String.Join(vbLf, f.lstLog.Items.Cast(Of String)))
        End Get
    End Property

    Public ReadOnly Property Results As String
        Get
            Return [Do](Function(f) f.txtResults.Text)
        End Get
    End Property

    ''' <summary>
    ''' Opens a borderless window of one colour beside Form1, closed with it, and gives its handle
    ''' once the X server shows it drawn.
    ''' </summary>
    Public Function ShowWindow(ByVal colour As Color, ByVal size As Size) As IntPtr
        Dim handle As IntPtr = [Do](Function(f)
                                        Dim window As New Form With {.BackColor = colour, .FormBorderStyle = FormBorderStyle.None, .StartPosition = FormStartPosition.Manual, .Location = New Point(660, 100), .Size = size, .Owner = f}
                                        window.Show()
                                        Return window.Handle
                                    End Function)
        Assert.True(SpinWait.SpinUntil(Function()
                                           Using shot As Bitmap = CType(New ScreenCapture().CaptureWindow(handle), Bitmap)
                                               Return shot.GetPixel(shot.Width \ 2, shot.Height \ 2).ToArgb() = colour.ToArgb()
                                           End Using
                                       End Function, 10000), "the window was not drawn")
        Return handle
    End Function

    ''' <summary>
    ''' Gives the X keyboard focus to a window and presses the program's hotkey, Ctrl+Shift+F9.
    ''' </summary>
    Public Shared Sub PressHotkeyOn(ByVal window As IntPtr)
        Xdo("windowraise " & window.ToString & " windowfocus --sync " & window.ToString)
        Xdo("key ctrl+shift+F9")
    End Sub

    Public Shared Function Xdo(ByVal arguments As String) As String
        Dim start As New Diagnostics.ProcessStartInfo("xdotool", arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using xdotool As Diagnostics.Process = Diagnostics.Process.Start(start)
            Dim output As String = xdotool.StandardOutput.ReadToEnd()
            xdotool.WaitForExit()
            Return output.Trim()
        End Using
    End Function

    ''' <summary>
    ''' Waits for the end of a capture run: its last message shown and the tray icon no longer
    ''' flashing.
    ''' </summary>
    Public Function WaitForRunEnd(ByVal message As String) As Boolean
        Return WaitFor(Function(f) f.txtResults.Text.Contains(message) AndAlso Not f.Timer1.Enabled)
    End Function

    ''' <summary>
    ''' Points the program's upload service address, the setting that Service1 reads, at url, and
    ''' gives the address it had.
    ''' </summary>
    Public Shared Function SetServiceAddress(ByVal url As String) As String
        Dim config As Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
        Dim setting As KeyValueConfigurationElement = config.AppSettings.Settings("WelsaVan_com_bzbdigital_www_Service1")
        Dim previous As String = setting.Value
        setting.Value = url
        config.Save()
        Return previous
    End Function

    ''' <summary>
    ''' Waits for the form's thread to end, then lets Mono send what the closed window left for the
    ''' X server (its destruction), as the program's exit would.
    ''' </summary>
    Public Sub WaitClosed()
        Assert.True(m_Thread.Join(20000), "Form1 did not close")
        Application.DoEvents()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Form.IsDisposed Then [Do](Sub(f) f.Close())
        WaitClosed()
    End Sub

End Class
