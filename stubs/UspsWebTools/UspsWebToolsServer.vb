' Stand-in for the USPS Web Tools Carrier Pickup API: an HTTP proxy on 127.0.0.1 that opens a
' CONNECT tunnel for one set of Basic credentials and serves, inside it, HTTPS for
' secure.shippingapis.com with a self-signed certificate it makes at start.

''' <summary>
''' Listens until Stop; each connection is one CONNECT and, once it is let through, one GET of
''' /ShippingAPI.dll or /ShippingAPITest.dll?API=name&amp;XML=request, answered by CarrierPickupApi.
''' </summary>
Public Class UspsWebToolsServer

#Region "Declares"
    Private Const csHOST_NAME As String = "secure.shippingapis.com"

    Private m_Listener As TcpListener
    Private m_Certificate As X509Certificate2
    Private m_ProxyAuthorization As String
    Private m_Api As CarrierPickupApi
#End Region

#Region "Start and Stop"
    ''' <summary>
    ''' Makes the certificate, writes it as PEM to CertificateFile and listens on 127.0.0.1:Port
    ''' (0 picks a free port; Port then tells which).
    ''' </summary>
    Public Shared Function Start(ByVal Port As Integer, ByVal CertificateFile As String, ByVal UspsUserId As String, ByVal ProxyId As String, ByVal ProxyPassword As String) As UspsWebToolsServer
        Dim Server As New UspsWebToolsServer
        Server.m_Api = New CarrierPickupApi(UspsUserId)
        Server.m_ProxyAuthorization = "Basic " & Convert.ToBase64String(Encoding.UTF8.GetBytes(ProxyId & ":" & ProxyPassword))
        Using Key As RSA = RSA.Create(2048)
            Dim Request As New CertificateRequest("CN=" & csHOST_NAME, Key, HashAlgorithmName.SHA256, RSASignaturePadding.Pkcs1)
            Dim Names As New SubjectAlternativeNameBuilder
            Names.AddDnsName(csHOST_NAME)
            Request.CertificateExtensions.Add(Names.Build())
            Server.m_Certificate = Request.CreateSelfSigned(DateTimeOffset.UtcNow.AddDays(-1), DateTimeOffset.UtcNow.AddYears(1))
        End Using
        File.WriteAllText(CertificateFile, Server.m_Certificate.ExportCertificatePem())
        Server.m_Listener = New TcpListener(IPAddress.Loopback, Port)
        Server.m_Listener.Start()
        ' Run on the thread pool, so that the connections never wait on the caller's own context.
        Task.Run(AddressOf Server.AcceptLoop)
        Return Server
    End Function

    Public ReadOnly Property Port() As Integer
        Get
            Return CType(m_Listener.LocalEndpoint, IPEndPoint).Port
        End Get
    End Property

    Public ReadOnly Property Certificate() As X509Certificate2
        Get
            Return m_Certificate
        End Get
    End Property

    Public Sub [Stop]()
        m_Listener.Stop()
    End Sub
#End Region

