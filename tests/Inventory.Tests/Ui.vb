Imports System.Collections.Generic
Imports System.Net
Imports System.Net.Sockets

' The window tests share Mono's one WinForms state: they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Test helpers: answering the dialogs a job opens, and a global-IP page on 127.0.0.1.
''' </summary>
Module Ui

    ''' <summary>Runs act; each form it opens is handed to answer (on the UI thread, by a timer).</summary>
    Sub WithDialogs(ByVal answer As Action(Of Form), ByVal act As Action)
        Dim seen As New List(Of Form)(Application.OpenForms.Cast(Of Form)())
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                   If Not seen.Contains(f) AndAlso f.Visible Then
                                       seen.Add(f)
                                       answer(f)
                                   End If
                               Next
                           End Sub
        t.Start()
        Try
            act()
        Finally
            t.Dispose()
        End Try
    End Sub

    ''' <summary>Answers a save dialog with path (its file-name box holds the *.txt name); closes any other form.</summary>
    Sub SaveAs(ByVal d As Form, ByVal path As String)
        Dim box As Control = Find(d, Function(c) TypeOf c Is ComboBox AndAlso c.Text.EndsWith(".txt"))
        If box Is Nothing Then
            d.Close()
        Else
            box.Text = path
            CType(d.AcceptButton, Button).PerformClick()
        End If
    End Sub

    Private Function Find(ByVal parent As Control, ByVal match As Func(Of Control, Boolean)) As Control
        For Each c As Control In parent.Controls
            If match(c) Then Return c
            Dim inner As Control = Find(c, match)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    ''' <summary>A page on 127.0.0.1 that tells a global IP, as a lookup site does.</summary>
    Class IpPage
        Implements IDisposable

        Private ReadOnly _listener As New HttpListener()
        Private ReadOnly _body() As Byte
        Public ReadOnly Url As String

        Sub New(ByVal body As String)
            Dim probe As New TcpListener(IPAddress.Loopback, 0)
            probe.Start()
            Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
            probe.Stop()
            Url = "http://127.0.0.1:" & port & "/ip.html"
            _body = Text.Encoding.ASCII.GetBytes(body)
            _listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
            _listener.Start()
            _listener.BeginGetContext(AddressOf Answer, Nothing)
        End Sub

        ' Answers one request and waits for the next without holding a thread: under Mono a thread
        ' blocked in GetContext outlives Close and can crash the runtime at exit.
        Private Sub Answer(ByVal ar As IAsyncResult)
            Try
                Dim ctx As HttpListenerContext = _listener.EndGetContext(ar)
                ctx.Response.OutputStream.Write(_body, 0, _body.Length)
                ctx.Response.Close()
                _listener.BeginGetContext(AddressOf Answer, Nothing)
            Catch ex As Exception
            End Try
        End Sub

        Sub Dispose() Implements IDisposable.Dispose
            _listener.Close()
        End Sub
    End Class

End Module
