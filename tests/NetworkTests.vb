Public Class NetworkTests

    Private Shared Function FreePort() As Integer
        Dim Listener As New TcpListener(IPAddress.Loopback, 0)
        Listener.Start()
        FreePort = CType(Listener.LocalEndpoint, IPEndPoint).Port
        Listener.Stop()
    End Function

    <Fact>
    Public Sub GtPingAnswersOnLoopback()
        Assert.True(GtPing("localhost"))
    End Sub

    <Fact>
    Public Sub GtScanPortTellsOpenAndClosed()
        Dim Listener As New TcpListener(IPAddress.Loopback, 0)
        Listener.Start()
        Dim Port As Integer = CType(Listener.LocalEndpoint, IPEndPoint).Port
        Assert.True(GtScanPort("127.0.0.1", Port))
        Listener.Stop()
        Assert.False(GtScanPort("127.0.0.1", Port))
    End Sub

    <Fact>
    Public Sub GtWebSiteIsAvailableTellsUpAndDown()
        Dim Url As String = "http://127.0.0.1:" & FreePort() & "/"
        Dim Listener As New HttpListener()
        Listener.Prefixes.Add(Url)
        Listener.Start()
        Listener.BeginGetContext(Sub(Result)
                                     Dim Context As HttpListenerContext = Listener.EndGetContext(Result)
                                     Context.Response.StatusCode = 200
                                     Context.Response.Close()
                                 End Sub, Nothing)
        Assert.True(GtWebSiteIsAvailable(Url))
        Listener.Close()
        Assert.False(GtWebSiteIsAvailable(Url))
    End Sub
End Class
