' Stands in for the channel manager's HTNG endpoint: an HTTP server on 127.0.0.1 that reads each posted
' HTNG/OTA SOAP message, checks the hotel's credentials, keeps what it received and answers success or errors.
Imports System.Net
Imports System.Threading
Imports System.Xml

Namespace StandIns
    Public Class ChannelMessage
        Public Property Name As String
        Public Property HotelCode As String
        Public Property Accepted As Boolean
        Public Property Xml As XmlDocument
    End Class

    Public Class ChannelServer
        Private ReadOnly m_Hotels As New List(Of String())
        Private ReadOnly m_Received As New List(Of ChannelMessage)
        Private m_Listener As HttpListener
        Private m_Thread As Thread

        ''' <summary>Hotels as lines HotelCode|UserName|Password; port 0 picks a free one.</summary>
        Public Sub New(hotels As IEnumerable(Of String), Optional port As Integer = 0)
            For Each line In hotels
                If line.Trim <> "" Then m_Hotels.Add(line.Trim.Split("|"c).Select(Function(x) x.Trim).ToArray)
            Next
            Me.Port = port
        End Sub

        Public Property Port As Integer

        Public ReadOnly Property Url As String
            Get
                Return $"http://127.0.0.1:{Port}/HTNGConnector/HTNG2013BWs"
            End Get
        End Property

        Public ReadOnly Property Received As List(Of ChannelMessage)
            Get
                SyncLock m_Received
                    Return m_Received.ToList
                End SyncLock
            End Get
        End Property

        Public Sub Start()
            If Port = 0 Then
                Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
                probe.Start()
                Port = CType(probe.LocalEndpoint, IPEndPoint).Port
                probe.Stop()
            End If
            m_Listener = New HttpListener
            m_Listener.Prefixes.Add($"http://127.0.0.1:{Port}/")
            m_Listener.Start()
            m_Thread = New Thread(AddressOf Serve) With {.IsBackground = True}
            m_Thread.Start()
        End Sub

        Public Sub [Stop]()
            If m_Listener Is Nothing Then Return
            m_Listener.Close()
            m_Thread.Join(2000)
            m_Listener = Nothing
        End Sub

        Private Sub Serve()
            While m_Listener IsNot Nothing AndAlso m_Listener.IsListening
                Dim ctx As HttpListenerContext
                Try
                    ctx = m_Listener.GetContext()
                Catch
                    Return
                End Try
                Dim body As String
                Using reader As New IO.StreamReader(ctx.Request.InputStream, Text.Encoding.UTF8)
                    body = reader.ReadToEnd()
                End Using
                Dim bytes = Text.Encoding.UTF8.GetBytes(Answer(body))
                ctx.Response.ContentType = "text/xml; charset=UTF-8"
                ctx.Response.ContentLength64 = bytes.Length
                ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
                ctx.Response.Close()
            End While
        End Sub

        ''' <summary>Reads one posted message, keeps it and returns the OTA reply.</summary>
        Public Function Answer(body As String) As String
            Dim doc As New XmlDocument
            Try
                doc.LoadXml(body)
            Catch ex As XmlException
                Return Reply("OTA_ErrorRS", "", "<Errors><Error Type=""12"" Code=""450"">Unable to process: " & Global.System.Security.SecurityElement.Escape(ex.Message) & "</Error></Errors>")
            End Try
            Dim bodyNode = doc.SelectSingleNode("//*[local-name()='Body']")
            Dim msg As XmlElement = If(bodyNode IsNot Nothing, bodyNode.SelectSingleNode("*"), doc.DocumentElement)
            If msg Is Nothing Then msg = doc.DocumentElement
            Dim hotelAttr = doc.SelectSingleNode("//@HotelCode")
            Dim user = doc.SelectSingleNode("//*[local-name()='Username']")?.InnerText
            Dim pass = doc.SelectSingleNode("//*[local-name()='Password']")?.InnerText
            Dim hotel = m_Hotels.FirstOrDefault(Function(h) h.Length >= 3 AndAlso (hotelAttr Is Nothing OrElse h(0) = hotelAttr.Value) AndAlso h(1) = user AndAlso h(2) = pass)
            Dim item As New ChannelMessage With {.Name = msg.LocalName, .Xml = doc, .Accepted = hotel IsNot Nothing,
                .HotelCode = If(hotelAttr IsNot Nothing, hotelAttr.Value, If(hotel IsNot Nothing, hotel(0), ""))}
            SyncLock m_Received
                m_Received.Add(item)
            End SyncLock
            Dim name = If(msg.LocalName.EndsWith("RQ"), msg.LocalName.Substring(0, msg.LocalName.Length - 2) & "RS", msg.LocalName)
            Return Reply(name, msg.GetAttribute("EchoToken"), If(item.Accepted, "<Success/>", "<Errors><Error Type=""4"" Code=""497"">Authorization error: unknown hotel, user name or password</Error></Errors>"))
        End Function

        Private Shared Function Reply(name As String, echoToken As String, content As String) As String
            Return "<?xml version=""1.0"" encoding=""UTF-8""?><soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body>" &
                $"<{name} xmlns=""http://www.opentravel.org/OTA/2003/05"" EchoToken=""{Global.System.Security.SecurityElement.Escape(echoToken)}"" TimeStamp=""{Now:yyyy-MM-ddTHH:mm:ss}"" Version=""1.0"">{content}</{name}></soap:Body></soap:Envelope>"
        End Function
    End Class
End Namespace
