' Help window whose OK button closes it; its Disposed handler also calls Close when the form is
' not mid-disposal.
Namespace DataCheck
Public Class Help

    'OKボタン
    Private Sub Button_Ok_Click(sender As System.Object, e As System.EventArgs) Handles Button_Ok.Click
        Me.Close()
    End Sub

    Private Sub Help_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        If Not Me.Disposing Then Me.Close()
    End Sub
End Class
End Namespace
