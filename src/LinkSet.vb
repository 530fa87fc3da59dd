Namespace DataCheck
Public Class LinkSet

    Private Sub CloseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseButton.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Fills the selector and the grid from m_DBData. Entry 0 of the selector is the new-entry
    ''' label, and record i appears at selector index i+1, an offset the edit and delete handlers
    ''' rely on.
    ''' </summary>
    Private Sub LinkSet_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim cnt As Integer = 0
        Dim cb As MyComboBox
        Dim use As String

        ' The plain string item marks "create new". The selection handler compares against this
        ' exact text to clear the input fields.
        ListCombo.Items.Add("新規作成")
        ListCombo.Text = "新規作成"

        ' コンボボックス作成
        While (cnt < m_DBData.IDCount)
            ' Each item carries the record's position as a string Id. With three records the items
            ' get Ids "0", "1" and "2", and the selection handler turns them back into m_DBData
            ' indexes with CInt.
            cb = New MyComboBox(cnt.ToString(), m_DBData.HPName(cnt))
            ListCombo.Items.Add(cb)
            cnt = cnt + 1
        End While

        ' ここまでデフォルト表示

        For i As Integer = 0 To m_DBData.IDCount - 1
            ' A False HPUse shows × in the third grid column and anything else shows ○. With zero
            ' records the loop runs no times and the grid stays empty.
            If m_DBData.HPUse(i) = False Then
                use = "×"
            Else
                use = "○"
            End If
            DataGridView.Rows.Add(m_DBData.HPName(i), m_DBData.HPURL(i), use)
        Next
    End Sub

    Private Sub SiteClearBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SiteClearBtn.Click
        SiteText.Text = ""
    End Sub

    Private Sub URLClearBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles URLClearBtn.Click
        URLText.Text = ""
    End Sub

    ''' <summary>
    ''' The two click handlers keep exactly one of the pair checked by setting both flags. After a
    ''' save both are cleared, which is the state the "not selected" check in the buttons looks for.
    ''' </summary>
    Private Sub Use1Radio_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Use1Radio.Click
        Use1Radio.Checked = True
        Use2Radio.Checked = False
    End Sub

    Private Sub Use2Radio_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Use2Radio.Click
        Use1Radio.Checked = False
        Use2Radio.Checked = True
    End Sub

    ''' <summary>
    ''' Loads the chosen record into the inputs and copies all of its fields into m_DBSaveData, so
    ''' the edit and delete buttons act on the record last selected here.
    ''' </summary>
    Private Sub ListCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListCombo.SelectedIndexChanged

        Dim myid As Integer = -1

        If ListCombo.Text = "新規作成" Then
            SiteText.Text = ""
            URLText.Text = ""
        Else
            myid = -1
            ' SelectedIndex is -1 when the text does not match a list item. In that case myid
            ' stays -1 and the fields are just cleared.
            If ListCombo.SelectedIndex <> -1 Then
                Dim cb As MyComboBox = CType(ListCombo.SelectedItem, MyComboBox)
                myid = CInt(cb.Id)
            End If
            If myid <> -1 Then

                SiteText.Text = m_DBData.HPName(myid)
                URLText.Text = m_DBData.HPURL(myid)

                ' Use1Radio stands for ○ (in use) and Use2Radio for ×, matching the grid marks.
                If m_DBData.HPUse(myid) = False Then
                    Use1Radio.Checked = False
                    Use2Radio.Checked = True
                Else
                    Use1Radio.Checked = True
                    Use2Radio.Checked = False
                End If

                ' HPID and HPDel are only set here. The edit and delete handlers do not overwrite
                ' HPID, so they depend on this copy made when the entry was picked.
                m_DBSaveData.HPID = m_DBData.HPID(myid)
                m_DBSaveData.HPName = m_DBData.HPName(myid)
                m_DBSaveData.HPURL = m_DBData.HPURL(myid)
                m_DBSaveData.HPUse = m_DBData.HPUse(myid)
                m_DBSaveData.HPDel = m_DBData.HPDel(myid)

            Else
                SiteText.Text = ""
                URLText.Text = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' Validates the inputs in a fixed order and stops at the first failure with a message. It then
    ''' fills m_DBSaveData, calls Add_DCheckDB and rebuilds the selector and grid.
    ''' </summary>
    Private Sub AddBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddBtn.Click

        Dim myKaisiCheckDB As New DB_Class
        Dim cnt As Integer
        Dim urlmsg As String
        Dim cb As MyComboBox

        If SiteText.Text = "" Then
            urlmsg = "サイト名が未記入です" & vbCr & "確認したうえ登録ボタンを再び押してください"
            MessageBox.Show(urlmsg, "サイト名未入力")
            Exit Sub
        End If

        If URLText.Text = "" Then
            urlmsg = "URLが未記入です" & vbCr & "確認したうえ登録ボタンを再び押してください"
            MessageBox.Show(urlmsg, "URL未入力")
            Exit Sub
        End If

        If System.Text.RegularExpressions.Regex.IsMatch(URLText.Text, "^s?https?://[-_.!~*'()a-zA-Z0-9;/?:@&=+$,%#]+$") = False Then
            urlmsg = "URLの記述が間違っています。" & vbCr & "確認したうえ登録ボタンを再び押してください"
            MessageBox.Show(urlmsg, "URL入力ミス")
            Exit Sub
        End If

        ' Both radios unchecked is the state left by a previous save, so this catches a form that
        ' has been reset but not filled in again.
        If Not Use1Radio.Checked And Not Use2Radio.Checked Then
            urlmsg = "使用が未選択です" & vbCr & "確認したうえ登録ボタンを再び押してください"
            MessageBox.Show(urlmsg, "使用未選択")
            Exit Sub
        End If

        ' Only the name, URL, use flag and a zero HPDel are written. HPID keeps whatever value it
        ' had from the last selection.
        m_DBSaveData.HPName = SiteText.Text
        m_DBSaveData.HPURL = URLText.Text
        If Use1Radio.Checked Then
            m_DBSaveData.HPUse = 1
        Else
            m_DBSaveData.HPUse = 0
        End If
        m_DBSaveData.HPDel = 0

        ' The database file is resolved under a data folder below m_DBData.DB_Path. Connect, call
        ' and disconnect happen in sequence within this handler.
        myKaisiCheckDB.Connect(m_DBData.DB_Path + "\data\dcheck.mdb", -1)
        myKaisiCheckDB.Add_DCheckDB()
        myKaisiCheckDB.Disconnect()
        myKaisiCheckDB = Nothing

        ' Resetting the inputs and both radios leaves the form in the blank state that the next
        ' save validates against.
        SiteText.Text = ""
        URLText.Text = ""
        Use1Radio.Checked = False
        Use2Radio.Checked = False

        cnt = 0

        ' コンボボックス初期化
        ListCombo.Items.Clear()
        ' Clearing the items also drops the selection, so the list is rebuilt with the new-entry
        ' label first, keeping record i at index i+1.
        ListCombo.Items.Add("新規作成")
        ListCombo.Text = "新規作成"

        ' コンボボックス作成
        While (cnt < m_DBData.IDCount)
            ' The rebuild reads m_DBData as it stands after the database call, so the list shows
            ' the change only if that data has been refreshed.
            cb = New MyComboBox(cnt.ToString(), m_DBData.HPName(cnt))
            ListCombo.Items.Add(cb)
            cnt = cnt + 1
        End While


        ' Removing index 0 once per row counted at the start empties the grid. With 4 rows the
        ' loop runs 0 to 3 and removes four times.
        If DataGridView.Rows.Count > 0 Then
            For c1 As Integer = 0 To DataGridView.Rows().Count - 1
                DataGridView.Rows().RemoveAt(0)
            Next
        End If

        Dim use As String
        For cnt = 0 To m_DBData.IDCount - 1
            If m_DBData.HPUse(cnt) = False Then
                use = "×"
            Else
                use = "○"
            End If
            DataGridView.Rows.Add(m_DBData.HPName(cnt), m_DBData.HPURL(cnt), use)
        Next

    End Sub

    ''' <summary>
    ''' Uses the same validation and refresh as AddBtn_Click, but first requires an existing record
    ''' to be selected, and calls Edit_DCheckDB.
    ''' </summary>
    Private Sub EditBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditBtn.Click

        Dim myKaisiCheckDB As New DB_Class
        Dim cnt As Integer
        Dim urlmsg As String
        Dim cb As MyComboBox

        ' Index 0 is the new-entry label and -1 means no match, so both are rejected. Index 2, for
        ' example, is record 1.
        If ListCombo.SelectedIndex < 1 Then
            urlmsg = "サイトが未選択です" & vbCr & "一覧から選択したうえ編集ボタンを再び押してください"
            MessageBox.Show(urlmsg, "サイト未選択")
            Exit Sub
        End If

        If SiteText.Text = "" Then
            urlmsg = "サイト名が未記入です" & vbCr & "確認したうえ登録ボタンを再び押してください"
            MessageBox.Show(urlmsg, "サイト名未入力")
            Exit Sub
        End If

        If URLText.Text = "" Then
            urlmsg = "URLが未記入です" & vbCr & "確認したうえ登録ボタンを再び押してください"
            MessageBox.Show(urlmsg, "URL未入力")
            Exit Sub
        End If

        If System.Text.RegularExpressions.Regex.IsMatch(URLText.Text, "^s?https?://[-_.!~*'()a-zA-Z0-9;/?:@&=+$,%#]+$") = False Then
            urlmsg = "URLの記述が間違っています。" & vbCr & "確認したうえ登録ボタンを再び押してください"
            MessageBox.Show(urlmsg, "URL入力ミス")
            Exit Sub
        End If

        If Not Use1Radio.Checked And Not Use2Radio.Checked Then
            urlmsg = "使用が未選択です" & vbCr & "確認したうえ登録ボタンを再び押してください"
            MessageBox.Show(urlmsg, "使用未選択")
            Exit Sub
        End If

        ' HPID is not set here, so the edited values go with the ID of the record chosen in
        ' ListCombo_SelectedIndexChanged.
        m_DBSaveData.HPName = SiteText.Text
        m_DBSaveData.HPURL = URLText.Text
        If Use1Radio.Checked Then
            m_DBSaveData.HPUse = 1
        Else
            m_DBSaveData.HPUse = 0
        End If
        m_DBSaveData.HPDel = 0

        myKaisiCheckDB.Connect(m_DBData.DB_Path + "\data\dcheck.mdb", -1)
        myKaisiCheckDB.Edit_DCheckDB()
        myKaisiCheckDB.Disconnect()
        myKaisiCheckDB = Nothing

        SiteText.Text = ""
        URLText.Text = ""
        Use1Radio.Checked = False
        Use2Radio.Checked = False

        cnt = 0

        ' コンボボックス初期化
        ListCombo.Items.Clear()
        ListCombo.Items.Add("新規作成")
        ListCombo.Text = "新規作成"

        ' コンボボックス作成
        While (cnt < m_DBData.IDCount)
            cb = New MyComboBox(cnt.ToString(), m_DBData.HPName(cnt))
            ListCombo.Items.Add(cb)
            cnt = cnt + 1
        End While

        If DataGridView.Rows.Count > 0 Then
            For c1 As Integer = 0 To DataGridView.Rows().Count - 1
                DataGridView.Rows().RemoveAt(0)
            Next
        End If

        Dim use As String
        For cnt = 0 To m_DBData.IDCount - 1
            If m_DBData.HPUse(cnt) = False Then
                use = "×"
            Else
                use = "○"
            End If
            DataGridView.Rows.Add(m_DBData.HPName(cnt), m_DBData.HPURL(cnt), use)
        Next

    End Sub

    ''' <summary>
    ''' Checks the same inputs as editing, but copies nothing from the form into m_DBSaveData before
    ''' calling EditDel_DCheckDB. The data it uses is what the selection handler loaded.
    ''' </summary>
    Private Sub DelBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DelBtn.Click

        Dim myKaisiCheckDB As New DB_Class
        Dim cnt As Integer
        Dim urlmsg As String
        Dim cb As MyComboBox

        ' As in editing, the new-entry label at index 0 and unmatched text at -1 are refused.
        If ListCombo.SelectedIndex < 1 Then
            urlmsg = "サイトが未選択です" & vbCr & "一覧から選択したうえ削除ボタンを再び押してください"
            MessageBox.Show(urlmsg, "サイト未選択")
            Exit Sub
        End If

        If SiteText.Text = "" Then
            urlmsg = "サイト名が未記入です" & vbCr & "確認したうえ登録ボタンを再び押してください"
            MessageBox.Show(urlmsg, "サイト名未入力")
            Exit Sub
        End If

        If URLText.Text = "" Then
            urlmsg = "URLが未記入です" & vbCr & "確認したうえ登録ボタンを再び押してください"
            MessageBox.Show(urlmsg, "URL未入力")
            Exit Sub
        End If

        If System.Text.RegularExpressions.Regex.IsMatch(URLText.Text, "^s?https?://[-_.!~*'()a-zA-Z0-9;/?:@&=+$,%#]+$") = False Then
            urlmsg = "URLの記述が間違っています。" & vbCr & "確認したうえ登録ボタンを再び押してください"
            MessageBox.Show(urlmsg, "URL入力ミス")
            Exit Sub
        End If

        If Not Use1Radio.Checked And Not Use2Radio.Checked Then
            urlmsg = "使用が未選択です" & vbCr & "確認したうえ登録ボタンを再び押してください"
            MessageBox.Show(urlmsg, "使用未選択")
            Exit Sub
        End If

        ' Uses the same database path and connect/disconnect sequence as the other two buttons.
        myKaisiCheckDB.Connect(m_DBData.DB_Path + "\data\dcheck.mdb", -1)
        myKaisiCheckDB.EditDel_DCheckDB()
        myKaisiCheckDB.Disconnect()
        myKaisiCheckDB = Nothing

        SiteText.Text = ""
        URLText.Text = ""
        Use1Radio.Checked = False
        Use2Radio.Checked = False

        cnt = 0

        ' コンボボックス初期化
        ListCombo.Items.Clear()
        ListCombo.Items.Add("新規作成")
        ListCombo.Text = "新規作成"

        ' コンボボックス作成
        While (cnt < m_DBData.IDCount)
            cb = New MyComboBox(cnt.ToString(), m_DBData.HPName(cnt))
            ListCombo.Items.Add(cb)
            cnt = cnt + 1
        End While

        ' After the call, the grid and selector are rebuilt from m_DBData in the same way as after
        ' adding.
        If DataGridView.Rows.Count > 0 Then
            For c1 As Integer = 0 To DataGridView.Rows().Count - 1
                DataGridView.Rows().RemoveAt(0)
            Next
        End If

        Dim use As String
        For cnt = 0 To m_DBData.IDCount - 1
            If m_DBData.HPUse(cnt) = False Then
                use = "×"
            Else
                use = "○"
            End If
            DataGridView.Rows.Add(m_DBData.HPName(cnt), m_DBData.HPURL(cnt), use)
        Next

    End Sub
End Class
End Namespace
