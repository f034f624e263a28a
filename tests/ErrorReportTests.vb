''' <summary>
''' Runs ErrorReport.GenerateReport against a local address on a port that was free a moment
''' earlier: FreePort binds a TcpListener to port 0, reads the port it was given and releases it.
''' One test waits up to ten seconds for the request, reads the body and closes the response so the
''' send can finish. It then checks for a POST to the report path whose form fields error, details
''' and line decode back to the texts given, &amp; and = included. The other checks that the call
''' returns within ten seconds when nothing listens.
''' </summary>
Public Class ErrorReportTests

    Private Const Site As String = "/reporting/errorreport.php"

    Private Function FreePort() As Integer
        Dim Probe As New TcpListener(IPAddress.Loopback, 0)
        Probe.Start()
        Dim Port As Integer = CType(Probe.LocalEndpoint, IPEndPoint).Port
        Probe.Stop()
        Return Port
    End Function

    <Fact>
    Public Sub PostsTheTextsAndLineAsFormFields()
        Dim Port As Integer = FreePort()
        Dim Listener As New HttpListener
        Listener.Prefixes.Add("http://127.0.0.1:" & Port & "/")
        Listener.Start()
        Try
            Dim Received = Listener.GetContextAsync()
            Dim Send = Task.Run(Sub() ErrorReport.GenerateReport("Full text, with & and =", "Message", "http://127.0.0.1:" & Port & Site, 42))
            Assert.True(Received.Wait(TimeSpan.FromSeconds(10)))

            Dim Request As HttpListenerRequest = Received.Result.Request
            Dim Body As String
            Using Reader As New StreamReader(Request.InputStream)
                Body = Reader.ReadToEnd()
            End Using
            Received.Result.Response.Close()
            Assert.True(Send.Wait(TimeSpan.FromSeconds(10)))

            Dim Fields = System.Web.HttpUtility.ParseQueryString(Body)
            Assert.Equal("POST", Request.HttpMethod)
            Assert.Equal(Site, Request.Url.AbsolutePath)
            Assert.Equal("Full text, with & and =", Fields("error"))
            Assert.Equal("Message", Fields("details"))
            Assert.Equal("42", Fields("line"))
        Finally
            Listener.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ReturnsQuietlyWhenNothingListens()
        Dim Port As Integer = FreePort()
        Dim Send = Task.Run(Sub() ErrorReport.GenerateReport("text", "message", "http://127.0.0.1:" & Port & Site, ""))
        Assert.True(Send.Wait(TimeSpan.FromSeconds(10)))
    End Sub

End Class
