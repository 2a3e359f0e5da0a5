Imports System.Net
Imports System.Net.Sockets
Imports System.Text

''' <summary>
''' clsJolie against a listener on this machine that answers as the HTTPJolie plugin would.
''' </summary>
Public Class JolieTests

    ''' <summary>
    ''' Port 0 makes the system pick a free port; the probe is stopped at once so the HttpListener
    ''' can bind that port.
    ''' </summary>
    Private Shared Function FreePort() As Integer
        Dim Probe As New TcpListener(IPAddress.Loopback, 0)
        Probe.Start()
        Dim Port As Integer = CType(Probe.LocalEndpoint, IPEndPoint).Port
        Probe.Stop()
        Return Port
    End Function

    ''' <summary>
    ''' Points the settings at a listener that answers one request with Body, and gives back the
    ''' path and query that it received.
    ''' </summary>
    Private Shared Function AnswerOnce(Body As String, Ask As Action) As String
        ' These are the shared settings that clsJolie's BaseAddress reads, so every later call in
        ' the same test goes to this port until it is changed again.
        clsSettings.IpAddress = "127.0.0.1"
        clsSettings.PortNum = FreePort()
        Using Listener As New HttpListener
            Listener.Prefixes.Add(String.Format("http://127.0.0.1:{0}/", clsSettings.PortNum))
            Listener.Start()
            Dim Received As String = Nothing
            ' GetContext blocks until a request comes in, so the answer runs on a task while Ask
            ' makes the request on the test thread.
            Dim Answering As Task = Task.Run(
                Sub()
                    Dim Context As HttpListenerContext = Listener.GetContext()
                    Received = Context.Request.Url.PathAndQuery
                    Dim Bytes As Byte() = Encoding.UTF8.GetBytes(Body)
                    Context.Response.OutputStream.Write(Bytes, 0, Bytes.Length)
                    Context.Response.Close()
                End Sub)
            Ask()
            ' If no request arrives, the wait ends after ten seconds and the test fails instead of
            ' hanging.
            Assert.True(Answering.Wait(TimeSpan.FromSeconds(10)))
            Return Received
        End Using
    End Function

    <Fact>
    Public Sub PingGivesThePluginsVersion()
        Dim Answer As Version = Nothing

        ' The trailing CRLF checks that Ping trims the answer before Version.TryParse, and
        ' "/Version" shows that the base address ends in one slash.
        Assert.Equal("/Version", AnswerOnce("1.2.0" & vbCrLf, Sub() Answer = clsJolie.Ping()))
        Assert.Equal(New Version(1, 2, 0), Answer)
    End Sub

    <Fact>
    Public Sub PingGivesZeroWhenTheAnswerIsNoVersionOrNothingAnswers()
        Dim Answer As Version = Nothing

        ' HTML is not a version, so TryParse fails and Ping falls through to 0.0.
        AnswerOnce("<html>Welcome</html>", Sub() Answer = clsJolie.Ping())
        Assert.Equal(New Version(0, 0), Answer)

        ' Nothing listens on a fresh free port, so the request throws, and Ping's handler turns
        ' that into 0.0.
        clsSettings.PortNum = FreePort()
        Assert.Equal(New Version(0, 0), clsJolie.Ping())
    End Sub

    <Fact>
    Public Sub SelectProfileAsksForTheProfileAndForEditingAsSet()
        clsSettings.EditOnDoubleClick = True

        ' The ID holds only letters, digits and a dot, which EscapeDataString leaves as they are,
        ' and the Boolean setting is formatted as "True".
        Dim Received As String = AnswerOnce("OK", Sub() clsJolie.SelectProfile("I0123456789ABCDEF.1"))

        Assert.Equal("/SelectDVDByProfileID?ProfileID=I0123456789ABCDEF.1&Edit=True", Received)
        Assert.Empty(clsError.Shown)
    End Sub

End Class
