Namespace DataCheck
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Main
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Main))
        Me.TabControl = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.Monitor2Text = New System.Windows.Forms.TextBox()
        Me.Monitor1Text = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.DirectXText = New System.Windows.Forms.TextBox()
        Me.DirectXLabel = New System.Windows.Forms.Label()
        Me.OS3Text = New System.Windows.Forms.TextBox()
        Me.HDDList = New System.Windows.Forms.ListBox()
        Me.HDDLabel = New System.Windows.Forms.Label()
        Me.SOUNDText = New System.Windows.Forms.TextBox()
        Me.SOUNDLabel = New System.Windows.Forms.Label()
        Me.Graphic2Text = New System.Windows.Forms.TextBox()
        Me.Graphic1Text = New System.Windows.Forms.TextBox()
        Me.GraphicLabel = New System.Windows.Forms.Label()
        Me.MemoryText = New System.Windows.Forms.TextBox()
        Me.MemoryLabel = New System.Windows.Forms.Label()
        Me.CPULabel = New System.Windows.Forms.Label()
        Me.CPUText = New System.Windows.Forms.TextBox()
        Me.OS2Text = New System.Windows.Forms.TextBox()
        Me.OS1Text = New System.Windows.Forms.TextBox()
        Me.OSLabel = New System.Windows.Forms.Label()
        Me.Mother2Text = New System.Windows.Forms.TextBox()
        Me.Mother1Text = New System.Windows.Forms.TextBox()
        Me.MotherLabel = New System.Windows.Forms.Label()
        Me.BIOSText = New System.Windows.Forms.TextBox()
        Me.BIOSLabel = New System.Windows.Forms.Label()
        Me.GlobalIPAdressText = New System.Windows.Forms.TextBox()
        Me.GlobalIPAdressLabel = New System.Windows.Forms.Label()
        Me.IPAdressLabel = New System.Windows.Forms.Label()
        Me.HostNameLabel = New System.Windows.Forms.Label()
        Me.HostNameText = New System.Windows.Forms.TextBox()
        Me.IPAdressText = New System.Windows.Forms.TextBox()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.InstallList = New System.Windows.Forms.ListBox()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.ApplicationList = New System.Windows.Forms.ListBox()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.ProcessList = New System.Windows.Forms.ListBox()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.PrinterLabel = New System.Windows.Forms.Label()
        Me.PrinterText = New System.Windows.Forms.TextBox()
        Me.FontList = New System.Windows.Forms.ListBox()
        Me.MenuStrip = New System.Windows.Forms.MenuStrip()
        Me.SetLinkMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.SettingMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.InstallMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.InstallMenuOn = New System.Windows.Forms.ToolStripMenuItem()
        Me.InstallMenuOff = New System.Windows.Forms.ToolStripMenuItem()
        Me.ApplicationMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ApplicationMenuOn = New System.Windows.Forms.ToolStripMenuItem()
        Me.ApplicationMenuOff = New System.Windows.Forms.ToolStripMenuItem()
        Me.ProcessMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ProcessMenuOn = New System.Windows.Forms.ToolStripMenuItem()
        Me.ProcessMenuOff = New System.Windows.Forms.ToolStripMenuItem()
        Me.PrinterFontMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.PrinterFontMenuOn = New System.Windows.Forms.ToolStripMenuItem()
        Me.PrinterFontMenuOff = New System.Windows.Forms.ToolStripMenuItem()
        Me.OutputMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.OutputTextMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.InfoMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ProductionMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.AllCheckMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.AllCheckOnMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.AllCheckOffMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.TabControl.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.MenuStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl
        '
        Me.TabControl.Controls.Add(Me.TabPage1)
        Me.TabControl.Controls.Add(Me.TabPage2)
        Me.TabControl.Controls.Add(Me.TabPage5)
        Me.TabControl.Controls.Add(Me.TabPage3)
        Me.TabControl.Controls.Add(Me.TabPage4)
        Me.TabControl.Location = New System.Drawing.Point(7, 33)
        Me.TabControl.Name = "TabControl"
        Me.TabControl.SelectedIndex = 0
        Me.TabControl.Size = New System.Drawing.Size(403, 435)
        Me.TabControl.TabIndex = 26
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.Monitor2Text)
        Me.TabPage1.Controls.Add(Me.Monitor1Text)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Controls.Add(Me.DirectXText)
        Me.TabPage1.Controls.Add(Me.DirectXLabel)
        Me.TabPage1.Controls.Add(Me.OS3Text)
        Me.TabPage1.Controls.Add(Me.HDDList)
        Me.TabPage1.Controls.Add(Me.HDDLabel)
        Me.TabPage1.Controls.Add(Me.SOUNDText)
        Me.TabPage1.Controls.Add(Me.SOUNDLabel)
        Me.TabPage1.Controls.Add(Me.Graphic2Text)
        Me.TabPage1.Controls.Add(Me.Graphic1Text)
        Me.TabPage1.Controls.Add(Me.GraphicLabel)
        Me.TabPage1.Controls.Add(Me.MemoryText)
        Me.TabPage1.Controls.Add(Me.MemoryLabel)
        Me.TabPage1.Controls.Add(Me.CPULabel)
        Me.TabPage1.Controls.Add(Me.CPUText)
        Me.TabPage1.Controls.Add(Me.OS2Text)
        Me.TabPage1.Controls.Add(Me.OS1Text)
        Me.TabPage1.Controls.Add(Me.OSLabel)
        Me.TabPage1.Controls.Add(Me.Mother2Text)
        Me.TabPage1.Controls.Add(Me.Mother1Text)
        Me.TabPage1.Controls.Add(Me.MotherLabel)
        Me.TabPage1.Controls.Add(Me.BIOSText)
        Me.TabPage1.Controls.Add(Me.BIOSLabel)
        Me.TabPage1.Controls.Add(Me.GlobalIPAdressText)
        Me.TabPage1.Controls.Add(Me.GlobalIPAdressLabel)
        Me.TabPage1.Controls.Add(Me.IPAdressLabel)
        Me.TabPage1.Controls.Add(Me.HostNameLabel)
        Me.TabPage1.Controls.Add(Me.HostNameText)
        Me.TabPage1.Controls.Add(Me.IPAdressText)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(395, 409)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "システム"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'Monitor2Text
        '
        Me.Monitor2Text.Location = New System.Drawing.Point(248, 114)
        Me.Monitor2Text.Name = "Monitor2Text"
        Me.Monitor2Text.Size = New System.Drawing.Size(136, 19)
        Me.Monitor2Text.TabIndex = 42
        '
        'Monitor1Text
        '
        Me.Monitor1Text.Location = New System.Drawing.Point(100, 114)
        Me.Monitor1Text.Name = "Monitor1Text"
        Me.Monitor1Text.Size = New System.Drawing.Size(136, 19)
        Me.Monitor1Text.TabIndex = 41
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(11, 117)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(41, 12)
        Me.Label1.TabIndex = 40
        Me.Label1.Text = "モニター"
        '
        'DirectXText
        '
        Me.DirectXText.Location = New System.Drawing.Point(290, 214)
        Me.DirectXText.Name = "DirectXText"
        Me.DirectXText.Size = New System.Drawing.Size(94, 19)
        Me.DirectXText.TabIndex = 39
        '
        'DirectXLabel
        '
        Me.DirectXLabel.AutoSize = True
        Me.DirectXLabel.Location = New System.Drawing.Point(206, 217)
        Me.DirectXLabel.Name = "DirectXLabel"
        Me.DirectXLabel.Size = New System.Drawing.Size(43, 12)
        Me.DirectXLabel.TabIndex = 38
        Me.DirectXLabel.Text = "DirectX"
        '
        'OS3Text
        '
        Me.OS3Text.Location = New System.Drawing.Point(248, 164)
        Me.OS3Text.Name = "OS3Text"
        Me.OS3Text.Size = New System.Drawing.Size(136, 19)
        Me.OS3Text.TabIndex = 37
        '
        'HDDList
        '
        Me.HDDList.FormattingEnabled = True
        Me.HDDList.ItemHeight = 12
        Me.HDDList.Location = New System.Drawing.Point(101, 314)
        Me.HDDList.Name = "HDDList"
        Me.HDDList.Size = New System.Drawing.Size(283, 76)
        Me.HDDList.TabIndex = 36
        '
        'HDDLabel
        '
        Me.HDDLabel.AutoSize = True
        Me.HDDLabel.Location = New System.Drawing.Point(9, 314)
        Me.HDDLabel.Name = "HDDLabel"
        Me.HDDLabel.Size = New System.Drawing.Size(29, 12)
        Me.HDDLabel.TabIndex = 35
        Me.HDDLabel.Text = "HDD"
        '
        'SOUNDText
        '
        Me.SOUNDText.Location = New System.Drawing.Point(100, 289)
        Me.SOUNDText.Name = "SOUNDText"
        Me.SOUNDText.Size = New System.Drawing.Size(284, 19)
        Me.SOUNDText.TabIndex = 34
        '
        'SOUNDLabel
        '
        Me.SOUNDLabel.AutoSize = True
        Me.SOUNDLabel.Location = New System.Drawing.Point(9, 292)
        Me.SOUNDLabel.Name = "SOUNDLabel"
        Me.SOUNDLabel.Size = New System.Drawing.Size(70, 12)
        Me.SOUNDLabel.TabIndex = 33
        Me.SOUNDLabel.Text = "サウンドカード"
        '
        'Graphic2Text
        '
        Me.Graphic2Text.Location = New System.Drawing.Point(100, 264)
        Me.Graphic2Text.Name = "Graphic2Text"
        Me.Graphic2Text.Size = New System.Drawing.Size(284, 19)
        Me.Graphic2Text.TabIndex = 32
        '
        'Graphic1Text
        '
        Me.Graphic1Text.Location = New System.Drawing.Point(100, 239)
        Me.Graphic1Text.Name = "Graphic1Text"
        Me.Graphic1Text.Size = New System.Drawing.Size(284, 19)
        Me.Graphic1Text.TabIndex = 31
        '
        'GraphicLabel
        '
        Me.GraphicLabel.AutoSize = True
        Me.GraphicLabel.Location = New System.Drawing.Point(9, 242)
        Me.GraphicLabel.Name = "GraphicLabel"
        Me.GraphicLabel.Size = New System.Drawing.Size(81, 12)
        Me.GraphicLabel.TabIndex = 30
        Me.GraphicLabel.Text = "グラフィックボード"
        '
        'MemoryText
        '
        Me.MemoryText.Location = New System.Drawing.Point(100, 214)
        Me.MemoryText.Name = "MemoryText"
        Me.MemoryText.Size = New System.Drawing.Size(94, 19)
        Me.MemoryText.TabIndex = 29
        '
        'MemoryLabel
        '
        Me.MemoryLabel.AutoSize = True
        Me.MemoryLabel.Location = New System.Drawing.Point(9, 217)
        Me.MemoryLabel.Name = "MemoryLabel"
        Me.MemoryLabel.Size = New System.Drawing.Size(29, 12)
        Me.MemoryLabel.TabIndex = 28
        Me.MemoryLabel.Text = "メモリ"
        '
        'CPULabel
        '
        Me.CPULabel.AutoSize = True
        Me.CPULabel.Location = New System.Drawing.Point(9, 192)
        Me.CPULabel.Name = "CPULabel"
        Me.CPULabel.Size = New System.Drawing.Size(28, 12)
        Me.CPULabel.TabIndex = 27
        Me.CPULabel.Text = "CPU"
        '
        'CPUText
        '
        Me.CPUText.Location = New System.Drawing.Point(101, 189)
        Me.CPUText.Name = "CPUText"
        Me.CPUText.Size = New System.Drawing.Size(283, 19)
        Me.CPUText.TabIndex = 26
        '
        'OS2Text
        '
        Me.OS2Text.Location = New System.Drawing.Point(100, 164)
        Me.OS2Text.Name = "OS2Text"
        Me.OS2Text.Size = New System.Drawing.Size(136, 19)
        Me.OS2Text.TabIndex = 25
        '
        'OS1Text
        '
        Me.OS1Text.Location = New System.Drawing.Point(100, 139)
        Me.OS1Text.Name = "OS1Text"
        Me.OS1Text.Size = New System.Drawing.Size(284, 19)
        Me.OS1Text.TabIndex = 24
        '
        'OSLabel
        '
        Me.OSLabel.AutoSize = True
        Me.OSLabel.Location = New System.Drawing.Point(10, 142)
        Me.OSLabel.Name = "OSLabel"
        Me.OSLabel.Size = New System.Drawing.Size(20, 12)
        Me.OSLabel.TabIndex = 23
        Me.OSLabel.Text = "OS"
        '
        'Mother2Text
        '
        Me.Mother2Text.Location = New System.Drawing.Point(248, 89)
        Me.Mother2Text.Name = "Mother2Text"
        Me.Mother2Text.Size = New System.Drawing.Size(136, 19)
        Me.Mother2Text.TabIndex = 20
        '
        'Mother1Text
        '
        Me.Mother1Text.Location = New System.Drawing.Point(100, 89)
        Me.Mother1Text.Name = "Mother1Text"
        Me.Mother1Text.Size = New System.Drawing.Size(136, 19)
        Me.Mother1Text.TabIndex = 19
        '
        'MotherLabel
        '
        Me.MotherLabel.AutoSize = True
        Me.MotherLabel.Location = New System.Drawing.Point(10, 92)
        Me.MotherLabel.Name = "MotherLabel"
        Me.MotherLabel.Size = New System.Drawing.Size(63, 12)
        Me.MotherLabel.TabIndex = 18
        Me.MotherLabel.Text = "マザーボード"
        '
        'BIOSText
        '
        Me.BIOSText.Location = New System.Drawing.Point(101, 64)
        Me.BIOSText.Name = "BIOSText"
        Me.BIOSText.Size = New System.Drawing.Size(283, 19)
        Me.BIOSText.TabIndex = 17
        '
        'BIOSLabel
        '
        Me.BIOSLabel.AutoSize = True
        Me.BIOSLabel.Location = New System.Drawing.Point(10, 67)
        Me.BIOSLabel.Name = "BIOSLabel"
        Me.BIOSLabel.Size = New System.Drawing.Size(31, 12)
        Me.BIOSLabel.TabIndex = 16
        Me.BIOSLabel.Text = "BIOS"
        '
        'GlobalIPAdressText
        '
        Me.GlobalIPAdressText.Location = New System.Drawing.Point(290, 39)
        Me.GlobalIPAdressText.Name = "GlobalIPAdressText"
        Me.GlobalIPAdressText.Size = New System.Drawing.Size(94, 19)
        Me.GlobalIPAdressText.TabIndex = 11
        '
        'GlobalIPAdressLabel
        '
        Me.GlobalIPAdressLabel.AutoSize = True
        Me.GlobalIPAdressLabel.Location = New System.Drawing.Point(206, 42)
        Me.GlobalIPAdressLabel.Name = "GlobalIPAdressLabel"
        Me.GlobalIPAdressLabel.Size = New System.Drawing.Size(63, 12)
        Me.GlobalIPAdressLabel.TabIndex = 10
        Me.GlobalIPAdressLabel.Text = "グローバルIP"
        '
        'IPAdressLabel
        '
        Me.IPAdressLabel.AutoSize = True
        Me.IPAdressLabel.Location = New System.Drawing.Point(9, 42)
        Me.IPAdressLabel.Name = "IPAdressLabel"
        Me.IPAdressLabel.Size = New System.Drawing.Size(69, 12)
        Me.IPAdressLabel.TabIndex = 9
        Me.IPAdressLabel.Text = "プライベートIP"
        '
        'HostNameLabel
        '
        Me.HostNameLabel.AutoSize = True
        Me.HostNameLabel.Location = New System.Drawing.Point(9, 17)
        Me.HostNameLabel.Name = "HostNameLabel"
        Me.HostNameLabel.Size = New System.Drawing.Size(44, 12)
        Me.HostNameLabel.TabIndex = 8
        Me.HostNameLabel.Text = "ホスト名"
        '
        'HostNameText
        '
        Me.HostNameText.Location = New System.Drawing.Point(100, 14)
        Me.HostNameText.Name = "HostNameText"
        Me.HostNameText.Size = New System.Drawing.Size(284, 19)
        Me.HostNameText.TabIndex = 7
        '
        'IPAdressText
        '
        Me.IPAdressText.Location = New System.Drawing.Point(100, 39)
        Me.IPAdressText.Name = "IPAdressText"
        Me.IPAdressText.Size = New System.Drawing.Size(94, 19)
        Me.IPAdressText.TabIndex = 6
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.InstallList)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(395, 409)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "インストールソフト"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'InstallList
        '
        Me.InstallList.FormattingEnabled = True
        Me.InstallList.ItemHeight = 12
        Me.InstallList.Location = New System.Drawing.Point(13, 18)
        Me.InstallList.Name = "InstallList"
        Me.InstallList.Size = New System.Drawing.Size(372, 376)
        Me.InstallList.TabIndex = 26
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.ApplicationList)
        Me.TabPage5.Location = New System.Drawing.Point(4, 22)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Size = New System.Drawing.Size(395, 409)
        Me.TabPage5.TabIndex = 4
        Me.TabPage5.Text = "アプリケーション"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'ApplicationList
        '
        Me.ApplicationList.FormattingEnabled = True
        Me.ApplicationList.ItemHeight = 12
        Me.ApplicationList.Location = New System.Drawing.Point(13, 16)
        Me.ApplicationList.Name = "ApplicationList"
        Me.ApplicationList.Size = New System.Drawing.Size(373, 376)
        Me.ApplicationList.TabIndex = 28
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.ProcessList)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(395, 409)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "プロセス"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'ProcessList
        '
        Me.ProcessList.FormattingEnabled = True
        Me.ProcessList.ItemHeight = 12
        Me.ProcessList.Location = New System.Drawing.Point(13, 18)
        Me.ProcessList.Name = "ProcessList"
        Me.ProcessList.Size = New System.Drawing.Size(373, 376)
        Me.ProcessList.TabIndex = 27
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.PrinterLabel)
        Me.TabPage4.Controls.Add(Me.PrinterText)
        Me.TabPage4.Controls.Add(Me.FontList)
        Me.TabPage4.Location = New System.Drawing.Point(4, 22)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Size = New System.Drawing.Size(395, 409)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "プリンタ＆フォント"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'PrinterLabel
        '
        Me.PrinterLabel.AutoSize = True
        Me.PrinterLabel.Location = New System.Drawing.Point(11, 6)
        Me.PrinterLabel.Name = "PrinterLabel"
        Me.PrinterLabel.Size = New System.Drawing.Size(50, 12)
        Me.PrinterLabel.TabIndex = 30
        Me.PrinterLabel.Text = "プリンタ名"
        '
        'PrinterText
        '
        Me.PrinterText.Location = New System.Drawing.Point(102, 3)
        Me.PrinterText.Name = "PrinterText"
        Me.PrinterText.Size = New System.Drawing.Size(284, 19)
        Me.PrinterText.TabIndex = 29
        '
        'FontList
        '
        Me.FontList.FormattingEnabled = True
        Me.FontList.ItemHeight = 12
        Me.FontList.Location = New System.Drawing.Point(13, 28)
        Me.FontList.Name = "FontList"
        Me.FontList.Size = New System.Drawing.Size(373, 364)
        Me.FontList.TabIndex = 28
        '
        'MenuStrip
        '
        Me.MenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SetLinkMenu, Me.OutputMenu, Me.InfoMenu})
        Me.MenuStrip.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip.Name = "MenuStrip"
        Me.MenuStrip.Size = New System.Drawing.Size(418, 26)
        Me.MenuStrip.TabIndex = 27
        Me.MenuStrip.Text = "MenuStrip1"
        '
        'SetLinkMenu
        '
        Me.SetLinkMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SettingMenu, Me.ToolStripSeparator1, Me.InstallMenu, Me.ApplicationMenu, Me.ProcessMenu, Me.PrinterFontMenu, Me.ToolStripSeparator3, Me.AllCheckMenu})
        Me.SetLinkMenu.Name = "SetLinkMenu"
        Me.SetLinkMenu.Size = New System.Drawing.Size(44, 22)
        Me.SetLinkMenu.Text = "設定"
        '
        'SettingMenu
        '
        Me.SettingMenu.Name = "SettingMenu"
        Me.SettingMenu.Size = New System.Drawing.Size(184, 22)
        Me.SettingMenu.Text = "外部リンク設定"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(181, 6)
        '
        'InstallMenu
        '
        Me.InstallMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.InstallMenuOn, Me.InstallMenuOff})
        Me.InstallMenu.Name = "InstallMenu"
        Me.InstallMenu.Size = New System.Drawing.Size(184, 22)
        Me.InstallMenu.Text = "インストールソフト"
        '
        'InstallMenuOn
        '
        Me.InstallMenuOn.Checked = True
        Me.InstallMenuOn.CheckState = System.Windows.Forms.CheckState.Checked
        Me.InstallMenuOn.Name = "InstallMenuOn"
        Me.InstallMenuOn.Size = New System.Drawing.Size(136, 22)
        Me.InstallMenuOn.Text = "使用する"
        '
        'InstallMenuOff
        '
        Me.InstallMenuOff.Name = "InstallMenuOff"
        Me.InstallMenuOff.Size = New System.Drawing.Size(136, 22)
        Me.InstallMenuOff.Text = "使用しない"
        '
        'ApplicationMenu
        '
        Me.ApplicationMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ApplicationMenuOn, Me.ApplicationMenuOff})
        Me.ApplicationMenu.Name = "ApplicationMenu"
        Me.ApplicationMenu.Size = New System.Drawing.Size(184, 22)
        Me.ApplicationMenu.Text = "アプリケーション"
        '
        'ApplicationMenuOn
        '
        Me.ApplicationMenuOn.Checked = True
        Me.ApplicationMenuOn.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ApplicationMenuOn.Name = "ApplicationMenuOn"
        Me.ApplicationMenuOn.Size = New System.Drawing.Size(136, 22)
        Me.ApplicationMenuOn.Text = "使用する"
        '
        'ApplicationMenuOff
        '
        Me.ApplicationMenuOff.Name = "ApplicationMenuOff"
        Me.ApplicationMenuOff.Size = New System.Drawing.Size(136, 22)
        Me.ApplicationMenuOff.Text = "使用しない"
        '
        'ProcessMenu
        '
        Me.ProcessMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ProcessMenuOn, Me.ProcessMenuOff})
        Me.ProcessMenu.Name = "ProcessMenu"
        Me.ProcessMenu.Size = New System.Drawing.Size(184, 22)
        Me.ProcessMenu.Text = "プロセス"
        '
        'ProcessMenuOn
        '
        Me.ProcessMenuOn.Checked = True
        Me.ProcessMenuOn.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ProcessMenuOn.Name = "ProcessMenuOn"
        Me.ProcessMenuOn.Size = New System.Drawing.Size(136, 22)
        Me.ProcessMenuOn.Text = "使用する"
        '
        'ProcessMenuOff
        '
        Me.ProcessMenuOff.Name = "ProcessMenuOff"
        Me.ProcessMenuOff.Size = New System.Drawing.Size(136, 22)
        Me.ProcessMenuOff.Text = "使用しない"
        '
        'PrinterFontMenu
        '
        Me.PrinterFontMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PrinterFontMenuOn, Me.PrinterFontMenuOff})
        Me.PrinterFontMenu.Name = "PrinterFontMenu"
        Me.PrinterFontMenu.Size = New System.Drawing.Size(184, 22)
        Me.PrinterFontMenu.Text = "プリンタ＆フォント"
        '
        'PrinterFontMenuOn
        '
        Me.PrinterFontMenuOn.Checked = True
        Me.PrinterFontMenuOn.CheckState = System.Windows.Forms.CheckState.Checked
        Me.PrinterFontMenuOn.Name = "PrinterFontMenuOn"
        Me.PrinterFontMenuOn.Size = New System.Drawing.Size(152, 22)
        Me.PrinterFontMenuOn.Text = "使用する"
        '
        'PrinterFontMenuOff
        '
        Me.PrinterFontMenuOff.Name = "PrinterFontMenuOff"
        Me.PrinterFontMenuOff.Size = New System.Drawing.Size(152, 22)
        Me.PrinterFontMenuOff.Text = "使用しない"
        '
        'OutputMenu
        '
        Me.OutputMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OutputTextMenu})
        Me.OutputMenu.Name = "OutputMenu"
        Me.OutputMenu.Size = New System.Drawing.Size(44, 22)
        Me.OutputMenu.Text = "出力"
        '
        'OutputTextMenu
        '
        Me.OutputTextMenu.Name = "OutputTextMenu"
        Me.OutputTextMenu.Size = New System.Drawing.Size(184, 22)
        Me.OutputTextMenu.Text = "結果をテキスに保存"
        '
        'InfoMenu
        '
        Me.InfoMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.HelpMenu, Me.ToolStripSeparator2, Me.ProductionMenu})
        Me.InfoMenu.Name = "InfoMenu"
        Me.InfoMenu.Size = New System.Drawing.Size(44, 22)
        Me.InfoMenu.Text = "情報"
        '
        'HelpMenu
        '
        Me.HelpMenu.Name = "HelpMenu"
        Me.HelpMenu.Size = New System.Drawing.Size(152, 22)
        Me.HelpMenu.Text = "ヘルプ"
        '
        'ProductionMenu
        '
        Me.ProductionMenu.Name = "ProductionMenu"
        Me.ProductionMenu.Size = New System.Drawing.Size(152, 22)
        Me.ProductionMenu.Text = "バージョン"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(149, 6)
        '
        'AllCheckMenu
        '
        Me.AllCheckMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AllCheckOnMenu, Me.AllCheckOffMenu})
        Me.AllCheckMenu.Name = "AllCheckMenu"
        Me.AllCheckMenu.Size = New System.Drawing.Size(184, 22)
        Me.AllCheckMenu.Text = "一括"
        '
        'AllCheckOnMenu
        '
        Me.AllCheckOnMenu.Name = "AllCheckOnMenu"
        Me.AllCheckOnMenu.Size = New System.Drawing.Size(152, 22)
        Me.AllCheckOnMenu.Text = "使用する"
        '
        'AllCheckOffMenu
        '
        Me.AllCheckOffMenu.Name = "AllCheckOffMenu"
        Me.AllCheckOffMenu.Size = New System.Drawing.Size(152, 22)
        Me.AllCheckOffMenu.Text = "使用しない"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(181, 6)
        '
        'Main
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(418, 472)
        Me.Controls.Add(Me.TabControl)
        Me.Controls.Add(Me.MenuStrip)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip
        Me.Name = "Main"
        Me.Text = "データしゅっとく"
        Me.TabControl.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage5.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage4.PerformLayout()
        Me.MenuStrip.ResumeLayout(False)
        Me.MenuStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TabControl As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents HDDList As System.Windows.Forms.ListBox
    Friend WithEvents HDDLabel As System.Windows.Forms.Label
    Friend WithEvents SOUNDText As System.Windows.Forms.TextBox
    Friend WithEvents SOUNDLabel As System.Windows.Forms.Label
    Friend WithEvents Graphic2Text As System.Windows.Forms.TextBox
    Friend WithEvents Graphic1Text As System.Windows.Forms.TextBox
    Friend WithEvents GraphicLabel As System.Windows.Forms.Label
    Friend WithEvents MemoryText As System.Windows.Forms.TextBox
    Friend WithEvents MemoryLabel As System.Windows.Forms.Label
    Friend WithEvents CPULabel As System.Windows.Forms.Label
    Friend WithEvents CPUText As System.Windows.Forms.TextBox
    Friend WithEvents OS2Text As System.Windows.Forms.TextBox
    Friend WithEvents OS1Text As System.Windows.Forms.TextBox
    Friend WithEvents OSLabel As System.Windows.Forms.Label
    Friend WithEvents Mother2Text As System.Windows.Forms.TextBox
    Friend WithEvents Mother1Text As System.Windows.Forms.TextBox
    Friend WithEvents MotherLabel As System.Windows.Forms.Label
    Friend WithEvents BIOSText As System.Windows.Forms.TextBox
    Friend WithEvents BIOSLabel As System.Windows.Forms.Label
    Friend WithEvents GlobalIPAdressText As System.Windows.Forms.TextBox
    Friend WithEvents GlobalIPAdressLabel As System.Windows.Forms.Label
    Friend WithEvents IPAdressLabel As System.Windows.Forms.Label
    Friend WithEvents HostNameLabel As System.Windows.Forms.Label
    Friend WithEvents HostNameText As System.Windows.Forms.TextBox
    Friend WithEvents IPAdressText As System.Windows.Forms.TextBox
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents InstallList As System.Windows.Forms.ListBox
    Friend WithEvents OS3Text As System.Windows.Forms.TextBox
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents ProcessList As System.Windows.Forms.ListBox
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents PrinterLabel As System.Windows.Forms.Label
    Friend WithEvents PrinterText As System.Windows.Forms.TextBox
    Friend WithEvents FontList As System.Windows.Forms.ListBox
    Friend WithEvents DirectXText As System.Windows.Forms.TextBox
    Friend WithEvents DirectXLabel As System.Windows.Forms.Label
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents ApplicationList As System.Windows.Forms.ListBox
    Friend WithEvents Monitor1Text As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Monitor2Text As System.Windows.Forms.TextBox
    Friend WithEvents MenuStrip As System.Windows.Forms.MenuStrip
    Friend WithEvents SetLinkMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SettingMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InfoMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ProductionMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents InstallMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InstallMenuOn As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InstallMenuOff As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ApplicationMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ApplicationMenuOn As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ApplicationMenuOff As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ProcessMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ProcessMenuOn As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ProcessMenuOff As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PrinterFontMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PrinterFontMenuOn As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PrinterFontMenuOff As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OutputMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OutputTextMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AllCheckMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AllCheckOnMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AllCheckOffMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator

End Class
End Namespace
