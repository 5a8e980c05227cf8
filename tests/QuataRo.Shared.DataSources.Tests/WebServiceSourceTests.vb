Imports System.Collections.Concurrent
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports QuataRo.Tariscope.DataSource.WebServicesOXO

''' <summary>
''' The SOAP ticket source against a small SOAP endpoint on loopback that answers like the PBX
''' taxation service: the ticket comes as a DIME attachment of the GetTicket reply.
''' </summary>
Public Class WebServiceSourceTests

    ''' <summary>
    ''' The Checksum value 42 must come back as the ticketId of the delete call.
    ''' </summary>
    Private Const Ticket As String = "<Ticket><Checksum>42</Checksum><Caller>100</Caller></Ticket>"

    Private Shared Function Envelope(method As String, result As String) As String
        ' Builds a SOAP reply whose response element is named after the method and whose return
        ' element holds the given status text.
        Return "<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body>" &
            $"<{method}Response xmlns=""urn:com:alcatel:cap""><return xmlns="""">{result}</return></{method}Response></soap:Body></soap:Envelope>"
    End Function

    ''' <summary>One DIME record: version 1, flags, type format URI, no options or id.</summary>
    Private Shared Sub WriteDimeRecord(ms As MemoryStream, flags As Byte, type As String, data As Byte())
        ' The header gives the type and data lengths in big-endian byte order. Each of the two
        ' parts is then padded to a multiple of four bytes.
        Dim typeBytes = Encoding.ASCII.GetBytes(type)
        ' The flag bits passed in are ORed into the first header byte, beside the version bits.
        ms.WriteByte(CByte(&H8 Or flags))
        ms.WriteByte(&H20)
        ' The four zero bytes give an options length and an id length of zero. The last two bytes
        ' give the type length.
        ms.Write({0, 0, 0, 0, CByte(typeBytes.Length >> 8), CByte(typeBytes.Length And 255)}, 0, 6)
        ' The data length takes four bytes. For example, the 60-byte ticket gives 0, 0, 0, 60.
        ms.Write({CByte(data.Length >> 24), CByte((data.Length >> 16) And 255), CByte((data.Length >> 8) And 255), CByte(data.Length And 255)}, 0, 4)
        For Each part In {typeBytes, data}
            ms.Write(part, 0, part.Length)
            ' Writes (4 - n Mod 4) Mod 4 zero bytes. The 41-byte envelope type URI gets 3, and the
            ' 60-byte ticket gets 0, because New Byte(-1) {} is an empty array.
            ms.Write(New Byte(((4 - part.Length Mod 4) Mod 4) - 1) {}, 0, (4 - part.Length Mod 4) Mod 4)
        Next
    End Sub

    <Fact>
    Public Sub WebServiceSource_LogsInFetchesDeletesAndDeliversATicket()
        ' Binding to port 0 lets the OS pick a free port. The listener is stopped again so that
        ' HttpListener can take that port.
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim port = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Dim calls As New ConcurrentQueue(Of String)
        ' The first GetTicket flips this flag from 0 to 1 through Interlocked.Exchange and gets
        ' the ticket. Every later GetTicket gets NoTicketAvailable, so exactly one ticket is
        ' delivered.
        Dim ticketSent As Integer = 0
        Using http As New HttpListener()
            http.Prefixes.Add($"http://127.0.0.1:{port}/")
            http.Start()
            Dim serverTask = Task.Run(Sub()
                                          Do While http.IsListening
                                              Dim ctx As HttpListenerContext
                                              Try
                                                  ' GetContext throws once http.Stop runs. The Catch
                                                  ' then ends the loop, so the server task finishes.
                                                  ctx = http.GetContext()
                                              Catch
                                                  Exit Do
                                              End Try
                                              ' SOAPAction arrives in quotes. They are trimmed so
                                              ' that the EndsWith checks below can match.
                                              Dim action = ctx.Request.Headers("SOAPAction").Trim(""""c)
                                              Dim body = New StreamReader(ctx.Request.InputStream).ReadToEnd()
                                              ' Each request is logged as its action,
                                              ' Authorization header and body, in arrival order.
                                              ' The assertions at the end read this log.
                                              calls.Enqueue(action & " " & ctx.Request.Headers("Authorization") & " " & body)
                                              Dim reply As Byte()
                                              If action.EndsWith("/Login") Then
                                                  reply = Encoding.UTF8.GetBytes(Envelope("Login", "<status>OK</status><sessionId>7</sessionId>"))
                                              ElseIf action.EndsWith("/GetTicket") AndAlso Interlocked.Exchange(ticketSent, 1) = 0 Then
                                                  Dim ms As New MemoryStream
                                                  ' The SOAP envelope comes first and the ticket
                                                  ' second, as the attachment. The flag arguments mark
                                                  ' the begin and the end of the DIME message.
                                                  WriteDimeRecord(ms, &H4, "http://schemas.xmlsoap.org/soap/envelope/", Encoding.UTF8.GetBytes(Envelope("GetTicket", "<status>OK</status>")))
                                                  WriteDimeRecord(ms, &H2, "text/xml", Encoding.UTF8.GetBytes(Ticket))
                                                  reply = ms.ToArray()
                                                  ctx.Response.ContentType = "application/dime"
                                              ElseIf action.EndsWith("/GetTicket") Then
                                                  reply = Encoding.UTF8.GetBytes(Envelope("GetTicket", "<status>NoTicketAvailable</status>"))
                                              Else
                                                  ' Any other action, such as DeleteCurrentTicket, is
                                                  ' answered with OK under a response named after the
                                                  ' last segment of the action.
                                                  reply = Encoding.UTF8.GetBytes(Envelope(action.Substring(action.LastIndexOf("/"c) + 1), "<status>OK</status>"))
                                              End If
                                              ' Only replies that are not DIME get the XML content
                                              ' type, because the DIME branch has already set its
                                              ' own.
                                              If ctx.Response.ContentType Is Nothing Then ctx.Response.ContentType = "text/xml; charset=utf-8"
                                              ctx.Response.OutputStream.Write(reply, 0, reply.Length)
                                              ctx.Response.Close()
                                          Loop
                                      End Sub)

            Dim source As New WebServiceSource With {
                .Configuration = New WebServiceSourceSettings With {.Server = $"http://127.0.0.1:{port}/", .Login = "tax", .Password = "pw", .RefreshInterval = 3600}.ToString()
            }
            Dim received As New BlockingCollection(Of String)
            AddHandler source.ReceiveData, Sub(s, e) received.Add(Encoding.UTF8.GetString(e.Data))
            Try
                source.Open()
                Dim text As String = Nothing
                ' Waits up to 15 seconds for the first delivered ticket.
                Assert.True(received.TryTake(text, 15000), "no ticket delivered")
                Assert.Contains("<Caller>100</Caller>", text)
            Finally
                source.Close()
                ' Stopping the listener makes GetContext throw, which ends the server loop before
                ' the log is read.
                http.Stop()
            End Try

            Dim log = calls.ToArray()
            ' The first request must be Login. It carries Basic credentials built from the
            ' configured login and password, and the login also appears in the SOAP body.
            Assert.StartsWith("urn:com:alcatel:cap/Login Basic " & Convert.ToBase64String(Encoding.UTF8.GetBytes("tax:pw")), log(0))
            Assert.Contains("<appliLogin>tax</appliLogin>", log(0))
            ' The delete call must use the session id 7 from the Login reply and the ticket's
            ' Checksum 42 as the ticket id.
            Assert.Contains(log, Function(c) c.StartsWith("urn:com:alcatel:cap/DeleteCurrentTicket") AndAlso c.Contains("<sessionId>7</sessionId>") AndAlso c.Contains("<ticketId>42</ticketId>"))
        End Using
    End Sub
End Class
