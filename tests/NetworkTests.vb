''' <summary>
''' Tests the network probes on the loopback address only. FreePort binds a listener to port 0 so
''' the system picks an unused port, then stops it so the HTTP listener can take that port.
''' GtScanPort must be True while a listener holds the port and False once it stops. The HTTP
''' listener answers exactly three requests, each with a 100000-byte body, matching the three
''' expected True results, and after Close the site must read as down.
''' </summary>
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
        Task.Run(Sub()
                     For Count As Integer = 1 To 3
                         Listener.GetContext().Response.Close(New Byte(99999) {}, False)
                     Next
                 End Sub)
        For Count As Integer = 1 To 3
            Assert.True(GtWebSiteIsAvailable(Url))
        Next
        Listener.Close()
        Assert.False(GtWebSiteIsAvailable(Url))
    End Sub
End Class
