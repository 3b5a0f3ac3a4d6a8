Imports System.IO
Imports System.Reflection
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore.DataLayer
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore.EntityObjects
Imports StandIns

''' <summary>The PMS by socket, against the stand-in PMS on a free loopback port: reservations, occupancy, restrictions.</summary>
<Collection("db")>
Public Class PmsTests
    Implements IDisposable
    ''' <summary>
    ''' All rooms, the rate plan and the reservations in these tests belong to this hotel code.
    ''' </summary>
    Private Const Hotel As String = "1001"
    Private ReadOnly Folder As String
    Private Pms As PmsServer

    Public Sub New()
        ' Fresh returns the folder holding the test database, and the room file is written there
        ' too.
        Folder = TestDb.Fresh()
        Dim inv As New CLS_InvTypeCodeTCDAL
        ' Two room types are seeded: local DBL maps to PMS code D2 with 10 rooms, and KING maps to
        ' K1 with 8.
        inv.Insert(New CLS_InvTypeCodeTCINFO With {.HotelCode = Hotel, .Clave = "DBL", .ClaveFront = "D2", .Total = 10})
        inv.Insert(New CLS_InvTypeCodeTCINFO With {.HotelCode = Hotel, .Clave = "KING", .ClaveFront = "K1", .Total = 8})
        Call New CLS_RatePlanTCBAL().Save(New CLS_RatePlanTCINFO With {.HotelCode = Hotel, .RatePlanCode = "BAR", .CveCia = "C7"})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Pms is set only when StartPms runs, so tests that never start it leave it Nothing.
        Pms?.Stop()
    End Sub

    ''' <summary>Starts the PMS with these room lines and points the hotel at it.</summary>
    Private Sub StartPms(ParamArray rooms() As String)
        ' Each argument becomes one line of the file the server reads. The restriction test puts
        ' comma-separated dates in the last field.
        Dim file = Path.Combine(Folder, "pms-rooms.txt")
        IO.File.WriteAllLines(file, rooms)
        Pms = New PmsServer(file)
        Pms.Start()
        ' The hotel record is pointed at whatever port the server picked, so the module reaches it
        ' over loopback.
        SaveHotel(Pms.Port)
    End Sub

    Private Sub SaveHotel(port As Integer)
        Dim bal As New CLS_HotelTCBAL
        ' GetEntityObject receives a template holding only the hotel code. The code is set again
        ' on the result before saving.
        Dim h = bal.GetEntityObject(New CLS_HotelTCInfo With {.HotelCode = Hotel})
        h.HotelCode = Hotel : h.HostServer1 = "127.0.0.1" : h.PortServer1 = port.ToString : h.TimeOutServer1 = "5"
        h.DefaultRoom = "DBL" : h.DefaultRatePlan = "BAR" : h.UserName = "demo" : h.Password = "demo"
        bal.Save(h)
    End Sub

    ''' <summary>
    ''' Every booking uses the BAR plan and fixed guest data. In these tests Estatus 1 is new, 2 a
    ''' change and 3 a cancellation; a processed row returns to 0.
    ''' </summary>
    Private Shared Function Booking(resId As String, room As String, start As String, endd As String, Optional units As String = "1", Optional surname As String = "Pérez") As CLS_ReservacionesTCINFO
        Return New CLS_ReservacionesTCINFO With {.HotelCode = Hotel, .UniqueID = "U" & resId, .ResID_Value = resId, .RoomTypeCode = room, .RatePlanCode = "BAR",
            .Start = start, .Endd = endd, .NumberOfUnits = units, .Count = "2", .Count2 = "0", .AmountAfterTax = "300", .Surname = surname, .GivenName = "Ana",
            .CityName = "Cancún", .AddressLine = "", .CountryName = "MX", .StateProv = "", .Comments = "", .SpecialRq = "", .CardNumber = "", .Estatus = 1}
    End Function

    ''' <summary>One pass of the socket-mode reservation loop, as CLS_ProcessBAL.Process runs it.</summary>
    Private Shared Sub ReservationPass()
        ' ProcessReservaciones is not public, so reflection calls it on a new instance set to this
        ' hotel. Each call is one pass that returns.
        GetType(CLS_ProcessBAL).GetMethod("ProcessReservaciones", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(New CLS_ProcessBAL With {.HotelCode = Hotel}, Nothing)
    End Sub

    <Fact>
    Public Sub Reservation_NewModifiedAndCancelledComeBackWithThePmsNumber()
        StartPms("D2|DBL|10|0", "K1|KING|8|0")
        Dim bal As New CLS_ReservacionesTCBAL
        ' SUITE has no room mapping. It must reach the PMS as D2 and inventory as DBL, the hotel's
        ' default room, while the reservation row keeps SUITE.
        Dim id = bal.Save(Booking("R1", "SUITE", "2024-03-03", "2024-03-05"))
        ReservationPass()
        Dim res = bal.GetEntityObject(id)
        Dim held = Pms.Reservations.Single
        Assert.Equal(0, res.Estatus)
        Assert.Equal(held.Number, CInt(res.IdPMS))
        Assert.Equal("SUITE", res.RoomTypeCode)
        Assert.Equal("D2", held.RoomType)
        ' The guest name must reach the PMS upper-cased as SURNAME//GIVEN.
        Assert.Equal("PÉREZ//ANA", held.Field("nombreda"))
        ' Each processed booking also writes an inventory row keyed by its UniqueID, "U" plus the
        ' ResID, with Estatus 1.
        Dim stay = New CLS_InventarioTCBAL().GetLastEntity("UR1")
        Assert.Equal({"2024-03-03", "2024-03-05", "DBL", "1"}, {stay.Start, stay.Endd, stay.InvTypeCode, stay.Estatus.ToString})
        ' The newest Resrva_ file under Temp is this pass's acknowledgement. It must carry the PMS
        ' number as ResID_Value and a Committed response.
        Dim ack = File.ReadAllText(Directory.GetFiles("Temp", "Resrva_*.txt").OrderBy(Function(f) File.GetLastWriteTime(f)).Last)
        Assert.Contains($"ResID_Value=""{held.Number}""", ack)
        Assert.Contains("ResResponseType=""Committed""", ack)
        Assert.Contains("402", ack)

        ' Status 2 with a later end date must update the held booking's departure, which the PMS
        ' stores as yyyyMMdd.
        res.Estatus = 2 : res.Endd = "2024-03-06" : bal.Save(res)
        ReservationPass()
        Assert.Equal("20240306", Pms.Reservations.Single.Field("fhasalda"))
        Assert.Equal(0, bal.GetEntityObject(id).Estatus)
        Assert.Equal("2024-03-06", New CLS_InventarioTCBAL().GetLastEntity("UR1").Endd)

        res = bal.GetEntityObject(id) : res.Estatus = 3 : bal.Save(res)
        ' A cancellation whose IdPMS 77 the PMS doesn't hold must still be cleared back to status
        ' 0.
        Dim unknown = Booking("R9", "DBL", "2024-03-03", "2024-03-05") : unknown.Estatus = 3 : unknown.IdPMS = 77
        Dim lost = bal.Save(unknown)
        ReservationPass()
        ' Cancelling R1 marks the held booking cancelled rather than removing it, and the local
        ' row keeps its PMS number.
        Assert.True(Pms.Reservations.Single.Cancelled)
        res = bal.GetEntityObject(id)
        Assert.Equal(0, res.Estatus)
        Assert.Equal(held.Number, CInt(res.IdPMS))
        Assert.Equal(0, bal.GetEntityObject(lost).Estatus)
    End Sub

    <Fact>
    Public Sub Reservation_PmsDownLeavesItPending()
        StartPms("D2|DBL|10|0")
        ' Stopping the server at once leaves nothing listening on the saved port, so the pass
        ' cannot connect.
        Pms.Stop()
        Dim bal As New CLS_ReservacionesTCBAL
        Dim id = bal.Save(Booking("R1", "DBL", "2024-03-03", "2024-03-05"))
        ReservationPass()
        ' The booking must stay the single pending one, with IdPMS still 0.
        Assert.Equal(id, bal.GetReservasPendientes(Hotel).Single.Id)
        Assert.Equal(0, CInt(bal.GetEntityObject(id).IdPMS))
    End Sub

    <Fact>
    Public Sub Occupancy_TwoReservationsShowOnTheirNightsOnly()
        StartPms("D2|DBL|10|0", "K1|KING|8|0")
        Dim bal As New CLS_ReservacionesTCBAL
        ' R1 holds one DBL room on 3 and 4 March. R2 holds two rooms on 4, 5 and 6 March.
        ' Departure nights are not counted.
        bal.Save(Booking("R1", "DBL", "2024-03-03", "2024-03-05"))
        bal.Save(Booking("R2", "DBL", "2024-03-04", "2024-03-07", "2"))
        ReservationPass()
        Dim ocup = New CLS_dbOcupTCBAL().GetOcupacionByGpoHab(Hotel, "DBL", #2024-03-01#, #2024-03-08#, False)
        ' Trace: 3 March gives 1, 4 March 1+2=3, and 5 and 6 March give 2. Availability is the 10
        ' DBL rooms minus that, e.g. 10−3=7 on 4 March.
        Assert.Equal({0, 0, 1, 3, 2, 2, 0, 0}, ocup.OrderBy(Function(o) o.Fecha).Select(Function(o) CInt(o.Ocup)))
        Assert.Equal({10, 10, 9, 7, 8, 8, 10, 10}, ocup.OrderBy(Function(o) o.Fecha).Select(Function(o) CInt(o.Disp)))
        ' KING has no booking, so every night must show 0.
        Assert.All(New CLS_dbOcupTCBAL().GetOcupacionByGpoHab(Hotel, "KING", #2024-03-01#, #2024-03-08#, False), Sub(o) Assert.Equal(0, CInt(o.Ocup)))
    End Sub

    <Fact>
    Public Sub Occupancy_WindowLongerThan16DaysFetchedWhole()
        StartPms("D2|DBL|10|0")
        Dim bal As New CLS_ReservacionesTCBAL
        bal.Save(Booking("R1", "DBL", "2024-03-15", "2024-03-19"))
        ReservationPass()
        ' The window runs 40 days, 1 March to 9 April inclusive. Every day must come back exactly
        ' once, in order, with none missing or repeated.
        Dim ocup = New CLS_dbOcupTCBAL().GetOcupacionByGpoHab(Hotel, "DBL", #2024-03-01#, #2024-04-09#, False).OrderBy(Function(o) o.Fecha).ToList
        Assert.Equal(Enumerable.Range(0, 40).Select(Function(i) #2024-03-01#.AddDays(i)), ocup.Select(Function(o) o.Fecha))
        ' Index 14 is 15 March. Nights 15–18 March (indices 14–17) show 1, and the departure day
        ' at index 18 shows 0.
        Assert.Equal(Enumerable.Range(0, 40).Select(Function(i) If(i >= 14 And i <= 17, 1, 0)), ocup.Select(Function(o) CInt(o.Ocup)))
    End Sub

    <Fact>
    Public Sub SetRestrictions_OpensEachRoomTypeAndClosesTheDaysThePmsReportsClosed()
        ' The DBL line lists 5 March and 5 April in its last field; KING lists 0.
        StartPms("D2|DBL|10|20240305,20240405", "K1|KING|8|0")
        ' SetRestrictions must return True and leave its results as pending restriction rows.
        Assert.True(New CLS_RestrictionTCBAL().SetRestrictions(Hotel, #2024-03-01#, #2024-04-09#, False))
        Dim rows = New CLS_RestrictionTCBAL().GetRestrictionPendiente(Hotel)
        Dim seen = rows.Select(Function(r) $"{r.InvTypeCode} {r.Status} {CDate(r.Start):MMdd}-{CDate(r.Endd):MMdd}").OrderBy(Function(s) s)
        ' Each room type gets one Open row over the whole window, and DBL gets one single-day
        ' Close row per listed date.
        Assert.Equal({"DBL Close 0305-0305", "DBL Close 0405-0405", "DBL Open 0301-0409", "KING Open 0301-0409"}, seen)
    End Sub
End Class