#Region "Connections"
    Private Async Function AcceptLoop() As Task
        Do
            Dim Client As TcpClient
            Try
                Client = Await m_Listener.AcceptTcpClientAsync()
            Catch ex As Exception
                Return 'stopped
            End Try
            Dim Ignored As Task = Serve(Client)
        Loop
    End Function

    Private Async Function Serve(ByVal Client As TcpClient) As Task
        Using Client
            Try
                Dim Stream As NetworkStream = Client.GetStream()
                Dim Head As List(Of String) = Await ReadHead(Stream)
                If Head.Count = 0 OrElse Not Head(0).StartsWith("CONNECT ") Then
                    Await Send(Stream, "405 Method Not Allowed", "")
                ElseIf Header(Head, "Proxy-Authorization") <> m_ProxyAuthorization Then
                    Await Send(Stream, "407 Proxy Authentication Required" & vbCrLf & "Proxy-Authenticate: Basic realm=""UspsWebTools""", "")
                Else
                    Await Write(Stream, "HTTP/1.1 200 Connection Established" & vbCrLf & vbCrLf)
                    Using Tls As New SslStream(Stream)
                        Await Tls.AuthenticateAsServerAsync(m_Certificate)
                        Await ServeApi(Tls)
                    End Using
                End If
            Catch ex As Exception
                'the caller went away or the handshake failed; the connection is dropped
            End Try
        End Using
    End Function

    Private Async Function ServeApi(ByVal Stream As Stream) As Task
        Dim Head As List(Of String) = Await ReadHead(Stream)
        Dim Parts As String() = If(Head.Count = 0, {""}, Head(0).Split(" "c))
        Dim Target As String = If(Parts.Length > 1, Parts(1), "")
        Dim Query As String = ""
        If Target.Contains("?") Then
            Query = Target.Substring(Target.IndexOf("?"c) + 1)
            Target = Target.Substring(0, Target.IndexOf("?"c))
        End If
        If Parts(0) <> "GET" OrElse (Target <> "/ShippingAPI.dll" AndAlso Target <> "/ShippingAPITest.dll") Then
            Await Send(Stream, "404 Not Found", "")
            Return
        End If

        ' The XML is the rest of the query after "XML=", so an unescaped & inside it stays in it.
        Dim XmlAt As Integer = Query.IndexOf("XML=", StringComparison.Ordinal)
        Dim Api As String = ""
        For Each Pair As String In If(XmlAt < 0, Query, Query.Substring(0, XmlAt)).Split("&"c)
            If Pair.StartsWith("API=") Then Api = Uri.UnescapeDataString(Pair.Substring(4))
        Next
        Dim RequestXml As String = If(XmlAt < 0, "", Uri.UnescapeDataString(Query.Substring(XmlAt + 4)))
        Await Send(Stream, "200 OK" & vbCrLf & "Content-Type: text/xml; charset=utf-8", m_Api.Answer(Api, RequestXml).ToString())
    End Function
#End Region

#Region "HTTP"
    ''' <summary>
    ''' Reads the request line and headers, up to the empty line.
    ''' </summary>
    Private Shared Async Function ReadHead(ByVal Stream As Stream) As Task(Of List(Of String))
        Dim Lines As New List(Of String)
        Dim Line As New StringBuilder
        Dim OneByte(0) As Byte
        Do While Await Stream.ReadAsync(OneByte, 0, 1) = 1
            If OneByte(0) = 10 Then
                If Line.ToString().TrimEnd(vbCr(0)) = "" Then Exit Do
                Lines.Add(Line.ToString().TrimEnd(vbCr(0)))
                Line.Clear()
            Else
                Line.Append(ChrW(OneByte(0)))
            End If
        Loop
        Return Lines
    End Function

    Private Shared Function Header(ByVal Head As List(Of String), ByVal Name As String) As String
        For Each Line As String In Head
            If Line.StartsWith(Name & ":", StringComparison.OrdinalIgnoreCase) Then Return Line.Substring(Name.Length + 1).Trim()
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Writes a whole reply and asks the caller to close the connection.
    ''' </summary>
    Private Shared Async Function Send(ByVal Stream As Stream, ByVal StatusAndHeaders As String, ByVal Body As String) As Task
        Dim BodyBytes As Byte() = Encoding.UTF8.GetBytes(Body)
        Await Write(Stream, "HTTP/1.1 " & StatusAndHeaders & vbCrLf & "Content-Length: " & BodyBytes.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
        Await Stream.WriteAsync(BodyBytes, 0, BodyBytes.Length)
        Await Stream.FlushAsync()
    End Function

    Private Shared Async Function Write(ByVal Stream As Stream, ByVal Text As String) As Task
        Dim Bytes As Byte() = Encoding.ASCII.GetBytes(Text)
        Await Stream.WriteAsync(Bytes, 0, Bytes.Length)
    End Function
#End Region

End Class
