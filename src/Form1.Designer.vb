Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents txtResults As System.Windows.Forms.TextBox
    Friend WithEvents btnTest As System.Windows.Forms.Button
    Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
    Friend WithEvents ContextMenu1 As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuRestore As System.Windows.Forms.MenuItem
    Friend WithEvents mnuQuit As System.Windows.Forms.MenuItem
    Friend WithEvents btnMinimize As System.Windows.Forms.Button
    Friend WithEvents txtFullPath As System.Windows.Forms.TextBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblURLCopied As System.Windows.Forms.Label
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents ofd1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents tabMain As System.Windows.Forms.TabPage
    Friend WithEvents tabSettings As System.Windows.Forms.TabPage
    Friend WithEvents tabLog As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents rb0 As System.Windows.Forms.RadioButton
    Friend WithEvents rb1 As System.Windows.Forms.RadioButton
    Friend WithEvents rb2 As System.Windows.Forms.RadioButton
    Friend WithEvents lblServer As System.Windows.Forms.Label
    Friend WithEvents lblUserName As System.Windows.Forms.Label
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents txtProxyServer As System.Windows.Forms.TextBox
    Friend WithEvents txtProxyPassword As System.Windows.Forms.TextBox
    Friend WithEvents txtProxyUserName As System.Windows.Forms.TextBox
    Friend WithEvents btnSaveProxySettings As System.Windows.Forms.Button
    Friend WithEvents lblProxySaveMessage As System.Windows.Forms.Label
    Friend WithEvents lblProxyPort As System.Windows.Forms.Label
    Friend WithEvents txtProxyPort As System.Windows.Forms.TextBox
    Friend WithEvents lstLog As System.Windows.Forms.ListBox
    Friend WithEvents llCopyToClipboard As System.Windows.Forms.LinkLabel
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents rbDebugOff As System.Windows.Forms.RadioButton
    Friend WithEvents rbDebugOn As System.Windows.Forms.RadioButton
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents tabWeb As System.Windows.Forms.TabPage
    Friend WithEvents lblWeb As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents txtWeb As System.Windows.Forms.TextBox
    Friend WithEvents txtUserId As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Form1))
        Me.txtResults = New System.Windows.Forms.TextBox()
        Me.btnTest = New System.Windows.Forms.Button()
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.ContextMenu1 = New System.Windows.Forms.ContextMenu()
        Me.mnuRestore = New System.Windows.Forms.MenuItem()
        Me.MenuItem4 = New System.Windows.Forms.MenuItem()
        Me.MenuItem2 = New System.Windows.Forms.MenuItem()
        Me.MenuItem1 = New System.Windows.Forms.MenuItem()
        Me.mnuQuit = New System.Windows.Forms.MenuItem()
        Me.btnMinimize = New System.Windows.Forms.Button()
        Me.txtFullPath = New System.Windows.Forms.TextBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblURLCopied = New System.Windows.Forms.Label()
        Me.ofd1 = New System.Windows.Forms.OpenFileDialog()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.tabMain = New System.Windows.Forms.TabPage()
        Me.llCopyToClipboard = New System.Windows.Forms.LinkLabel()
        Me.tabSettings = New System.Windows.Forms.TabPage()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.rbDebugOn = New System.Windows.Forms.RadioButton()
        Me.rbDebugOff = New System.Windows.Forms.RadioButton()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lblProxyPort = New System.Windows.Forms.Label()
        Me.txtProxyPort = New System.Windows.Forms.TextBox()
        Me.lblProxySaveMessage = New System.Windows.Forms.Label()
        Me.btnSaveProxySettings = New System.Windows.Forms.Button()
        Me.lblPassword = New System.Windows.Forms.Label()
        Me.txtProxyPassword = New System.Windows.Forms.TextBox()
        Me.lblUserName = New System.Windows.Forms.Label()
        Me.txtProxyUserName = New System.Windows.Forms.TextBox()
        Me.lblServer = New System.Windows.Forms.Label()
        Me.txtProxyServer = New System.Windows.Forms.TextBox()
        Me.rb2 = New System.Windows.Forms.RadioButton()
        Me.rb1 = New System.Windows.Forms.RadioButton()
        Me.rb0 = New System.Windows.Forms.RadioButton()
        Me.tabLog = New System.Windows.Forms.TabPage()
        Me.lstLog = New System.Windows.Forms.ListBox()
        Me.tabWeb = New System.Windows.Forms.TabPage()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtUserId = New System.Windows.Forms.TextBox()
        Me.txtWeb = New System.Windows.Forms.TextBox()
        Me.lblWeb = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TabControl1.SuspendLayout()
        Me.tabMain.SuspendLayout()
        Me.tabSettings.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.tabLog.SuspendLayout()
        Me.tabWeb.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtResults
        '
        Me.txtResults.BackColor = System.Drawing.Color.Black
        Me.txtResults.ForeColor = System.Drawing.Color.Yellow
        Me.txtResults.Location = New System.Drawing.Point(8, 8)
        Me.txtResults.Multiline = True
        Me.txtResults.Name = "txtResults"
        Me.txtResults.Size = New System.Drawing.Size(400, 72)
        Me.txtResults.TabIndex = 0
        Me.txtResults.Text = "idle..."
        '
        'btnTest
        '
        Me.btnTest.Location = New System.Drawing.Point(112, 464)
        Me.btnTest.Name = "btnTest"
        Me.btnTest.Size = New System.Drawing.Size(216, 23)
        Me.btnTest.TabIndex = 2
        Me.btnTest.Text = "Simulate <CTRL> <ALT> <F6>"
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.ContextMenu = Me.ContextMenu1
        Me.NotifyIcon1.Icon = CType(resources.GetObject("NotifyIcon1.Icon"), System.Drawing.Icon)
        Me.NotifyIcon1.Text = "BZBezCapture"
        Me.NotifyIcon1.Visible = True
        '
        'ContextMenu1
        '
        Me.ContextMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuRestore, Me.MenuItem4, Me.MenuItem2, Me.MenuItem1, Me.mnuQuit})
        '
        'mnuRestore
        '
        Me.mnuRestore.Index = 0
        Me.mnuRestore.Text = "Restore"
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 1
        Me.MenuItem4.Text = "-"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 2
        Me.MenuItem2.Text = "Manual"
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 3
        Me.MenuItem1.Text = "-"
        '
        'mnuQuit
        '
        Me.mnuQuit.Index = 4
        Me.mnuQuit.Text = "Quit"
        '
        'btnMinimize
        '
        Me.btnMinimize.Location = New System.Drawing.Point(128, 24)
        Me.btnMinimize.Name = "btnMinimize"
        Me.btnMinimize.Size = New System.Drawing.Size(152, 23)
        Me.btnMinimize.TabIndex = 3
        Me.btnMinimize.Text = "Minimize (Send to Tray)"
        '
        'txtFullPath
        '
        Me.txtFullPath.Location = New System.Drawing.Point(8, 320)
        Me.txtFullPath.Name = "txtFullPath"
        Me.txtFullPath.Size = New System.Drawing.Size(400, 20)
        Me.txtFullPath.TabIndex = 4
        Me.txtFullPath.Text = ""
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.SystemColors.ControlLight
        Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox1.Location = New System.Drawing.Point(56, 88)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(300, 225)
        Me.PictureBox1.TabIndex = 5
        Me.PictureBox1.TabStop = False
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.IndianRed
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(400, 16)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Press <Ctrl> <Shift> <F9> to Capture the Active Window"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblURLCopied
        '
        Me.lblURLCopied.ForeColor = System.Drawing.Color.Green
        Me.lblURLCopied.Location = New System.Drawing.Point(264, 344)
        Me.lblURLCopied.Name = "lblURLCopied"
        Me.lblURLCopied.Size = New System.Drawing.Size(144, 16)
        Me.lblURLCopied.TabIndex = 8
        Me.lblURLCopied.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.tabMain)
        Me.TabControl1.Controls.Add(Me.tabSettings)
        Me.TabControl1.Controls.Add(Me.tabLog)
        Me.TabControl1.Controls.Add(Me.tabWeb)
        Me.TabControl1.Location = New System.Drawing.Point(8, 56)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(424, 392)
        Me.TabControl1.TabIndex = 9
        '
        'tabMain
        '
        Me.tabMain.Controls.Add(Me.llCopyToClipboard)
        Me.tabMain.Controls.Add(Me.lblURLCopied)
        Me.tabMain.Controls.Add(Me.PictureBox1)
        Me.tabMain.Controls.Add(Me.txtResults)
        Me.tabMain.Controls.Add(Me.txtFullPath)
        Me.tabMain.Location = New System.Drawing.Point(4, 22)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.Size = New System.Drawing.Size(416, 366)
        Me.tabMain.TabIndex = 0
        Me.tabMain.Text = "Main"
        '
        'llCopyToClipboard
        '
        Me.llCopyToClipboard.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.llCopyToClipboard.Location = New System.Drawing.Point(136, 344)
        Me.llCopyToClipboard.Name = "llCopyToClipboard"
        Me.llCopyToClipboard.Size = New System.Drawing.Size(128, 16)
        Me.llCopyToClipboard.TabIndex = 9
        Me.llCopyToClipboard.TabStop = True
        Me.llCopyToClipboard.Text = "Copy URL to clipboard"
        Me.llCopyToClipboard.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.llCopyToClipboard.Visible = False
        '
        'tabSettings
        '
        Me.tabSettings.Controls.Add(Me.GroupBox2)
        Me.tabSettings.Controls.Add(Me.GroupBox1)
        Me.tabSettings.Location = New System.Drawing.Point(4, 22)
        Me.tabSettings.Name = "tabSettings"
        Me.tabSettings.Size = New System.Drawing.Size(416, 366)
        Me.tabSettings.TabIndex = 1
        Me.tabSettings.Text = "Settings"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.rbDebugOn)
        Me.GroupBox2.Controls.Add(Me.rbDebugOff)
        Me.GroupBox2.Location = New System.Drawing.Point(32, 248)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(88, 64)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Debug Mode"
        '
        'rbDebugOn
        '
        Me.rbDebugOn.Location = New System.Drawing.Point(16, 40)
        Me.rbDebugOn.Name = "rbDebugOn"
        Me.rbDebugOn.Size = New System.Drawing.Size(64, 16)
        Me.rbDebugOn.TabIndex = 1
        Me.rbDebugOn.Text = "On"
        '
        'rbDebugOff
        '
        Me.rbDebugOff.Checked = True
        Me.rbDebugOff.Location = New System.Drawing.Point(16, 24)
        Me.rbDebugOff.Name = "rbDebugOff"
        Me.rbDebugOff.Size = New System.Drawing.Size(64, 16)
        Me.rbDebugOff.TabIndex = 0
        Me.rbDebugOff.TabStop = True
        Me.rbDebugOff.Text = "Off"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lblProxyPort)
        Me.GroupBox1.Controls.Add(Me.txtProxyPort)
        Me.GroupBox1.Controls.Add(Me.lblProxySaveMessage)
        Me.GroupBox1.Controls.Add(Me.btnSaveProxySettings)
        Me.GroupBox1.Controls.Add(Me.lblPassword)
        Me.GroupBox1.Controls.Add(Me.txtProxyPassword)
        Me.GroupBox1.Controls.Add(Me.lblUserName)
        Me.GroupBox1.Controls.Add(Me.txtProxyUserName)
        Me.GroupBox1.Controls.Add(Me.lblServer)
        Me.GroupBox1.Controls.Add(Me.txtProxyServer)
        Me.GroupBox1.Controls.Add(Me.rb2)
        Me.GroupBox1.Controls.Add(Me.rb1)
        Me.GroupBox1.Controls.Add(Me.rb0)
        Me.GroupBox1.Location = New System.Drawing.Point(32, 24)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(360, 208)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Proxy Server"
        '
        'lblProxyPort
        '
        Me.lblProxyPort.Location = New System.Drawing.Point(256, 96)
        Me.lblProxyPort.Name = "lblProxyPort"
        Me.lblProxyPort.Size = New System.Drawing.Size(32, 16)
        Me.lblProxyPort.TabIndex = 12
        Me.lblProxyPort.Text = "Port"
        Me.lblProxyPort.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtProxyPort
        '
        Me.txtProxyPort.Enabled = False
        Me.txtProxyPort.Location = New System.Drawing.Point(296, 96)
        Me.txtProxyPort.Name = "txtProxyPort"
        Me.txtProxyPort.Size = New System.Drawing.Size(48, 20)
        Me.txtProxyPort.TabIndex = 11
        Me.txtProxyPort.Text = ""
        '
        'lblProxySaveMessage
        '
        Me.lblProxySaveMessage.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProxySaveMessage.ForeColor = System.Drawing.Color.LimeGreen
        Me.lblProxySaveMessage.Location = New System.Drawing.Point(16, 184)
        Me.lblProxySaveMessage.Name = "lblProxySaveMessage"
        Me.lblProxySaveMessage.Size = New System.Drawing.Size(240, 16)
        Me.lblProxySaveMessage.TabIndex = 10
        Me.lblProxySaveMessage.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'btnSaveProxySettings
        '
        Me.btnSaveProxySettings.Location = New System.Drawing.Point(272, 176)
        Me.btnSaveProxySettings.Name = "btnSaveProxySettings"
        Me.btnSaveProxySettings.TabIndex = 9
        Me.btnSaveProxySettings.Text = "Save"
        '
        'lblPassword
        '
        Me.lblPassword.Location = New System.Drawing.Point(8, 144)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(72, 16)
        Me.lblPassword.TabIndex = 8
        Me.lblPassword.Text = "Password"
        Me.lblPassword.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtProxyPassword
        '
        Me.txtProxyPassword.Enabled = False
        Me.txtProxyPassword.Location = New System.Drawing.Point(88, 144)
        Me.txtProxyPassword.Name = "txtProxyPassword"
        Me.txtProxyPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtProxyPassword.Size = New System.Drawing.Size(120, 20)
        Me.txtProxyPassword.TabIndex = 7
        Me.txtProxyPassword.Text = ""
        '
        'lblUserName
        '
        Me.lblUserName.Location = New System.Drawing.Point(8, 120)
        Me.lblUserName.Name = "lblUserName"
        Me.lblUserName.Size = New System.Drawing.Size(72, 16)
        Me.lblUserName.TabIndex = 6
        Me.lblUserName.Text = "User Name"
        Me.lblUserName.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtProxyUserName
        '
        Me.txtProxyUserName.Enabled = False
        Me.txtProxyUserName.Location = New System.Drawing.Point(88, 120)
        Me.txtProxyUserName.Name = "txtProxyUserName"
        Me.txtProxyUserName.Size = New System.Drawing.Size(120, 20)
        Me.txtProxyUserName.TabIndex = 5
        Me.txtProxyUserName.Text = ""
        '
        'lblServer
        '
        Me.lblServer.Location = New System.Drawing.Point(8, 96)
        Me.lblServer.Name = "lblServer"
        Me.lblServer.Size = New System.Drawing.Size(72, 16)
        Me.lblServer.TabIndex = 4
        Me.lblServer.Text = "Server"
        Me.lblServer.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtProxyServer
        '
        Me.txtProxyServer.Enabled = False
        Me.txtProxyServer.Location = New System.Drawing.Point(88, 96)
        Me.txtProxyServer.Name = "txtProxyServer"
        Me.txtProxyServer.Size = New System.Drawing.Size(160, 20)
        Me.txtProxyServer.TabIndex = 3
        Me.txtProxyServer.Text = ""
        '
        'rb2
        '
        Me.rb2.Location = New System.Drawing.Point(8, 64)
        Me.rb2.Name = "rb2"
        Me.rb2.Size = New System.Drawing.Size(120, 24)
        Me.rb2.TabIndex = 2
        Me.rb2.Text = "Manual"
        '
        'rb1
        '
        Me.rb1.Location = New System.Drawing.Point(8, 40)
        Me.rb1.Name = "rb1"
        Me.rb1.Size = New System.Drawing.Size(120, 24)
        Me.rb1.TabIndex = 1
        Me.rb1.Text = "Automatic"
        '
        'rb0
        '
        Me.rb0.Checked = True
        Me.rb0.Location = New System.Drawing.Point(8, 16)
        Me.rb0.Name = "rb0"
        Me.rb0.Size = New System.Drawing.Size(120, 24)
        Me.rb0.TabIndex = 0
        Me.rb0.TabStop = True
        Me.rb0.Text = "No Proxy Server"
        '
        'tabLog
        '
        Me.tabLog.Controls.Add(Me.lstLog)
        Me.tabLog.Location = New System.Drawing.Point(4, 22)
        Me.tabLog.Name = "tabLog"
        Me.tabLog.Size = New System.Drawing.Size(416, 366)
        Me.tabLog.TabIndex = 2
        Me.tabLog.Text = "Log"
        '
        'lstLog
        '
        Me.lstLog.BackColor = System.Drawing.Color.Black
        Me.lstLog.ForeColor = System.Drawing.Color.PaleGreen
        Me.lstLog.Location = New System.Drawing.Point(0, 0)
        Me.lstLog.Name = "lstLog"
        Me.lstLog.Size = New System.Drawing.Size(416, 368)
        Me.lstLog.TabIndex = 9
        '
        'tabWeb
        '
        Me.tabWeb.Controls.Add(Me.Label6)
        Me.tabWeb.Controls.Add(Me.Label5)
        Me.tabWeb.Controls.Add(Me.Label4)
        Me.tabWeb.Controls.Add(Me.Label3)
        Me.tabWeb.Controls.Add(Me.Label2)
        Me.tabWeb.Controls.Add(Me.txtUserId)
        Me.tabWeb.Controls.Add(Me.txtWeb)
        Me.tabWeb.Controls.Add(Me.lblWeb)
        Me.tabWeb.Location = New System.Drawing.Point(4, 22)
        Me.tabWeb.Name = "tabWeb"
        Me.tabWeb.Size = New System.Drawing.Size(416, 366)
        Me.tabWeb.TabIndex = 3
        Me.tabWeb.Text = "Web"
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(72, 56)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(72, 24)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "User ID:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtUserId
        '
        Me.txtUserId.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtUserId.Location = New System.Drawing.Point(144, 56)
        Me.txtUserId.Name = "txtUserId"
        Me.txtUserId.ReadOnly = True
        Me.txtUserId.Size = New System.Drawing.Size(192, 22)
        Me.txtUserId.TabIndex = 2
        Me.txtUserId.Text = "[User ID]"
        '
        'txtWeb
        '
        Me.txtWeb.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtWeb.Location = New System.Drawing.Point(16, 184)
        Me.txtWeb.Name = "txtWeb"
        Me.txtWeb.ReadOnly = True
        Me.txtWeb.Size = New System.Drawing.Size(384, 22)
        Me.txtWeb.TabIndex = 1
        Me.txtWeb.Text = "http://capture-portal.example/ui/login.aspx"
        Me.txtWeb.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblWeb
        '
        Me.lblWeb.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWeb.Location = New System.Drawing.Point(48, 136)
        Me.lblWeb.Name = "lblWeb"
        Me.lblWeb.Size = New System.Drawing.Size(320, 40)
        Me.lblWeb.TabIndex = 0
        Me.lblWeb.Text = "To view previously captured and uploaded images, please visit the following url:"
        Me.lblWeb.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Timer1
        '
        Me.Timer1.Interval = 300
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(360, 16)
        Me.Button1.Name = "Button1"
        Me.Button1.TabIndex = 10
        Me.Button1.Text = "Button1"
        Me.Button1.Visible = False
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(24, 256)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(152, 24)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Demo Email Address:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(24, 280)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(152, 24)
        Me.Label4.TabIndex = 5
        Me.Label4.Text = "Demo Password:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(192, 256)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(152, 24)
        Me.Label5.TabIndex = 6
        Me.Label5.Text = "demo"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(192, 280)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(152, 24)
        Me.Label6.TabIndex = 7
        Me.Label6.Text = "password"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(442, 458)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnMinimize)
        Me.Controls.Add(Me.btnTest)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Form1"
        Me.Text = "BZBezCapture"
        Me.TabControl1.ResumeLayout(False)
        Me.tabMain.ResumeLayout(False)
        Me.tabSettings.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.tabLog.ResumeLayout(False)
        Me.tabWeb.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
