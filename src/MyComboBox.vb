Namespace DataCheck
''' <summary>
''' An item of LinkSet's site list: Id is the site's slot in m_DBData, and the list shows the name.
''' </summary>
Public Class MyComboBox

    Private _id As String
    Private _name As String

    Public Sub New(ByVal id As String, ByVal name As String)
        _id = id
        _name = name
    End Sub

    Public ReadOnly Property Id() As String
        Get
            Return _id
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return _name
    End Function

End Class
End Namespace
