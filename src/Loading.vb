Namespace DataCheck
''' <summary>
''' Shown by Main_Load: gathers the 19 inventory items through DataCheckClass, showing its progress,
''' and closes when they are done.
''' </summary>
Public Class Loading

    Private Sub Loading_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Dim DCheck As New DataCheckClass
        Dim i As Integer

        For i = 1 To 19
            LoadingLabel.Text = "情報を取得しています… (" & i & "/19)"
            LoadingBar.Value = i - 1
            Application.DoEvents()
            Try
                DCheck.DCheck_Load(i)
            Catch ex As Exception
                '取得できなかった項目は空欄のままとする
            End Try
        Next
        LoadingBar.Value = 19

        Me.Close()
    End Sub

End Class
End Namespace
