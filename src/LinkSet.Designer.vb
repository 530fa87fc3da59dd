Namespace DataCheck
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LinkSet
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LinkSet))
        Me.DataGridView = New System.Windows.Forms.DataGridView()
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CloseButton = New System.Windows.Forms.Button()
        Me.SiteLabel = New System.Windows.Forms.Label()
        Me.URLLabel = New System.Windows.Forms.Label()
        Me.UseLabel = New System.Windows.Forms.Label()
        Me.SiteText = New System.Windows.Forms.TextBox()
        Me.URLText = New System.Windows.Forms.TextBox()
        Me.Use1Radio = New System.Windows.Forms.RadioButton()
        Me.Use2Radio = New System.Windows.Forms.RadioButton()
        Me.AddBtn = New System.Windows.Forms.Button()
        Me.EditBtn = New System.Windows.Forms.Button()
        Me.DelBtn = New System.Windows.Forms.Button()
        Me.SiteClearBtn = New System.Windows.Forms.Button()
        Me.URLClearBtn = New System.Windows.Forms.Button()
        Me.ListLabel = New System.Windows.Forms.Label()
        Me.ListCombo = New System.Windows.Forms.ComboBox()
        CType(Me.DataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DataGridView
        '
        Me.DataGridView.AllowUserToAddRows = False
        Me.DataGridView.AllowUserToDeleteRows = False
        Me.DataGridView.AllowUserToResizeColumns = False
        Me.DataGridView.AllowUserToResizeRows = False
        Me.DataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataGridView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column1, Me.Column2, Me.Column3})
        Me.DataGridView.Location = New System.Drawing.Point(12, 146)
        Me.DataGridView.MultiSelect = False
        Me.DataGridView.Name = "DataGridView"
        Me.DataGridView.ReadOnly = True
        Me.DataGridView.RowTemplate.Height = 21
        Me.DataGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView.ShowCellErrors = False
        Me.DataGridView.Size = New System.Drawing.Size(403, 150)
        Me.DataGridView.TabIndex = 0
        '
        'Column1
        '
        Me.Column1.HeaderText = "サイト名"
        Me.Column1.Name = "Column1"
        Me.Column1.ReadOnly = True
        Me.Column1.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'Column2
        '
        Me.Column2.HeaderText = "URL"
        Me.Column2.Name = "Column2"
        Me.Column2.ReadOnly = True
        Me.Column2.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Column2.Width = 200
        '
        'Column3
        '
        Me.Column3.HeaderText = "使用"
        Me.Column3.Name = "Column3"
        Me.Column3.ReadOnly = True
        Me.Column3.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Column3.Width = 60
        '
        'CloseButton
        '
        Me.CloseButton.Location = New System.Drawing.Point(340, 302)
        Me.CloseButton.Name = "CloseButton"
        Me.CloseButton.Size = New System.Drawing.Size(75, 23)
        Me.CloseButton.TabIndex = 1
        Me.CloseButton.Text = "閉じる"
        Me.CloseButton.UseVisualStyleBackColor = True
        '
        'SiteLabel
        '
        Me.SiteLabel.AutoSize = True
        Me.SiteLabel.Location = New System.Drawing.Point(12, 34)
        Me.SiteLabel.Name = "SiteLabel"
        Me.SiteLabel.Size = New System.Drawing.Size(44, 12)
        Me.SiteLabel.TabIndex = 2
        Me.SiteLabel.Text = "サイト名"
        '
        'URLLabel
        '
        Me.URLLabel.AutoSize = True
        Me.URLLabel.Location = New System.Drawing.Point(12, 59)
        Me.URLLabel.Name = "URLLabel"
        Me.URLLabel.Size = New System.Drawing.Size(27, 12)
        Me.URLLabel.TabIndex = 3
        Me.URLLabel.Text = "URL"
        '
        'UseLabel
        '
        Me.UseLabel.AutoSize = True
        Me.UseLabel.Location = New System.Drawing.Point(12, 84)
        Me.UseLabel.Name = "UseLabel"
        Me.UseLabel.Size = New System.Drawing.Size(29, 12)
        Me.UseLabel.TabIndex = 4
        Me.UseLabel.Text = "使用"
        '
        'SiteText
        '
        Me.SiteText.Location = New System.Drawing.Point(62, 31)
        Me.SiteText.Name = "SiteText"
        Me.SiteText.Size = New System.Drawing.Size(272, 19)
        Me.SiteText.TabIndex = 5
        '
        'URLText
        '
        Me.URLText.Location = New System.Drawing.Point(62, 56)
        Me.URLText.Name = "URLText"
        Me.URLText.Size = New System.Drawing.Size(272, 19)
        Me.URLText.TabIndex = 6
        '
        'Use1Radio
        '
        Me.Use1Radio.AutoSize = True
        Me.Use1Radio.Location = New System.Drawing.Point(62, 82)
        Me.Use1Radio.Name = "Use1Radio"
        Me.Use1Radio.Size = New System.Drawing.Size(66, 16)
        Me.Use1Radio.TabIndex = 7
        Me.Use1Radio.Text = "使用する"
        Me.Use1Radio.UseVisualStyleBackColor = True
        '
        'Use2Radio
        '
        Me.Use2Radio.AutoSize = True
        Me.Use2Radio.Location = New System.Drawing.Point(146, 82)
        Me.Use2Radio.Name = "Use2Radio"
        Me.Use2Radio.Size = New System.Drawing.Size(76, 16)
        Me.Use2Radio.TabIndex = 8
        Me.Use2Radio.Text = "使用しない"
        Me.Use2Radio.UseVisualStyleBackColor = True
        '
        'AddBtn
        '
        Me.AddBtn.Location = New System.Drawing.Point(178, 108)
        Me.AddBtn.Name = "AddBtn"
        Me.AddBtn.Size = New System.Drawing.Size(75, 23)
        Me.AddBtn.TabIndex = 9
        Me.AddBtn.Text = "登録"
        Me.AddBtn.UseVisualStyleBackColor = True
        '
        'EditBtn
        '
        Me.EditBtn.Location = New System.Drawing.Point(259, 108)
        Me.EditBtn.Name = "EditBtn"
        Me.EditBtn.Size = New System.Drawing.Size(75, 23)
        Me.EditBtn.TabIndex = 10
        Me.EditBtn.Text = "編集"
        Me.EditBtn.UseVisualStyleBackColor = True
        '
        'DelBtn
        '
        Me.DelBtn.Location = New System.Drawing.Point(340, 108)
        Me.DelBtn.Name = "DelBtn"
        Me.DelBtn.Size = New System.Drawing.Size(75, 23)
        Me.DelBtn.TabIndex = 11
        Me.DelBtn.Text = "削除"
        Me.DelBtn.UseVisualStyleBackColor = True
        '
        'SiteClearBtn
        '
        Me.SiteClearBtn.Location = New System.Drawing.Point(340, 29)
        Me.SiteClearBtn.Name = "SiteClearBtn"
        Me.SiteClearBtn.Size = New System.Drawing.Size(75, 23)
        Me.SiteClearBtn.TabIndex = 12
        Me.SiteClearBtn.Text = "クリア"
        Me.SiteClearBtn.UseVisualStyleBackColor = True
        '
        'URLClearBtn
        '
        Me.URLClearBtn.Location = New System.Drawing.Point(340, 54)
        Me.URLClearBtn.Name = "URLClearBtn"
        Me.URLClearBtn.Size = New System.Drawing.Size(75, 23)
        Me.URLClearBtn.TabIndex = 13
        Me.URLClearBtn.Text = "クリア"
        Me.URLClearBtn.UseVisualStyleBackColor = True
        '
        'ListLabel
        '
        Me.ListLabel.AutoSize = True
        Me.ListLabel.Location = New System.Drawing.Point(12, 9)
        Me.ListLabel.Name = "ListLabel"
        Me.ListLabel.Size = New System.Drawing.Size(29, 12)
        Me.ListLabel.TabIndex = 14
        Me.ListLabel.Text = "一覧"
        '
        'ListCombo
        '
        Me.ListCombo.FormattingEnabled = True
        Me.ListCombo.Location = New System.Drawing.Point(62, 6)
        Me.ListCombo.Name = "ListCombo"
        Me.ListCombo.Size = New System.Drawing.Size(353, 20)
        Me.ListCombo.TabIndex = 15
        '
        'LinkSet
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(428, 334)
        Me.Controls.Add(Me.ListCombo)
        Me.Controls.Add(Me.ListLabel)
        Me.Controls.Add(Me.URLClearBtn)
        Me.Controls.Add(Me.SiteClearBtn)
        Me.Controls.Add(Me.DelBtn)
        Me.Controls.Add(Me.EditBtn)
        Me.Controls.Add(Me.AddBtn)
        Me.Controls.Add(Me.Use2Radio)
        Me.Controls.Add(Me.Use1Radio)
        Me.Controls.Add(Me.URLText)
        Me.Controls.Add(Me.SiteText)
        Me.Controls.Add(Me.UseLabel)
        Me.Controls.Add(Me.URLLabel)
        Me.Controls.Add(Me.SiteLabel)
        Me.Controls.Add(Me.CloseButton)
        Me.Controls.Add(Me.DataGridView)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "LinkSet"
        Me.Text = "外部リンク設定"
        CType(Me.DataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DataGridView As System.Windows.Forms.DataGridView
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SiteLabel As System.Windows.Forms.Label
    Friend WithEvents URLLabel As System.Windows.Forms.Label
    Friend WithEvents UseLabel As System.Windows.Forms.Label
    Friend WithEvents SiteText As System.Windows.Forms.TextBox
    Friend WithEvents URLText As System.Windows.Forms.TextBox
    Friend WithEvents Use1Radio As System.Windows.Forms.RadioButton
    Friend WithEvents Use2Radio As System.Windows.Forms.RadioButton
    Friend WithEvents AddBtn As System.Windows.Forms.Button
    Friend WithEvents EditBtn As System.Windows.Forms.Button
    Friend WithEvents DelBtn As System.Windows.Forms.Button
    Friend WithEvents SiteClearBtn As System.Windows.Forms.Button
    Friend WithEvents URLClearBtn As System.Windows.Forms.Button
    Friend WithEvents ListLabel As System.Windows.Forms.Label
    Friend WithEvents ListCombo As System.Windows.Forms.ComboBox
End Class
End Namespace
