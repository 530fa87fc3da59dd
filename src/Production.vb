Namespace DataCheck
''' <summary>
''' The version menu: the program's name and version.
''' </summary>
Public Class Production

    Private Sub Production_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The name and version come from the assembly's attributes. Version prints all four parts,
        ' for example 1.0.0.0.
        Dim info As New ApplicationServices.AssemblyInfo(GetType(Production).Assembly)
        ProductLabel.Text = info.ProductName
        VersionLabel.Text = "バージョン " & info.Version.ToString()
    End Sub

    Private Sub Button_Ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Ok.Click
        ' Close ends ShowDialog without disposing the form, so its labels can still be read
        ' afterwards.
        Me.Close()
    End Sub

End Class
End Namespace
