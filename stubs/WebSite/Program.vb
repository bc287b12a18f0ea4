' Stands in for the product's web site, www.product-site.example: its home page and version_checker.asp,
' which WebSite.vb fetches. The program reaches it through http_proxy=http://127.0.0.1:PORT.
' Usage: WebSiteStandIn.exe <newest version> [port, 8080] [first reg-free deployment version] [special-message URL]
Module Program

    ''' <summary>
    ''' Answers HTTP requests on a loopback port, one connection at a time: a GET of the site root
    ''' gets a fixed HTML page, a GET of version_checker.asp gets the NewVersion line and any
    ''' optional lines built from the arguments, and anything else gets 404.
    ''' </summary>
    Const SiteHost As String = "www.product-site.example"

    Sub Main(ByVal args() As String)
        If args.Length = 0 Then
            Console.WriteLine("Usage: WebSiteStandIn.exe <newest version> [port] [first reg-free deployment version] [special-message URL]")
            Return
        End If
        Dim Port As Integer = If(args.Length > 1, CInt(args(1)), 8080)
        Dim VersionAnswer As String = "NewVersion=" & args(0) & "#" & vbCrLf
        If args.Length > 2 Then VersionAnswer &= "FirstRegFreeCOMDeploymentVersion=" & args(2) & "#" & vbCrLf
        If args.Length > 3 Then VersionAnswer &= "SpecialMessage=" & args(3) & "#" & vbCrLf

        Dim Listener As New TcpListener(IPAddress.Loopback, Port)
        Listener.Start()
        Console.WriteLine("Serving http://" & SiteHost & "/ on 127.0.0.1:" & Port)
        Do
            Using Client As TcpClient = Listener.AcceptTcpClient()
                Try
                    Client.ReceiveTimeout = 5000
                    Answer(Client.GetStream(), VersionAnswer)
                Catch ex As Exception
                    Console.WriteLine(ex.Message)
                End Try
            End Using
        Loop
    End Sub

    Sub Answer(ByVal Stream As NetworkStream, ByVal VersionAnswer As String)
        Dim Reader As New StreamReader(Stream, Encoding.ASCII)
        Dim RequestLine As String = Reader.ReadLine()
        Do While Reader.ReadLine() <> ""
        Loop
        Console.WriteLine(RequestLine)

        ' The request line carries an absolute URL when it comes through the proxy setting, a path otherwise.
        Dim Parts() As String = RequestLine.Split(" "c)
        Dim Url As New Uri(New Uri("http://" & SiteHost & "/"), Parts(1))
        Dim OnSite As Boolean = Parts(0) = "GET" AndAlso Url.Host = SiteHost
        Dim Status As String = "200 OK"
        Dim ContentType As String = "text/plain"
        Dim Body As String
        If OnSite AndAlso Url.AbsolutePath = "/" Then
            ContentType = "text/html"
            Body = "<html><body><h1>" & SiteHost & "</h1><p>Stand-in home page.</p></body></html>" & vbCrLf
        ElseIf OnSite AndAlso Url.AbsolutePath = "/version_checker.asp" Then
            Body = VersionAnswer
        Else
            Status = "404 Not Found"
            Body = "Not found" & vbCrLf
        End If

        Dim Response() As Byte = Encoding.ASCII.GetBytes("HTTP/1.0 " & Status & vbCrLf & "Content-Type: " & ContentType & vbCrLf &
            "Content-Length: " & Body.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf & Body)
        Stream.Write(Response, 0, Response.Length)
    End Sub

End Module
