' A stand-in for DVD Profiler with its HTTPJolie plugin, which can't be had here. It answers the
' two requests that BoxSetInfo's clsJolie sends, on 127.0.0.1 and the port given as the argument.
Imports System.Net
Imports System.Reflection
Imports System.Text

Module Program

    Sub Main(args As String())
        Dim PortNum As Integer = 41415
        If args.Length > 0 Then PortNum = CInt(args(0))

        Dim Listener As New HttpListener
        Listener.Prefixes.Add(String.Format("http://127.0.0.1:{0}/", PortNum))
        Listener.Start()
        Console.WriteLine("HTTPJolie stand-in listening on http://127.0.0.1:{0}/", PortNum)
        Do
            Answer(Listener.GetContext())
        Loop
    End Sub

    ''' <summary>
    ''' GET /Version gives this program's version; GET /SelectDVDByProfileID prints the profile it
    ''' selects. Anything else is not found.
    ''' </summary>
    Private Sub Answer(Context As HttpListenerContext)
        Dim Request As HttpListenerRequest = Context.Request
        Dim Body As String = "Not found"
        Dim StatusCode As Integer = 404
        Dim ProfileID As String = Request.QueryString("ProfileID")

        If Request.HttpMethod = "GET" Then
            If Request.Url.AbsolutePath = "/Version" Then
                Body = Assembly.GetExecutingAssembly().GetName().Version.ToString(3)
                StatusCode = 200
            ElseIf Request.Url.AbsolutePath = "/SelectDVDByProfileID" AndAlso ProfileID <> String.Empty Then
                Dim ForEditing As Boolean = String.Equals(Request.QueryString("Edit"), "True", StringComparison.OrdinalIgnoreCase)
                Console.WriteLine("Selected profile {0}, for editing: {1}", ProfileID, ForEditing)
                Body = "OK"
                StatusCode = 200
            End If
        End If

        Dim Bytes As Byte() = Encoding.UTF8.GetBytes(Body)
        Context.Response.StatusCode = StatusCode
        Context.Response.ContentType = "text/plain"
        Context.Response.OutputStream.Write(Bytes, 0, Bytes.Length)
        Context.Response.Close()
    End Sub

End Module
