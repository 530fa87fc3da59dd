Namespace DataCheck
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Loading
    Inherits System.Windows.Forms.Form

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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LoadingLabel = New System.Windows.Forms.Label()
        Me.LoadingBar = New System.Windows.Forms.ProgressBar()
        Me.SuspendLayout()
        '
        'LoadingLabel
        '
        Me.LoadingLabel.AutoSize = True
        Me.LoadingLabel.Location = New System.Drawing.Point(12, 12)
        Me.LoadingLabel.Name = "LoadingLabel"
        Me.LoadingLabel.Size = New System.Drawing.Size(200, 12)
        Me.LoadingLabel.TabIndex = 0
        Me.LoadingLabel.Text = "情報を取得しています…"
        '
        'LoadingBar
        '
        Me.LoadingBar.Location = New System.Drawing.Point(12, 36)
        Me.LoadingBar.Maximum = 19
        Me.LoadingBar.Name = "LoadingBar"
        Me.LoadingBar.Size = New System.Drawing.Size(296, 20)
        Me.LoadingBar.TabIndex = 1
        '
        'Loading
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(320, 84)
        Me.ControlBox = False
        Me.Controls.Add(Me.LoadingBar)
        Me.Controls.Add(Me.LoadingLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "Loading"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "データしゅっとく"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LoadingLabel As System.Windows.Forms.Label
    Friend WithEvents LoadingBar As System.Windows.Forms.ProgressBar
End Class
End Namespace
