''' <summary>
''' Checks that PrideVio.WebClientWithTimeout returns a served body and then stops waiting on a
''' silent server. A local HttpListener answers the first request with the bytes of "ABC" and
''' accepts the second without replying. The second download must throw a WebException with Timeout
''' status after 4.5 to 9 seconds.
''' </summary>
Public Class PrideVioTests
    <Fact>
    Public Sub DownloadsTheServedBodyAndGivesUpOnAServerThatDoesNotAnswer()
        ' Port 0 lets the system choose a free port. The listener is stopped again so HttpListener
        ' can bind that port.
        Dim free As New Sockets.TcpListener(IPAddress.Loopback, 0)
        free.Start()
        Dim url = "http://127.0.0.1:" & CType(free.LocalEndpoint, IPEndPoint).Port & "/"
        free.Stop()
        Using listener As New HttpListener
            listener.Prefixes.Add(url)
            listener.Start()
            Threading.Tasks.Task.Run(Sub()
                                         Dim answered = listener.GetContext.Response
                                         answered.OutputStream.Write({65, 66, 67}, 0, 3)
                                         answered.Close()
                                         listener.GetContext() ' left unanswered until the listener stops
                                     End Sub)
            Assert.Equal("ABC", New PrideVio.WebClientWithTimeout().DownloadString(url))
            Dim watch = Stopwatch.StartNew
            Dim failure = Assert.Throws(Of WebException)(Function() New PrideVio.WebClientWithTimeout().DownloadString(url))
            Assert.Equal(WebExceptionStatus.Timeout, failure.Status)
            ' The elapsed-time range keeps a hang or an early failure from passing as a timeout.
            Assert.InRange(watch.Elapsed.TotalSeconds, 4.5, 9)
        End Using
    End Sub
End Class
