Namespace DataCheck
''' <summary>
''' Main reads the checker's saved state into shared globals as it loads, shows the collected values
''' on the tabs once it is displayed, and writes each menu toggle back to dcheck.mdb, so the form
''' keeps no state of its own beyond its controls.
''' </summary>
Public Class Main

    ''' <summary>
    ''' メインフォームロード
    ''' </summary>
    Private Sub Main_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' One DB_Class instance serves both connect and disconnect cycles below, while
        ' DataCheckClass is used here only to find the application path that every later database
        ' path is built from.
        Dim DBClass As New DB_Class
        Dim DCheck As New DataCheckClass

        ' The tabs stay hidden for the whole of the load sequence and are made visible again only
        ' after the Loading dialog has closed.
        TabControl.Visible = False

        'アプリケーションパスの設定
        m_DBData.DB_Path = DCheck.GetAppPath()

        'アーレーオブジェクトの設定
        ReDim m_DCheckData.HDDList(500)
        ' Each list is sized 0 to 500, which is 501 slots. Main_Shown walks every list up to index
        ' 500, so these bounds and those loops must change together.
        ReDim m_DCheckData.FontList(500)
        ReDim m_DCheckData.ProcessList(500)
        ReDim m_DCheckData.ApplicationList1(500)
        ReDim m_DCheckData.ApplicationList2(500)
        ' ReDim without Preserve drops any earlier contents, so every slot starts as Nothing; in
        ' Visual Basic a Nothing string compares equal to "", so slots that are never filled are
        ' skipped by the <> "" tests in Main_Shown.
        ReDim m_DCheckData.InstallList(500)

        'データの検出とDBへファイル
        DBClass.Connect(m_DBData.DB_Path & "\data\" & "dcheck.mdb", -1)
        ' DCheckLoad and DCheckUseLoad each open and close their own connection to the same file.
        DBClass.DCheckLoad()
        ' The connection is closed before the second load, so the two loads never share one open
        ' connection.
        DBClass.Disconnect()

        'データの検出とDBへファイル
        DBClass.Connect(m_DBData.DB_Path & "\data\" & "dcheck.mdb", -1)
        ' The menu checks below are set only after both loads have run, so they show whatever
        ' m_DBUseData holds at that point.
        DBClass.DCheckUseLoad()
        DBClass.Disconnect()

        'メニューの設定
        If (m_DBUseData.Install_flg = 0) Then
            ' Only the value 0 checks Off; any other value, such as 2 or -1, falls to the Else
            ' branch and checks On.
            InstallMenuOn.Checked = False
            InstallMenuOff.Checked = True
        Else
            InstallMenuOn.Checked = True
            InstallMenuOff.Checked = False
        End If

        ' The same 0-is-off rule holds for the application pair.
        If (m_DBUseData.Application_flg = 0) Then
            ApplicationMenuOn.Checked = False
            ApplicationMenuOff.Checked = True
        Else
            ApplicationMenuOn.Checked = True
            ApplicationMenuOff.Checked = False
        End If

        ' Each pair is set in both directions, so the menu never shows On and Off checked together
        ' after loading.
        If (m_DBUseData.Process_flg = 0) Then
            ProcessMenuOn.Checked = False
            ProcessMenuOff.Checked = True
        Else
            ProcessMenuOn.Checked = True
            ProcessMenuOff.Checked = False
        End If

        If (m_DBUseData.PrinterFont_flg = 0) Then
            PrinterFontMenuOn.Checked = False
            PrinterFontMenuOff.Checked = True
        Else
            PrinterFontMenuOn.Checked = True
            PrinterFontMenuOff.Checked = False
        End If

        ' The variable has the same name as the Loading form type; New Loading still resolves to
        ' the type.
        Dim Loading As Loading
        Loading = New Loading
        ' ShowDialog blocks until the Loading form closes. Main_Shown fires only after Load
        ' returns, so it displays whatever m_DCheckData holds once this dialog ends.
        Loading.ShowDialog()
        TabControl.Visible = True


    End Sub

    ''' <summary>
    ''' Shown fires once per form instance, so the ListBox Items.Add calls below do not add
    ''' duplicates.
    ''' </summary>
    Private Sub Main_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' One counter serves every list loop and is reset to 0 before each loop starts.
        Dim i As Integer = 0

        'コントロールの設定
        If (m_DCheckData.HostNameText = "取得不可能") Then
            ' ForeColor is changed only on the failure marker and is otherwise left at its
            ' designer value, but Text is assigned in both cases, so the marker text itself is
            ' what the user sees.
            HostNameText.ForeColor = Color.Red
        End If
        HostNameText.Text = m_DCheckData.HostNameText


        'コントロールの設定
        If (m_DCheckData.IPAdressText = "取得不可能") Then
            IPAdressText.ForeColor = Color.Red
        End If
        IPAdressText.Text = m_DCheckData.IPAdressText


        'コントロールの設定
        If (m_DCheckData.GlobalIPAdressText = "URL未登録") Then
            ' Global IP is tested against a different marker from the other fields, and each test
            ' is an exact string match, so any extra characters leave the text in its normal
            ' colour.
            GlobalIPAdressText.ForeColor = Color.Red
        End If
        GlobalIPAdressText.Text = m_DCheckData.GlobalIPAdressText

        'コントロールの設定
        If (m_DCheckData.Graphic1Text = "取得不可能") Then
            Graphic1Text.ForeColor = Color.Red
        End If
        Graphic1Text.Text = m_DCheckData.Graphic1Text

        'コントロールの設定
        If (m_DCheckData.Graphic2Text = "取得不可能") Then
            Graphic2Text.ForeColor = Color.Red
        End If
        Graphic2Text.Text = m_DCheckData.Graphic2Text

        If (m_DCheckData.CPUText = "取得不可能") Then
            CPUText.ForeColor = Color.Red
        End If
        CPUText.Text = m_DCheckData.CPUText

        'コントロールの設定
        If (m_DCheckData.Mother1Text = "取得不可能") Then
            Mother1Text.ForeColor = Color.Red
        End If
        Mother1Text.Text = m_DCheckData.Mother1Text

        'コントロールの設定
        If (m_DCheckData.Mother2Text = "取得不可能") Then
            Mother2Text.ForeColor = Color.Red
        End If
        Mother2Text.Text = m_DCheckData.Mother2Text

        'コントロールの設定
        If (m_DCheckData.BIOSText = "取得不可能") Then
            BIOSText.ForeColor = Color.Red
        End If
        BIOSText.Text = m_DCheckData.BIOSText

        'コントロールの設定
        If (m_DCheckData.MemoryText = "取得不可能") Then
            MemoryText.ForeColor = Color.Red
        End If
        MemoryText.Text = m_DCheckData.MemoryText

        'コントロールの設定
        If (m_DCheckData.OS1Text = "取得不可能") Then
            OS1Text.ForeColor = Color.Red
        End If
        OS1Text.Text = m_DCheckData.OS1Text

        'コントロールの設定
        If (m_DCheckData.OS2Text = "取得不可能") Then
            OS2Text.ForeColor = Color.Red
        End If
        OS2Text.Text = m_DCheckData.OS2Text

        'コントロールの設定
        If (m_DCheckData.OS3Text = "取得不可能") Then
            OS3Text.ForeColor = Color.Red
        End If
        OS3Text.Text = m_DCheckData.OS3Text

        'コントロールの設定
        If (m_DCheckData.SOUNDText = "取得不可能") Then
            SOUNDText.ForeColor = Color.Red
        End If
        SOUNDText.Text = m_DCheckData.SOUNDText

        'コントロールの設定
        If (m_DCheckData.Monitor1Text = "取得不可能") Then
            Monitor1Text.ForeColor = Color.Red
        End If
        Monitor1Text.Text = m_DCheckData.Monitor1Text

        'コントロールの設定
        If (m_DCheckData.Monitor2Text = "取得不可能") Then
            Monitor2Text.ForeColor = Color.Red
        End If
        Monitor2Text.Text = m_DCheckData.Monitor2Text

        'コントロールの設定
        If (m_DCheckData.PrinterText = "取得不可能") Then
            PrinterText.ForeColor = Color.Red
        End If
        PrinterText.Text = m_DCheckData.PrinterText

        'コントロールの設定
        If (m_DCheckData.DirectXText = "取得不可能") Then
            DirectXText.ForeColor = Color.Red
        End If
        DirectXText.Text = m_DCheckData.DirectXText


        ' Only slot 0 is tested for the failure marker. Because the marker is not empty, the loop
        ' below also adds it as a list item.
        If (m_DCheckData.HDDList(0) = "取得不可能") Then
            ' ForeColor on a ListBox applies to the whole control, so every row turns red, not
            ' only the marker row.
            HDDList.ForeColor = Color.Red
        End If
        i = 0
        ' Do...Loop While tests at the bottom, so the body runs for i = 0 through 500 and stops
        ' once i reaches 501.
        Do
            ' Empty slots are skipped wherever they occur, so gaps in the array do not stop the
            ' loop or show as blank rows.
            If (m_DCheckData.HDDList(i) <> "") Then
                HDDList.Items.Add(m_DCheckData.HDDList(i))
            End If
            i = i + 1
        Loop While i <= 500

        'コントロールの設定
        If (m_DCheckData.FontList(0) = "取得不可能") Then
            ' Fonts follow the same rule as drives: red only when slot 0 holds the marker, and the
            ' marker itself is listed.
            FontList.ForeColor = Color.Red
        End If
        i = 0
        Do
            If (m_DCheckData.FontList(i) <> "") Then
                FontList.Items.Add(m_DCheckData.FontList(i))
            End If
            i = i + 1
        Loop While i <= 500

        'コントロールの設定
        If (m_DCheckData.ProcessList(0) = "取得不可能") Then
            ' Processes use the same slot-0 test and the same 0 to 500 loop.
            ProcessList.ForeColor = Color.Red
        End If
        i = 0
        Do
            If (m_DCheckData.ProcessList(i) <> "") Then
                ProcessList.Items.Add(m_DCheckData.ProcessList(i))
            End If
            i = i + 1
        Loop While i <= 500

        'コントロールの設定
        If ((m_DCheckData.ApplicationList1(0) = "") And (m_DCheckData.ApplicationList2(0) = "取得不可能")) Then
            ' Red is set only when both halves hold: for example, ApplicationList1(0) = "X" with
            ' the marker in ApplicationList2(0) leaves the colour unchanged, although the marker
            ' is still added as a row by the second loop. And evaluates both comparisons.
            ApplicationList.ForeColor = Color.Red
        End If
        i = 0
        ' Both application arrays feed one ListBox, with every ApplicationList1 entry before any
        ' ApplicationList2 entry.
        Do
            If (m_DCheckData.ApplicationList1(i) <> "") Then
                ApplicationList.Items.Add(m_DCheckData.ApplicationList1(i))
            End If
            i = i + 1
        Loop While i <= 500

        ' The counter is reset here; without this the second loop would start at 501 and read past
        ' the end of the array.
        i = 0
        Do
            If (m_DCheckData.ApplicationList2(i) <> "") Then
                ApplicationList.Items.Add(m_DCheckData.ApplicationList2(i))
            End If
            i = i + 1
        Loop While i <= 500

        'コントロールの設定
        If (m_DCheckData.InstallList(0) = "取得不可能") Then
            ' Install entries use the same slot-0 test and the same 0 to 500 loop.
            InstallList.ForeColor = Color.Red
        End If
        i = 0
        Do
            If (m_DCheckData.InstallList(i) <> "") Then
                InstallList.Items.Add(m_DCheckData.InstallList(i))
            End If
            i = i + 1
        Loop While i <= 500
    End Sub

    Private Sub ProductionMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ProductionMenu.Click
        Dim Production As Production
        Production = New Production
        ' ShowDialog keeps the main form blocked until the Production window closes.
        Production.ShowDialog()
    End Sub

    Private Sub HelpMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles HelpMenu.Click
        Dim Help As Help
        Help = New Help
        Help.ShowDialog()

    End Sub

    Private Sub SettingMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SettingMenu.Click
        Dim LinkSet As LinkSet
        LinkSet = New LinkSet
        ' The link settings dialog is modal too; nothing on this form is refreshed after it
        ' closes.
        LinkSet.ShowDialog()
    End Sub

    ''' <summary>
    ''' Every menu toggle handler follows one order: update both checks, set the shared flag, then
    ''' open, save and close its own connection.
    ''' </summary>
    Private Sub InstallMenuOn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles InstallMenuOn.Click
        Dim DBClass As New DB_Class
        ' Each On/Off pair is kept mutually exclusive by setting both Checked values by hand.
        InstallMenuOn.Checked = True
        InstallMenuOff.Checked = False
        ' The global flag is set before Edit_DCheckUseDB is called. Main_Load reads this flag back
        ' through DCheckUseLoad on the next start.
        m_DBUseData.Install_flg = 1
        ' The path is rebuilt from DB_Path, which was set in Main_Load, so it points at the same
        ' file that was read at startup. Edit_DCheckUseDB takes no arguments; the only value
        ' changed before it is the shared flag.
        DBClass.Connect(m_DBData.DB_Path & "\data\" & "dcheck.mdb", -1)
        DBClass.Edit_DCheckUseDB()
        DBClass.Disconnect()
        ' Setting the local to Nothing only drops this reference; it would leave scope at End Sub
        ' anyway.
        DBClass = Nothing
    End Sub

    ''' <summary>
    ''' Mirrors InstallMenuOn_Click, storing 0 so the next Main_Load checks Off.
    ''' </summary>
    Private Sub InstallMenuOff_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles InstallMenuOff.Click
        Dim DBClass As New DB_Class
        InstallMenuOn.Checked = False
        InstallMenuOff.Checked = True
        m_DBUseData.Install_flg = 0
        DBClass.Connect(m_DBData.DB_Path & "\data\" & "dcheck.mdb", -1)
        DBClass.Edit_DCheckUseDB()
        DBClass.Disconnect()
        DBClass = Nothing

    End Sub

    ''' <summary>
    ''' Same sequence for the application category, with Application_flg set to 1.
    ''' </summary>
    Private Sub ApplicationMenuOn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ApplicationMenuOn.Click
        Dim DBClass As New DB_Class
        ApplicationMenuOn.Checked = True
        ApplicationMenuOff.Checked = False
        m_DBUseData.Application_flg = 1
        DBClass.Connect(m_DBData.DB_Path & "\data\" & "dcheck.mdb", -1)
        DBClass.Edit_DCheckUseDB()
        DBClass.Disconnect()
        DBClass = Nothing
    End Sub

    ''' <summary>
    ''' Stores 0, so the Off item is checked again on the next load.
    ''' </summary>
    Private Sub ApplicationMenuOff_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ApplicationMenuOff.Click
        Dim DBClass As New DB_Class
        ApplicationMenuOn.Checked = False
        ApplicationMenuOff.Checked = True
        m_DBUseData.Application_flg = 0
        DBClass.Connect(m_DBData.DB_Path & "\data\" & "dcheck.mdb", -1)
        DBClass.Edit_DCheckUseDB()
        DBClass.Disconnect()
        DBClass = Nothing
    End Sub

    ''' <summary>
    ''' Same sequence for the process category.
    ''' </summary>
    Private Sub ProcessMenuOn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ProcessMenuOn.Click
        Dim DBClass As New DB_Class
        ProcessMenuOn.Checked = True
        ProcessMenuOff.Checked = False
        m_DBUseData.Process_flg = 1
        DBClass.Connect(m_DBData.DB_Path & "\data\" & "dcheck.mdb", -1)
        DBClass.Edit_DCheckUseDB()
        DBClass.Disconnect()
        DBClass = Nothing
    End Sub

    ''' <summary>
    ''' Process flag 0 is read back as Off at startup.
    ''' </summary>
    Private Sub ProcessMenuOff_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ProcessMenuOff.Click
        Dim DBClass As New DB_Class
        ProcessMenuOn.Checked = False
        ProcessMenuOff.Checked = True
        m_DBUseData.Process_flg = 0
        DBClass.Connect(m_DBData.DB_Path & "\data\" & "dcheck.mdb", -1)
        DBClass.Edit_DCheckUseDB()
        DBClass.Disconnect()
        DBClass = Nothing
    End Sub

    ''' <summary>
    ''' Same sequence for the printer and font category, using PrinterFont_flg.
    ''' </summary>
    Private Sub PrinterFontMenuOn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PrinterFontMenuOn.Click
        Dim DBClass As New DB_Class
        PrinterFontMenuOn.Checked = True
        PrinterFontMenuOff.Checked = False
        m_DBUseData.PrinterFont_flg = 1
        DBClass.Connect(m_DBData.DB_Path & "\data\" & "dcheck.mdb", -1)
        DBClass.Edit_DCheckUseDB()
        DBClass.Disconnect()
        DBClass = Nothing
    End Sub

    ''' <summary>
    ''' Storing 0 here matches the 0-is-off test in Main_Load.
    ''' </summary>
    Private Sub PrinterFontMenuOff_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PrinterFontMenuOff.Click
        Dim DBClass As New DB_Class
        PrinterFontMenuOn.Checked = False
        PrinterFontMenuOff.Checked = True
        m_DBUseData.PrinterFont_flg = 0
        DBClass.Connect(m_DBData.DB_Path & "\data\" & "dcheck.mdb", -1)
        DBClass.Edit_DCheckUseDB()
        DBClass.Disconnect()
        DBClass = Nothing
    End Sub

    ''' <summary>
    ''' Text output is handed entirely to FileClass; this handler passes no arguments and opens no
    ''' database connection.
    ''' </summary>
    Private Sub OutputTextMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OutputTextMenu.Click
        Dim FileClass As New FileClass
        FileClass.FileTextAct_Save()
        FileClass = Nothing
    End Sub

    Private Sub AllCheckOnMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AllCheckOnMenu.Click
        ' All four categories are switched in memory first, then saved with a single
        ' Edit_DCheckUseDB call instead of one call per category.
        Dim DBClass As New DB_Class
        ' The menu checks are display only; the flag assignments below are what Edit_DCheckUseDB
        ' runs after, so both groups must change together.
        InstallMenuOn.Checked = True
        InstallMenuOff.Checked = False
        ApplicationMenuOn.Checked = True
        ApplicationMenuOff.Checked = False
        ProcessMenuOn.Checked = True
        ProcessMenuOff.Checked = False
        PrinterFontMenuOn.Checked = True
        PrinterFontMenuOff.Checked = False

        ' Every flag is set to 1, the value the single-category On handlers use, though Main_Load
        ' would treat any nonzero value as on.
        m_DBUseData.Install_flg = 1
        m_DBUseData.Application_flg = 1
        m_DBUseData.Process_flg = 1
        m_DBUseData.PrinterFont_flg = 1
        DBClass.Connect(m_DBData.DB_Path & "\data\" & "dcheck.mdb", -1)
        DBClass.Edit_DCheckUseDB()
        DBClass.Disconnect()
        DBClass = Nothing
    End Sub

    Private Sub AllCheckOffMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AllCheckOffMenu.Click
        ' This mirrors AllCheckOnMenu_Click with every flag set to 0. Main_Load treats 0 as off
        ' when it restores the menus.
        Dim DBClass As New DB_Class
        ' Each Off item is checked and each On item cleared, so all four pairs stay mutually
        ' exclusive.
        InstallMenuOn.Checked = False
        InstallMenuOff.Checked = True
        ApplicationMenuOn.Checked = False
        ApplicationMenuOff.Checked = True
        ProcessMenuOn.Checked = False
        ProcessMenuOff.Checked = True
        PrinterFontMenuOn.Checked = False
        PrinterFontMenuOff.Checked = True

        m_DBUseData.Install_flg = 0
        m_DBUseData.Application_flg = 0
        m_DBUseData.Process_flg = 0
        m_DBUseData.PrinterFont_flg = 0

        ' A single connect, save and disconnect covers all four flags.
        DBClass.Connect(m_DBData.DB_Path & "\data\" & "dcheck.mdb", -1)
        DBClass.Edit_DCheckUseDB()
        DBClass.Disconnect()
        DBClass = Nothing
    End Sub

End Class
End Namespace
