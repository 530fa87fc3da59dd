' Stand-in for the one Visual Basic runtime member that fails here: Mono's GetObject cannot reach
' COM, so a "winmgmts:" moniker ("winmgmts:\\.\root\default:StdRegProv") is answered by the WMI
' stand-in (Wmi.vb); anything else goes on to Microsoft.VisualBasic.Interaction.GetObject.
Public Module WmiMoniker

    Public Function GetObject(Optional ByVal PathName As String = Nothing, Optional ByVal [Class] As String = Nothing) As Object
        If PathName IsNot Nothing AndAlso PathName.StartsWith("winmgmts:", StringComparison.OrdinalIgnoreCase) Then
            Dim path As String = PathName.Substring(9)
            If path.Contains("!") Then path = path.Substring(path.IndexOf("!") + 1)
            Dim server As String = "."
            If path.StartsWith("\\") Then
                server = path.Substring(2, path.IndexOf("\", 2) - 2)
                path = path.Substring(path.IndexOf("\", 2) + 1)
            End If
            Dim services As WbemScripting.SWbemServices = New WbemScripting.SWbemLocator().ConnectServer(server, path.Split(":"c)(0))
            If Not path.Contains(":") Then Return services
            Return services.Get(path.Substring(path.IndexOf(":") + 1))
        End If
        Return Microsoft.VisualBasic.Interaction.GetObject(PathName, [Class])
    End Function

End Module
