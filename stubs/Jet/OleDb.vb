' Stand-in for the Jet (Access) OleDb provider: the System.Data.OleDb members DB_Class calls,
' handing the SQL on to SQLite through Mono.Data.Sqlite. The "Data Source" of the connection
' string names the database file (data/dcheck.mdb, an SQLite file made from src/data/dcheck.sql).
Imports Mono.Data.Sqlite

Namespace System.Data.OleDb

Public Class OleDbConnection

    Friend Inner As SqliteConnection
    Public Property ConnectionString As String

    Public Sub Open()
        Dim file As String = ""
        For Each part As String In ConnectionString.Split(";"c)
            Dim kv() As String = part.Split(New Char() {"="c}, 2)
            If kv.Length = 2 AndAlso kv(0).Trim().ToLowerInvariant() = "data source" Then file = kv(1).Trim()
        Next
        file = file.Replace("\"c, IO.Path.DirectorySeparatorChar)
        ' A missing file throws FileNotFoundException here, unlike the Jet provider, which reports
        ' it as an OleDbException.
        If Not IO.File.Exists(file) Then Throw New IO.FileNotFoundException("Database file not found", file)
        Inner = New SqliteConnection("Data Source=" & file)
        Inner.Open()
    End Sub

    Public Sub Close()
        If Inner IsNot Nothing Then
            Inner.Close()
            Inner = Nothing
        End If
    End Sub

    Public Function BeginTransaction() As OleDbTransaction
        Return New OleDbTransaction(Inner.BeginTransaction())
    End Function

End Class

Public Class OleDbTransaction

    Friend Inner As SqliteTransaction

    Friend Sub New(ByVal trn As SqliteTransaction)
        Inner = trn
    End Sub

    Public Sub Commit()
        Inner.Commit()
    End Sub

    Public Sub Rollback()
        Inner.Rollback()
    End Sub

End Class

Public Class OleDbParameterCollection

    Friend Values As New Collections.Generic.List(Of Object)

    Public Sub AddWithValue(ByVal name As String, ByVal value As Object)
        Values.Add(value)
    End Sub

End Class

Public Class OleDbCommand

    Friend Inner As SqliteCommand
    Public ReadOnly Parameters As New OleDbParameterCollection

    Public Sub New(ByVal sql As String, ByVal con As OleDbConnection, ByVal trn As OleDbTransaction)
        ' This stub refuses a connection that is not open when the command is made, whereas
        ' System.Data.OleDb's OleDbCommand accepts it and fails only when the command is run.
        If con Is Nothing OrElse con.Inner Is Nothing Then Throw New InvalidOperationException("The connection is not open.")
        Inner = New SqliteCommand(sql, con.Inner)
        If trn IsNot Nothing Then Inner.Transaction = trn.Inner
    End Sub

    Public Property CommandTimeout As Integer
        Get
            Return Inner.CommandTimeout
        End Get
        Set(ByVal value As Integer)
            Inner.CommandTimeout = value
        End Set
    End Property

    Public Sub Dispose()
        Inner.Dispose()
    End Sub

End Class

Public Class OleDbDataAdapter

    Private _cmd As OleDbCommand

    Public Sub New(ByVal cmd As OleDbCommand)
        _cmd = cmd
    End Sub

    ' Positional ? marks take the parameter values in order.
    Public Function Fill(ByVal dt As DataTable) As Integer
        _cmd.Inner.Parameters.Clear()
        For Each v As Object In _cmd.Parameters.Values
            _cmd.Inner.Parameters.Add(New SqliteParameter() With {.Value = v})
        Next
        Using da As New SqliteDataAdapter(_cmd.Inner)
            Return da.Fill(dt)
        End Using
    End Function

    Public Sub Dispose()
    End Sub

End Class

End Namespace
