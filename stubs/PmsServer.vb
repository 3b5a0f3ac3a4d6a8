' Stands in for the hotel's property-management system (PMS) as the module reaches it by socket: a TCP server on
' 127.0.0.1 that books, modifies and cancels reservations (message 004 007) and answers occupancy (002 026) from its
' own room counts and the reservations it holds. Each connection carries one message ending in Chr(20), answered
' once, then closed; text is Latin-1.
' Rooms file, one room type a line: RoomType|Group|Total|Closed, Closed being 0, 1 (every day) or yyyyMMdd days
' separated by commas.
Imports System.Globalization
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading

Namespace StandIns
    ''' <summary>A reservation as the PMS holds it: its number and the pairs of the last message accepted for it.</summary>
    Public Class PmsReservation
        Public Property Number As Integer
        Public Property Fields As Dictionary(Of String, String)

        Public Function Field(key As String) As String
            Dim value As String = Nothing
            Return If(Fields.TryGetValue(key, value), value, "")
        End Function

        Public ReadOnly Property Cancelled As Boolean
            Get
                Return Field("statusda") = "C"
            End Get
        End Property

        ''' <summary>cveestda1 without its leading "A".</summary>
        Public ReadOnly Property RoomType As String
            Get
                Dim v = Field("cveestda1")
                Return If(v.StartsWith("A"), v.Substring(1), v)
            End Get
        End Property

        Public ReadOnly Property Arrival As Date
            Get
                Return PmsServer.Day(Field("fhaentda"))
            End Get
        End Property

        Public ReadOnly Property Departure As Date
            Get
                Return PmsServer.Day(Field("fhasalda"))
            End Get
        End Property

        Public ReadOnly Property Rooms As Integer
            Get
                Dim n As Integer
                Return If(Integer.TryParse(Field("numcuada"), n) AndAlso n > 0, n, 1)
            End Get
        End Property
    End Class

    Public Class PmsServer
        Public Const Ok As Integer = 0, BadChecksum As Integer = -10, NotFound As Integer = -20, BadRequest As Integer = -30
        Private Const Accents As String = "ÑñÁÉÍÓÚáéíóúÄÖÜäöüß"
        Private Shared ReadOnly Escapes As String() = "N n A E I O U a e i o u :A :O :U :a :o :u :B".Split(" "c)
        Private Shared ReadOnly Wire As Encoding = Encoding.GetEncoding(28591)

        Private ReadOnly m_Rooms As New List(Of String())
        Private ReadOnly m_Reservations As New List(Of PmsReservation)
        Private m_Listener As TcpListener
        Private m_Thread As Thread

        ''' <summary>Port 0 picks a free one when started.</summary>
        Public Sub New(roomsFile As String, Optional port As Integer = 0)
            For Each line In IO.File.ReadAllLines(roomsFile)
                If line.Trim <> "" Then m_Rooms.Add(line.Split("|"c).Select(Function(x) x.Trim).ToArray)
            Next
            Me.Port = port
        End Sub

        Public Property Port As Integer

        Public ReadOnly Property Reservations As List(Of PmsReservation)
            Get
                SyncLock m_Reservations
                    Return m_Reservations.ToList
                End SyncLock
            End Get
        End Property

        Public Sub Start()
            m_Listener = New TcpListener(IPAddress.Loopback, Port)
            m_Listener.Start()
            Port = CType(m_Listener.LocalEndpoint, IPEndPoint).Port
            m_Thread = New Thread(AddressOf Serve) With {.IsBackground = True}
            m_Thread.Start()
        End Sub

        Public Sub [Stop]()
            If m_Listener Is Nothing Then Return
            m_Listener.Stop()
            m_Thread.Join(2000)
            m_Listener = Nothing
        End Sub

        Private Sub Serve()
            Dim listener = m_Listener
            Do
                Dim client As TcpClient
                Try
                    client = listener.AcceptTcpClient()
                Catch
                    Return
                End Try
                ThreadPool.QueueUserWorkItem(Sub() Talk(client))
            Loop
        End Sub

        Private Sub Talk(client As TcpClient)
            Using client
                Try
                    Dim stream = client.GetStream()
                    stream.ReadTimeout = 10000
                    Dim request As New StringBuilder
                    Dim buffer(4095) As Byte
                    Do
                        Dim n = stream.Read(buffer, 0, buffer.Length)
                        If n = 0 Then Exit Do
                        request.Append(Wire.GetString(buffer, 0, n))
                    Loop Until request.ToString.Contains(Chr(20))
                    Dim bytes = Wire.GetBytes(Answer(request.ToString))
                    stream.Write(bytes, 0, bytes.Length)
                Catch ex As Exception
                    Console.Error.WriteLine("PmsServer: " & ex.Message)
                End Try
            End Using
        End Sub

        ''' <summary>Answers one message as it comes off the wire.</summary>
        Public Function Answer(message As String) As String
            message = message.TrimStart()
            If message.StartsWith("002 026 ") Then Return Occupancy(message)
            If message.StartsWith("004 007 ") Then Return Reserve(Unescape(message))
            Return Reply(BadRequest, 0)
        End Function

        Private Shared Function Reply(code As Integer, number As Integer) As String
            Return String.Format("004 107  {0,5} {1,9}{2}", code, number, Chr(20))
        End Function

        Private Shared Function Unescape(text As String) As String
            Return Regex.Replace(text, "#(:?[A-Za-z])#", Function(m)
                                                           Dim i = Array.IndexOf(Escapes, m.Groups(1).Value)
                                                           Return If(i < 0, m.Value, Accents(i).ToString)
                                                       End Function)
        End Function

        Friend Shared Function Day(yyyyMMdd As String) As Date
            Return Date.ParseExact(yyyyMMdd, "yyyyMMdd", CultureInfo.InvariantCulture)
        End Function

        ''' <summary>004 007 checksum(10) body Chr(20): the checksum is the sum of Asc over the body.</summary>
        Private Function Reserve(message As String) As String
            Dim m = Regex.Match(message, "^004 007 (\d{10}) (.*) " & Chr(20), RegexOptions.Singleline)
            If Not m.Success Then Return Reply(BadRequest, 0)
            Dim body = m.Groups(2).Value
            If body.Sum(Function(c) CLng(Asc(c))) <> CLng(m.Groups(1).Value) Then Return Reply(BadChecksum, 0)
            Dim fields As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each pair In body.Split(Chr(17))
                Dim eq = pair.IndexOf("="c)
                If eq > 0 Then fields(pair.Substring(0, eq)) = pair.Substring(eq + 1)
            Next
            Dim res As New PmsReservation With {.Fields = fields}
            Dim number As Integer
            If Not Integer.TryParse(res.Field("numresda"), number) OrElse Not {"R", "C"}.Contains(res.Field("statusda")) Then Return Reply(BadRequest, 0)
            Try
                If res.Departure <= res.Arrival Then Return Reply(BadRequest, 0)
            Catch ex As FormatException
                Return Reply(BadRequest, 0)
            End Try
            SyncLock m_Reservations
                If number = 0 AndAlso Not res.Cancelled Then
                    res.Number = If(m_Reservations.Count = 0, 1, m_Reservations.Max(Function(r) r.Number) + 1)
                    m_Reservations.Add(res)
                Else
                    Dim known = m_Reservations.FirstOrDefault(Function(r) r.Number = number AndAlso number > 0)
                    If known Is Nothing Then Return Reply(NotFound, 0)
                    known.Fields = fields
                    res = known
                End If
            End SyncLock
            Return Reply(Ok, res.Number)
        End Function

        ''' <summary>002 026 from to 1 PGRL: one record a day from "from" up to the day before "to", a room type each.</summary>
        Private Function Occupancy(message As String) As String
            Dim parts = message.Replace(Chr(20), "").Split(" "c)
            Dim from As Date, upTo As Date
            Try
                from = Day(parts(2))
                upTo = Day(parts(3))
            Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is IndexOutOfRangeException
                Return "002 126 ERROR" & Chr(20)
            End Try
            Dim held = Reservations.Where(Function(r) Not r.Cancelled).ToList
            Dim text As New StringBuilder("002 126 FECHA|HAB|GPO|TOT|INI|ENT|SAL|CIE|DIS|OCU|BLO")
            Dim d = from
            While d < upTo
                For Each room In m_Rooms
                    Dim mine = held.Where(Function(r) r.RoomType = room(0)).ToList
                    Dim inic = mine.Where(Function(r) r.Arrival < d AndAlso r.Departure >= d).Sum(Function(r) r.Rooms)
                    Dim entr = mine.Where(Function(r) r.Arrival = d).Sum(Function(r) r.Rooms)
                    Dim sali = mine.Where(Function(r) r.Departure = d).Sum(Function(r) r.Rooms)
                    Dim ocup = inic + entr - sali
                    Dim closed = room.Length > 3 AndAlso (room(3) = "1" OrElse room(3).Split(","c).Contains(d.ToString("yyyyMMdd")))
                    text.AppendFormat("#{0:yyyyMMdd}|{1}|{2}|{3}|{4}|{5}|{6}|{7}|{8}|{9}|0", d, room(0), room(1), room(2), inic, entr, sali, If(closed, 1, 0), CInt(room(2)) - ocup, ocup)
                Next
                d = d.AddDays(1)
            End While
            Return text.Append(Chr(20)).ToString
        End Function
    End Class
End Namespace
