' Stand-in for the token-authentication web service that lorsadexAuthentication/Reference.vb calls
' (SOAP 1.1, namespace http://tempuri.org/). The real one is a sign-in service that can't be had
' here. It answers Ping, GetChallenge(User) and ChallengeResponse(User, TOKEN_Response, TOKEN_OK)
' over HTTP on localhost, at the port given on the command line (8731, velveRex's setting).
'
' The rule that stands in for the user's token device: GetChallenge gives six random digits, and
' the code that answers them is the same six digits in reverse order (challenge 123456, code
' 654321). Only the code of the user's last challenge is accepted, once.

Module Program
    Private ReadOnly soapNs As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"
    Private ReadOnly tempuri As XNamespace = "http://tempuri.org/"
    Private ReadOnly dicChallenge As New Dictionary(Of String, String)
    Private ReadOnly rnd As New Random

    Sub Main(ByVal args() As String)
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://localhost:" & If(args.Length > 0, args(0), "8731") & "/")
        listener.Start()
        Console.WriteLine("lorsadexAuthentication stand-in listening on " & listener.Prefixes.First())
        Do
            Dim ctx As HttpListenerContext = listener.GetContext()
            Try
                Dim request As XDocument = XDocument.Load(ctx.Request.InputStream)
                Dim call1 As XElement = request.Root.Element(soapNs + "Body").Elements().First()
                Dim xAnswer As XElement = Answer(call1.Name.LocalName, call1)
                Dim reply As New XDocument(New XElement(soapNs + "Envelope", New XAttribute(XNamespace.Xmlns + "soap", soapNs.NamespaceName),
                                                        New XElement(soapNs + "Body", xAnswer)))
                Dim bytes() As Byte = Text.Encoding.UTF8.GetBytes(reply.Declaration?.ToString() & reply.ToString())
                ctx.Response.ContentType = "text/xml; charset=utf-8"
                ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
            Catch ex As Exception
                ctx.Response.StatusCode = 500
            End Try
            ctx.Response.Close()
        Loop
    End Sub

    Private Function Answer(ByVal strOperation As String, ByVal call1 As XElement) As XElement
        Dim strUser As String = CStr(call1.Element(tempuri + "User"))
        Select Case strOperation
            Case "Ping"
                Return New XElement(tempuri + "PingResponse")
            Case "GetChallenge"
                Dim strChallenge As String = rnd.Next(0, 1000000).ToString("000000")
                SyncLock dicChallenge
                    dicChallenge(strUser) = strChallenge
                End SyncLock
                Return New XElement(tempuri + "GetChallengeResponse", New XElement(tempuri + "GetChallengeResult", strChallenge))
            Case "ChallengeResponse"
                Dim strChallenge As String = Nothing
                Dim bOK As Boolean = False
                Dim strMessage As String
                SyncLock dicChallenge
                    dicChallenge.TryGetValue(strUser, strChallenge)
                    If strChallenge Is Nothing Then
                        strMessage = "Nu exista nicio provocare pentru utilizatorul " & strUser & " !"
                    ElseIf CStr(call1.Element(tempuri + "TOKEN_Response")) = StrReverse(strChallenge) Then
                        dicChallenge.Remove(strUser)
                        bOK = True
                        strMessage = "Autentificare reusita."
                    Else
                        strMessage = "Codul introdus nu este corect !"
                    End If
                End SyncLock
                Return New XElement(tempuri + "ChallengeResponseResponse",
                                    New XElement(tempuri + "ChallengeResponseResult", strMessage),
                                    New XElement(tempuri + "TOKEN_OK", bOK))
        End Select
        Throw New NotSupportedException(strOperation)
    End Function
End Module
