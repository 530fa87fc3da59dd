Imports System.Collections.Generic
Imports Microsoft.Win32

''' <summary>
''' The inventory program's jobs, through its own forms and classes. The program's
''' database is data/dcheck.mdb beside the test assembly; the registry is Mono's store
''' (scripts/test-inventory points MONO_REGISTRY_PATH at a temporary folder).
''' </summary>
Public Class InventoryTests

    Private Shared Function Start() As Main
        Dim f As New Main
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    ' Loading runs the 19 checks at start and the tabs show them; the categories are on.
    <Fact>
    Public Sub InventoryAtStart()
        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall")
            key.CreateSubKey("TestSoft 1.0").Close()
            key.CreateSubKey("{0A1B2C3D-0000-TEST}").Close()
        End Using
        Dim f As Main = Start()
        Try
            Assert.True(f.TabControl.Visible)
            Assert.Equal(Net.Dns.GetHostName(), f.HostNameText.Text)
            Assert.NotEqual("", f.CPUText.Text)
            Assert.NotEqual("", f.OS1Text.Text)
            Assert.Matches("^[0-9.]+ (MB|GB|TB)$", f.MemoryText.Text)
            Assert.NotEmpty(f.HDDList.Items)
            Assert.NotEmpty(f.ProcessList.Items)
            Assert.NotEmpty(f.FontList.Items)
            Dim installs As List(Of String) = f.InstallList.Items.Cast(Of String)().Select(Function(s) s.ToLowerInvariant()).ToList()
            Assert.Contains("testsoft 1.0", installs)
            Assert.DoesNotContain(installs, Function(s) s.Contains("{"))
            Assert.True(f.InstallMenuOn.Checked And f.ApplicationMenuOn.Checked And f.ProcessMenuOn.Checked And f.PrinterFontMenuOn.Checked)
        Finally
            f.Close()
        End Try
    End Sub

    ' The results are written to the text file chosen in the save dialog; cancelled, the
    ' dialog is all that shows (no 出力完了).
    <Fact>
    Public Sub SaveResultsAsText()
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "inventory-" & Guid.NewGuid().ToString("N") & ".txt")
        Dim f As Main = Start()
        Try
            Dim shown As New List(Of String)
            WithDialogs(Sub(d)
                            shown.Add(d.Text)
                            ' Cancel in the save dialog; OK in a message box, which has no cancel button.
                            CType(If(d.CancelButton, d.AcceptButton), Button).PerformClick()
                        End Sub, Sub() f.OutputTextMenu.PerformClick())
            Assert.Equal({"保存先を選択してください"}, shown)
            WithDialogs(Sub(d) SaveAs(d, path), Sub() f.OutputTextMenu.PerformClick())
            Dim text As String = IO.File.ReadAllText(path)
            Assert.Contains("ホスト名　　　　　：" & f.HostNameText.Text, text)
            Assert.Contains("メモリ　 　　　　 ：" & f.MemoryText.Text, text)
            Assert.Contains("　" & CStr(f.ProcessList.Items(0)), text)
        Finally
            f.Close()
            IO.File.Delete(path)
        End Try
    End Sub

    ' LinkSet adds, edits and deletes sites; an empty name is refused; the site in use gives
    ' the global IP, and adding or editing a site as "in use" takes the flag from the others.
    <Fact>
    Public Sub LookupSites()
        Using page As New IpPage("<html><body>Your IP: 198.51.100.23</body></html>")
            m_DBData.DB_Path = New DataCheckClass().GetAppPath()
            Dim db As New DB_Class
            db.Connect(m_DBData.DB_Path & "\data\dcheck.mdb", -1)
            db.DCheckLoad()
            db.Disconnect()
            Dim n As Integer = m_DBData.IDCount
            Dim f As New LinkSet
            f.Show()
            Try
                Dim refused As String = Nothing
                f.URLText.Text = page.Url
                f.Use1Radio.Checked = True
                WithDialogs(Sub(d)
                                refused = d.Text
                                d.Close()
                            End Sub, Sub() f.AddBtn.PerformClick())
                Assert.Equal("サイト名未入力", refused)
                Assert.Equal(n, m_DBData.IDCount)

                f.SiteText.Text = "ip check"
                f.URLText.Text = page.Url
                f.Use1Radio.Checked = True
                f.AddBtn.PerformClick()
                f.SiteText.Text = "other"
                f.URLText.Text = "http://127.0.0.1/none"
                f.Use1Radio.Checked = True
                f.AddBtn.PerformClick()
                Assert.Equal(n + 2, m_DBData.IDCount)
                Assert.Equal(n + 2, f.DataGridView.Rows.Count)
                Assert.Equal(0, m_DBData.HPUse(n))
                Assert.Equal(m_DBData.HPID(n + 1), m_DBData.Use_flg)

                f.ListCombo.SelectedIndex = n + 1
                Assert.Equal(page.Url, f.URLText.Text)
                f.SiteText.Text = "ip check 2"
                f.Use1Radio.Checked = True
                f.EditBtn.PerformClick()
                Assert.Equal("ip check 2", m_DBData.HPName(n))
                Assert.Equal(0, m_DBData.HPUse(n + 1))
                Assert.Equal(m_DBData.HPID(n), m_DBData.Use_flg)

                ' With 新規作成 shown (after a save, or picked), edit and delete refuse: no site is chosen.
                Dim refusals As New List(Of String)
                For Each b As Button In {f.EditBtn, f.DelBtn}
                    f.ListCombo.SelectedIndex = 0
                    f.SiteText.Text = "new one"
                    f.URLText.Text = "http://127.0.0.1/new"
                    f.Use2Radio.Checked = True
                    WithDialogs(Sub(d)
                                    refusals.Add(d.Text)
                                    d.Close()
                                End Sub, Sub() b.PerformClick())
                Next
                Assert.Equal({"サイト未選択", "サイト未選択"}, refusals)
                Assert.Equal("ip check 2", m_DBData.HPName(n))
                Assert.Equal(n + 2, m_DBData.IDCount)

                Dim dc As New DataCheckClass
                dc.DCheck_Load(3)
                Assert.Equal("198.51.100.23", m_DCheckData.GlobalIPAdressText)

                For Each i As Integer In {n + 2, n + 1}
                    f.ListCombo.SelectedIndex = i
                    f.DelBtn.PerformClick()
                Next
                Assert.Equal(n, m_DBData.IDCount)
                dc.DCheck_Load(3)
                Assert.Equal("URL未登録", m_DCheckData.GlobalIPAdressText)
            Finally
                f.Close()
            End Try
        End Using
    End Sub

    ' A category switched off is saved in 設定データ and read at the next start.
    <Fact>
    Public Sub CategoryMenusAreSavedForNextStart()
        Dim f As Main = Start()
        f.ProcessMenuOff.PerformClick()
        f.Close()
        Dim g As Main = Start()
        Try
            Assert.True(g.ProcessMenuOff.Checked)
            Assert.False(g.ProcessMenuOn.Checked)
            Assert.Empty(g.ProcessList.Items)
            Assert.True(g.InstallMenuOn.Checked)
        Finally
            g.AllCheckOnMenu.PerformClick()
            g.Close()
        End Try
    End Sub

    ' Help shows the menus' help and closes; disposing it ends (no recursion).
    <Fact>
    Public Sub HelpOpensAndCloses()
        Dim h As New DataCheck.Help
        WithDialogs(Sub(d) CType(d, DataCheck.Help).Button_Ok.PerformClick(), Sub() h.ShowDialog())
        Assert.Contains("外部リンク設定", h.HelpLabel.Text)
        h.Dispose()
        Assert.True(h.IsDisposed)
    End Sub

    ' The version menu shows the program's name and version, and closes.
    <Fact>
    Public Sub VersionShowsNameAndVersion()
        Dim p As New Production
        WithDialogs(Sub(d) CType(d, Production).Button_Ok.PerformClick(), Sub() p.ShowDialog())
        Assert.Equal("データしゅっとく", p.ProductLabel.Text)
        Assert.Equal("バージョン 1.0.0.0", p.VersionLabel.Text)
    End Sub

End Class
