Imports System.IO
Imports System.Xml
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore.DataLayer
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore.EntityObjects
Imports StandIns

''' <summary>HTNG messages built by the module from its templates and posted to the channel-manager stand-in.</summary>
<Collection("db")>
Public Class ChannelTests
    Implements IDisposable
    ''' <summary>
    ''' The second credential for 1001 holds an accent and markup characters; the markup test
    ''' expects messages under it to be Accepted, so the password has to arrive as written.
    ''' </summary>
    Private ReadOnly Server As New ChannelServer({"1001|demo|demo", "1001|demo|año&<1>"})
    ''' <summary>
    ''' Ten days ahead, so every generated date is in the future.
    ''' </summary>
    Private ReadOnly Day0 As Date = Today.AddDays(10)
    ''' <summary>
    ''' Port 0 lets the system pick a free port; the real one can be read from LocalEndpoint only
    ''' after Start.
    ''' </summary>
    Private ReadOnly Pms As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)

    ''' <summary>
    ''' Pms must be started before SaveHotel, which stores its port in the hotel record;
    ''' AnswerOccupancy then serves requests in the background for the whole test.
    ''' </summary>
    Public Sub New()
        TestDb.Fresh()
        Server.Start()
        Pms.Start()
        ' Runs on the thread pool and ends when Dispose stops the listener.
        Task.Run(AddressOf AnswerOccupancy)
        Global.LORVAVEX.MINETRA.Satelites.eRevMaxCore.My.MySettings.Default.HTNGEndpoint = Server.Url
        SaveHotel("demo")
        Dim types As New CLS_InvTypeCodeTCDAL
        ' DBL's front code is D2: restrictions are saved with D2 and must go out as DBL.
        types.Insert(New CLS_InvTypeCodeTCINFO With {.HotelCode = "1001", .Clave = "DBL", .ClaveFront = "D2", .Descripcion = "Doble", .Total = 10})
    End Sub

    ''' <summary>
    ''' Stopping the listener makes the pending AcceptTcpClient throw, which ends AnswerOccupancy's
    ''' loop.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Server.Stop()
        Pms.Stop()
    End Sub

    ''' <summary>The PMS's occupancy reply (002 126) for every day asked: DBL with 10 rooms, 8 free, 2 occupied, 2 blocked.</summary>
    Private Sub AnswerOccupancy()
        ' Any exception, including the one from Stop or from a request that cannot be parsed,
        ' leaves the loop for good, so later requests get no answer.
        Try
            Do
                Using c = Pms.AcceptTcpClient(), s = c.GetStream()
                    Dim req = "", b(255) As Byte, n As Integer
                    ' Reads until the Chr(20) terminator or until the client closes, since a
                    ' request may arrive in several pieces.
                    Do
                        n = s.Read(b, 0, b.Length)
                        req &= Text.Encoding.ASCII.GetString(b, 0, n)
                    Loop Until n = 0 OrElse req.Contains(Chr(20))
                    ' The third and fourth space-separated fields are the first day and the day
                    ' after the last; for 20240301 and 20240303 the reply has rows for 1 and 2
                    ' March only.
                    Dim p = req.Split(" "c), first = Date.ParseExact(p(2), "yyyyMMdd", Nothing)
                    Dim days = Enumerable.Range(0, (Date.ParseExact(p(3), "yyyyMMdd", Nothing) - first).Days).Select(Function(i) first.AddDays(i).ToString("yyyyMMdd") & "|DBL|DBL|10|0|0|0|0|8|2|2")
                    ' Header and day rows are joined with #, ending in Chr(20), the mark where
                    ' SimpleMessage stops reading.
                    Dim reply = Text.Encoding.ASCII.GetBytes(String.Join("#", {"002 126 FECHA|HAB|GPO|TOT|INI|ENT|SAL|CIE|DIS|OCU|BLO"}.Concat(days)) & Chr(20))
                    s.Write(reply, 0, reply.Length)
                End Using
            Loop
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Reuses the stored 1001 row so only its password, default codes and first server change; that
    ''' server is the Pms listener with a 5 second timeout.
    ''' </summary>
    Private Sub SaveHotel(password As String)
        Dim bal As New CLS_HotelTCBAL
        Dim h = bal.GetEntityObject(New CLS_HotelTCInfo With {.HotelCode = "1001"})
        h.HotelCode = "1001" : h.UserName = "demo" : h.Password = password : h.DefaultRoom = "DBL" : h.DefaultRatePlan = "BAR"
        h.HostServer1 = "127.0.0.1" : h.PortServer1 = CType(Pms.LocalEndpoint, Net.IPEndPoint).Port.ToString : h.TimeOutServer1 = "5"
        bal.Save(h)
    End Sub

    ''' <summary>
    ''' Both assertions apply to every message a test reads this way, so each call also checks the
    ''' credentials were accepted.
    ''' </summary>
    Private Function Last() As ChannelMessage
        Dim m = Server.Received.Last
        Assert.Equal("1001", m.HotelCode)
        Assert.True(m.Accepted)
        Return m
    End Function

    Private Shared Function Nodes(m As ChannelMessage, name As String) As List(Of XmlElement)
        ' local-name() ignores namespaces, so elements match by name whatever namespace the
        ' message uses.
        Return m.Xml.SelectNodes($"//*[local-name()='{name}']").Cast(Of XmlElement).ToList
    End Function

    Private Shared Function Attrs(e As XmlElement, ParamArray names() As String) As String
        ' A missing attribute gives an empty string, leaving an empty slot rather than failing.
        Return String.Join(",", names.Select(Function(n) e.GetAttribute(n)))
    End Function

    Private Function D(days As Integer) As String
        Return Day0.AddDays(days).ToString("yyyy-MM-dd")
    End Function

    ''' <summary>Sends one pending availability request over days D(0)..D(days-1); returns "Start,End,InvTypeCode:Count" per Inventory.</summary>
    Private Function Inventory(estatus As Double, count4 As String, days As Integer, Optional multiId As Double = 0, Optional room As String = "DBL") As String()
        ' Endd is D(days - 1), so days = 3 covers D(0) to D(2) inclusive.
        Dim bal As New CLS_InventarioTCBAL
        bal.Save(New CLS_InventarioTCINFO With {.HotelCode = "1001", .UniqueID = "U1", .InvTypeCode = room, .Start = D(0), .Endd = D(days - 1), .Count4 = count4, .Estatus = estatus, .MultiId = multiId})
        Assert.Contains("<Success/>", bal.ResponseInterfase(bal.GetInventarioPendiente("1001").Single, False))
        Assert.Empty(bal.GetInventarioPendiente("1001"))
        Dim msg = Last()
        Assert.Equal("OTA_HotelInvCountNotifRQ", msg.Name)
        ' Each Inventory element becomes "Start,End,InvTypeCode:Count", one per day.
        Return Nodes(msg, "Inventory").Select(Function(e) Attrs(e.SelectSingleNode("*[local-name()='StatusApplicationControl']"), "Start", "End", "InvTypeCode") & ":" & e.SelectSingleNode(".//*[local-name()='InvCount']").Attributes("Count").Value).ToArray
    End Function

    <Fact>
    Public Sub Inventory_OneCountADayEveryMultiIdThByPercentAndUnknownRoomTypeAsDefault()
        ' XXX is no room type, so counts go out under the default DBL; with MultiId 2 the 25
        ' adjustment applies on days 0 and 2 (6) while day 1 keeps the PMS's 8 free rooms.
        Assert.Equal({$"{D(0)},{D(0)},DBL:6", $"{D(1)},{D(1)},DBL:8", $"{D(2)},{D(2)},DBL:6"}, Inventory(1, "25", 3, 2, "XXX"))
    End Sub

    <Theory, InlineData(2, "5", 7), InlineData(3, "50", 6), InlineData(4, "5", 5), InlineData(7, "5", 0)>
    Public Sub Inventory_CountFollowsTheEstatusRule(estatus As Double, count4 As String, expected As Integer)
        ' With the PMS reporting 8 free DBL rooms, Estatus 2 with 5 is expected to give 7, 3 with
        ' 50 gives 6, 4 with 5 gives 5, and 7 gives 0.
        Assert.Equal({$"{D(0)},{D(0)},DBL:{expected}"}, Inventory(estatus, count4, 1))
    End Sub

    Private Function Restriction(Optional kind As String = "Master", Optional sync As Double = 0, Optional syncStart As Date = Nothing, Optional syncEndd As Date = Nothing) As CLS_RestrictionTCINFO
        ' Saved under the front code D2 over ten days from Day0, with Tuesday and Saturday off.
        Dim r As New CLS_RestrictionTCINFO With {.HotelCode = "1001", .MessageContentCode = "1", .Start = Day0, .Endd = Day0.AddDays(9), .InvTypeCode = "D2",
            .Mon = "True", .Tue = "False", .Weds = "True", .Thur = "True", .Fri = "True", .Sat = "False", .Sun = "True", .Restriction = kind, .Status = "Close",
            .Estatus = 1, .Sync = sync, .SyncStart = syncStart, .SyncEndd = syncEndd}
        Dim bal As New CLS_RestrictionTCBAL
        r.Id = bal.Save(r)
        bal.ResponseInterfase(bal.GetRestrictionPendiente("1001").Single, False)
        ' Estatus drops to 0 whether or not anything was posted; the out-of-range sync case relies
        ' on this.
        Assert.Equal(0, bal.GetEntityObject(r.Id).Estatus)
        Return r
    End Function

    <Fact>
    Public Sub Restriction_SentWithItsRangeDaysAndMappedRoomType()
        Restriction()
        Dim msg = Last()
        Assert.Equal("OTA_HotelAvailNotifRQ", msg.Name)
        Dim ctl = Nodes(msg, "StatusApplicationControl").Single
        ' D2 goes out as DBL, and "True"/"False" days go out as 1/0.
        Assert.Equal($"{D(0)},{D(9)},DBL,1,0,1,1,1,0,1", Attrs(ctl, "Start", "End", "InvTypeCode", "Mon", "Tue", "Weds", "Thur", "Fri", "Sat", "Sun"))
        Assert.Equal("Close,Master", Attrs(Nodes(msg, "RestrictionStatus").Single, "Status", "Restriction"))
    End Sub

    <Fact>
    Public Sub Restriction_BoxedGoesAsDepartureAndArrivalWithTheirOwnIds()
        Restriction("Boxed")
        Dim msg = Last()
        Assert.Equal({"Departure", "Arrival"}, Nodes(msg, "RestrictionStatus").Select(Function(e) e.GetAttribute("Restriction")))
        Assert.Equal(2, Nodes(msg, "UniqueID").Select(Function(e) e.GetAttribute("ID")).Distinct.Count)
    End Sub

    <Fact>
    Public Sub Restriction_SyncSendsOnlyTheOverlapAndNothingOutsideIt()
        ' Record D(0)..D(9) overlapped with sync D(-5)..D(4) gives D(0)..D(4).
        Dim r = Restriction(sync:=1, syncStart:=Day0.AddDays(-5), syncEndd:=Day0.AddDays(4))
        Dim ctl = Nodes(Last(), "StatusApplicationControl").Single
        Assert.Equal($"{D(0)},{D(4)}", Attrs(ctl, "Start", "End"))
        ' The Sync flag is reset once handled.
        Assert.Equal(0, New CLS_RestrictionTCBAL().GetEntityObject(r.Id).Sync)
        Restriction(sync:=1, syncStart:=Day0.AddDays(20), syncEndd:=Day0.AddDays(30))
        ' A sync window of D(20)..D(30) misses the record entirely, so nothing more is posted and
        ' the helper still finds Estatus 0.
        Assert.Single(Server.Received)
    End Sub

    <Fact>
    Public Sub LOS_SentWithRatePlanRoomTypeAndLength()
        Dim bal As New CLS_LOSTCBAL
        ' TimeUnit Week is expected to go out as Day with Time kept at 2, and ArrivalDateBased as
        ' lowercase true.
        Dim los As New CLS_LOSTCINFO With {.HotelCode = "1001", .MessageContentCode = "3", .Start = Day0, .Endd = Day0.AddDays(3), .RatePlanCode = "BAR", .InvTypeCode = "DBL",
            .Mon = "True", .Tue = "True", .Weds = "False", .Thur = "True", .Fri = "True", .Sat = "True", .Sun = "False", .ArrivalDateBased = "True",
            .MinMaxMessageType = "SetMinLOS", .Time = "2", .TimeUnit = "Week", .Estatus = 1}
        bal.Save(los)
        Assert.Contains("<Success/>", bal.ResponseInterfase(bal.GetLOSPendiente("1001").Single, False))
        Dim msg = Last()
        Assert.Equal($"{D(0)},{D(3)},BAR,DBL,1,1,0,1,1,1,0", Attrs(Nodes(msg, "StatusApplicationControl").Single, "Start", "End", "RatePlanCode", "InvTypeCode", "Mon", "Tue", "Weds", "Thur", "Fri", "Sat", "Sun"))
        Assert.Equal("true", Nodes(msg, "LengthsOfStay").Single.GetAttribute("ArrivalDateBased"))
        Assert.Equal("SetMinLOS,2,Day", Attrs(Nodes(msg, "LengthOfStay").Single, "MinMaxMessageType", "Time", "TimeUnit"))
        Assert.Empty(bal.GetLOSPendiente("1001"))
    End Sub

    ''' <summary>A plan whose rates are kept under its rate list (by default its own code).</summary>
    Private Function RatePlan(code As String, Optional notif As String = "Overlay", Optional rateList As String = Nothing) As CLS_RatePlanTCINFO
        Dim rates As New CLS_RateTCBAL, bases As New CLS_RateBaseTCDAL, adic As New CLS_RateAdicTCDAL
        rateList = If(rateList, code)
        Dim rateId = rates.Save(New CLS_RateTCINFO With {.RatePlanCode = rateList, .InvTypeCode = "DBL", .Start = Day0, .Endd = Day0.AddDays(5), .CurrencyCode = "USD", .UnitMultiplier = "1", .RateTimeUnit = "Day",
            .Mon = "True", .Tue = "True", .Weds = "True", .Thur = "True", .Fri = "True", .Sat = "True", .Sun = "True"})
        bases.Insert(New CLS_RateBaseTCINFO With {.RateId = rateId, .AgeQualifyingCode = "10", .NumberOfGuests = "1", .AmountBeforeTax = "100"})
        bases.Insert(New CLS_RateBaseTCINFO With {.RateId = rateId, .AgeQualifyingCode = "10", .NumberOfGuests = "2", .AmountBeforeTax = "120"})
        adic.Insert(New CLS_RateAdicTCINFO With {.RateId = rateId, .AgeQualifyingCode = "8", .Amount = "15"})
        ' Estatus 0 keeps the plan off the pending list until SendRatePlan or a test sets it to 1.
        Dim plan As New CLS_RatePlanTCINFO With {.HotelCode = "1001", .RatePlanCode = code, .RateList = rateList, .RatePlanNotifType = notif, .RatePlanCategory = "BAR", .RatePlanStatusType = "Active",
            .Start = Day0, .Endd = Day0.AddDays(30), .CurrencyCode = "USD", .IsCommissionable = "True", .IsPercent = "True", .Amount = "10", .RestrictedDisplayIndicator = "False",
            .DescriptionSText = "Best rate", .DescriptionLText = "Best available rate", .MessageContentCode = "8", .Estatus = 0}
        plan.Id = New CLS_RatePlanTCBAL().Save(plan)
        Return plan
    End Function

    <Fact>
    Public Sub RatePlan_CheckedQueuedAndSentWithRatesBasesAndAdditionalAmounts()
        Dim bal As New CLS_RatePlanTCBAL
        Dim plan = RatePlan("WEB", rateList:="BAR")
        ' SendRatePlan takes the Id as text and puts the plan back on the pending list with
        ' Estatus 1.
        bal.SendRatePlan(plan.Id.ToString)
        plan = bal.GetRatePlanPendiente("1001").Single
        Assert.Equal(1, plan.Estatus)
        bal.ResponseInterfase(plan, False)
        Dim msg = Last()
        Assert.Equal("OTA_HotelRatePlanNotifRQ", msg.Name)
        ' IsCommissionable "True" goes out as 1, and Amount 10 with IsPercent becomes the
        ' Commission Percent.
        Assert.Equal("Overlay,WEB,1", Attrs(Nodes(msg, "RatePlan").Single, "RatePlanNotifType", "RatePlanCode", "IsCommissionable"))
        Assert.Equal("10", Nodes(msg, "Commission").Single.GetAttribute("Percent"))
        ' WEB's rate is found through its RateList BAR, not through its own code.
        Assert.Equal($"DBL,{D(0)},{D(5)},USD,1", Attrs(Nodes(msg, "Rate").Single, "InvTypeCode", "Start", "End", "CurrencyCode", "Mon"))
        Assert.Equal({"1:100", "2:120"}, Nodes(msg, "BaseByGuestAmt").Select(Function(e) Attrs(e, "NumberOfGuests", "AmountBeforeTax").Replace(",", ":")))
        Assert.Equal("8,15", Attrs(Nodes(msg, "AdditionalGuestAmount").Single, "AgeQualifyingCode", "Amount"))
        Assert.Empty(bal.GetRatePlanPendiente("1001"))
    End Sub

    <Fact>
    Public Sub RatePlan_WrongCredentialsGiveEstatus2AndTheRetryGoesAsOverlay()
        ' A password the server does not accept.
        SaveHotel("wrong")
        Dim bal As New CLS_RatePlanTCBAL
        Dim plan = RatePlan("PROMO", "New")
        plan.Estatus = 1
        ' Rejection comes back as an Errors response rather than an exception, and the plan is
        ' stored with Estatus 2.
        Assert.Contains("<Errors>", bal.ResponseInterfase(plan, False))
        Assert.False(Server.Received.Last.Accepted)
        plan = bal.GetEntityObject(plan.Id)
        Assert.Equal(2, plan.Estatus)
        ' The retry still runs with the wrong password, goes out as Overlay though the plan says
        ' New, and leaves Estatus 0.
        bal.ResponseInterfase(plan, False)
        Assert.Equal("Overlay", Nodes(Server.Received.Last, "RatePlan").Single.GetAttribute("RatePlanNotifType"))
        Assert.Equal(0, bal.GetEntityObject(plan.Id).Estatus)
    End Sub

    Private Function LosRecord() As CLS_LOSTCINFO
        Return New CLS_LOSTCINFO With {.HotelCode = "1001", .MessageContentCode = "6", .Start = Day0, .Endd = Day0, .Mon = "True", .Tue = "True", .Weds = "True", .Thur = "True",
            .Fri = "True", .Sat = "True", .Sun = "True", .ArrivalDateBased = "False", .MinMaxMessageType = "SetMinLOS", .Time = "2", .Estatus = 1}
    End Function

    <Fact>
    Public Sub MarkupAndAccentsInTheValues_ArriveAsWrittenInEveryMessage()
        ' From here every message carries the accented password; each Last() call asserts it was
        ' accepted.
        SaveHotel("año&<1>")
        Restriction()
        Inventory(4, "5", 1)
        Dim los As New CLS_LOSTCBAL
        los.Save(LosRecord())
        los.ResponseInterfase(los.GetLOSPendiente("1001").Single, False)
        Last()
        Dim plan = RatePlan("BAR")
        plan.DescriptionSText = "Tarifa única & <desayuno>"
        Call New CLS_RatePlanTCBAL().ResponseInterfase(plan, False)
        ' InnerText decodes the escaping, so matching the original text shows the ampersand and
        ' angle brackets were escaped once rather than dropped or doubled.
        Assert.Equal("Tarifa única & <desayuno>", Nodes(Last(), "Text").First.InnerText)
        Dim hotel = New CLS_HotelTCBAL().GetEntityObject(New CLS_HotelTCInfo With {.HotelCode = "1001"})
        Call New CLS_ReservacionesTCBAL().ResponseInterfaseBackEnd(True, True, hotel, Reservation(), False)
        Assert.Equal("año&<1>", Nodes(Last(), "Password").Single.InnerText)
        ' Restriction, inventory, LOS, rate plan and reservation: five accepted posts.
        Assert.Equal(5, Server.Received.Where(Function(m) m.Accepted).Count)
    End Sub

    <Fact>
    Public Sub ChannelDown_RestrictionLOSRatePlanAndInventoryStayPending()
        ' With the channel server stopped, the three kinds that throw and the inventory that
        ' returns "" must all stay pending.
        Server.Stop()
        Dim rest As New CLS_RestrictionTCBAL, los As New CLS_LOSTCBAL, plans As New CLS_RatePlanTCBAL, inv As New CLS_InventarioTCBAL
        rest.Save(New CLS_RestrictionTCINFO With {.HotelCode = "1001", .MessageContentCode = "6", .Start = Day0, .Endd = Day0, .Mon = "True", .Tue = "True", .Weds = "True", .Thur = "True",
            .Fri = "True", .Sat = "True", .Sun = "True", .Restriction = "Master", .Status = "Close", .Estatus = 1})
        los.Save(LosRecord())
        Dim plan = RatePlan("BAR")
        plan.Estatus = 1
        plans.Save(plan)
        inv.Save(New CLS_InventarioTCINFO With {.HotelCode = "1001", .UniqueID = "U1", .InvTypeCode = "DBL", .Start = D(0), .Endd = D(0), .Count4 = "5", .Estatus = 4})
        Assert.ThrowsAny(Of Exception)(Function() rest.ResponseInterfase(rest.GetRestrictionPendiente("1001").Single, False))
        Assert.ThrowsAny(Of Exception)(Function() los.ResponseInterfase(los.GetLOSPendiente("1001").Single, False))
        Assert.ThrowsAny(Of Exception)(Function() plans.ResponseInterfase(plans.GetRatePlanPendiente("1001").Single, False))
        ' Inventory reports the failure as an empty response instead of throwing.
        Assert.Equal("", inv.ResponseInterfase(inv.GetInventarioPendiente("1001").Single, False))
        Assert.Equal({1, 1, 1, 1}, {rest.GetRestrictionPendiente("1001").Count, los.GetLOSPendiente("1001").Count, plans.GetRatePlanPendiente("1001").Count, inv.GetInventarioPendiente("1001").Count})
    End Sub

    Private Shared Function Reservation() As CLS_ReservacionesTCINFO
        ' KING is not a room type of hotel 1001 in this class, which only inserts DBL.
        Return New CLS_ReservacionesTCINFO With {.HotelCode = "1001", .MessageId = "77", .EchoToken = "ECHO-5", .UniqueID = "TC123", .IdPMS = 4567, .RoomTypeCode = "KING", .RatePlanCode = "NONE", .Estatus = 1}
    End Function

    <Fact>
    Public Sub Reservation_AcknowledgementFileCarriesWarnings402And436()
        ' Clears earlier acknowledgement files so Single finds only the one this call writes; Temp
        ' is relative to the working directory.
        Dim old = If(Directory.Exists("Temp"), Directory.GetFiles("Temp", "Resrva_*"), {})
        For Each f In old : File.Delete(f) : Next
        ' This overload writes the acknowledgement to a file and returns "Ok" without posting
        ' anything.
        Assert.Equal("Ok", New CLS_ReservacionesTCBAL().ResponseInterfase(Reservation()))
        Dim doc As New XmlDocument
        doc.Load(Directory.GetFiles("Temp", "Resrva_*").Single)
        Dim m As New ChannelMessage With {.Xml = doc}
        Assert.Equal("ECHO-5,Committed", Attrs(Nodes(m, "OTA_HotelResNotifRS").Single, "EchoToken", "ResResponseType"))
        Assert.Equal({"402", "436"}, Nodes(m, "Warning").Select(Function(e) e.GetAttribute("Code")))
        ' HotelReservationID carries the front number IdPMS 4567 as ResID_Value with type 14.
        Assert.Equal("14,4567", Attrs(Nodes(m, "HotelReservationID").Single, "ResID_Type", "ResID_Value"))
        Assert.Empty(Server.Received)
    End Sub

    <Fact>
    Public Sub Reservation_BackEndAcknowledgementIsPostedWithASecondsTimeStamp()
        Dim hotel = New CLS_HotelTCBAL().GetEntityObject(New CLS_HotelTCInfo With {.HotelCode = "1001"})
        Dim res = Reservation()
        ' Estatus 3 makes the acknowledgement a Cancelled response.
        res.Estatus = 3
        Assert.Contains("EchoToken=""ECHO-5""", New CLS_ReservacionesTCBAL().ResponseInterfaseBackEnd(True, False, hotel, res, False))
        Dim msg = Last()
        Dim rs = Nodes(msg, "OTA_HotelResNotifRS").Single
        Assert.Equal("Cancelled", rs.GetAttribute("ResResponseType"))
        ' Whole seconds only, with no fraction and no time zone.
        Assert.Matches("^\d{4}-\d\d-\d\dT\d\d:\d\d:\d\d$", rs.GetAttribute("TimeStamp"))
        ' Only 436 here, where the file acknowledgement for the same record also carried 402.
        Assert.Equal({"436"}, Nodes(msg, "Warning").Select(Function(e) e.GetAttribute("Code")))
        ' UniqueID carries the channel's TC123 with type 15.
        Assert.Equal("15,TC123", Attrs(Nodes(msg, "UniqueID").Single, "Type", "ID"))
    End Sub
End Class
