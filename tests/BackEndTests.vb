Imports System.IO
Imports System.Reflection
Imports System.Threading.Tasks
Imports FrontCore.BusinessLayer
Imports FrontCore.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore.DataLayer
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore.EntityObjects
Imports StandIns

''' <summary>Back-end mode: one pass of the module's back-end jobs through the back end onto the front office.</summary>
<Collection("db")>
Public Class BackEndTests
    Implements IDisposable
    ''' <summary>
    ''' Entries read as hotel code, user and password joined by bars; this one matches the user and
    ''' password that Hotel stores for 1001.
    ''' </summary>
    Private ReadOnly Server As New ChannelServer({"1001|demo|demo"})
    Private ReadOnly Front As String
    ''' <summary>
    ''' Ten days after the run day, so every date built with D lies in the future.
    ''' </summary>
    Private ReadOnly Day0 As Date = Today.AddDays(10)
    Private ReadOnly Util As New FrontWinForms.Classes.CLS_Utilerias

    ''' <summary>
    ''' The database is reset before anything is saved, and the server is started before the
    ''' module's endpoint is pointed at its Url.
    ''' </summary>
    Public Sub New()
        Dim dir = TestDb.Fresh()
        Server.Start()
        ' The endpoint is a process-wide setting; the shared "db" collection keeps xUnit from
        ' running these classes in parallel, so no other class repoints it mid-test.
        Global.LORVAVEX.MINETRA.Satelites.eRevMaxCore.My.MySettings.Default.HTNGEndpoint = Server.Url
        Front = "Data Source=" & Path.Combine(dir, "front.db")
        ' Holds the back-end login that Pass reads, plus room ranges of 10 DBL and 5 KING rooms,
        ' the same totals inserted below for hotel 1001.
        File.WriteAllText(Path.Combine(dir, "front.txt"), "urlapi=http://127.0.0.1" & vbLf & "idprojectapi=1" & vbLf & "userapi=LORVAVEX" & vbLf & "passapi=pw" & vbLf & "rooms.DBL=101-110" & vbLf & "rooms.KING=201-205")
        CLS_CONFI_BAL.Seed(Front, Path.Combine(dir, "front.txt"))
        Hotel(Util.Codifica_(Front))
        Dim types As New CLS_InvTypeCodeTCDAL
        ' Hotel 2002 maps KING to K2 while 1001 maps it to KNG, so the expected "AKNG" shows the
        ' lookup keeps to the reservation's hotel.
        types.Insert(New CLS_InvTypeCodeTCINFO With {.HotelCode = "2002", .Clave = "KING", .ClaveFront = "K2", .Total = 3})
        types.Insert(New CLS_InvTypeCodeTCINFO With {.HotelCode = "1001", .Clave = "DBL", .ClaveFront = "DBL", .Total = 10})
        types.Insert(New CLS_InvTypeCodeTCINFO With {.HotelCode = "1001", .Clave = "KING", .ClaveFront = "KNG", .Total = 5})
        ' AG1 and CIA1 reappear on the front row as "BAG1" and "FCIA1" for reservations under BAR.
        Call New CLS_RatePlanTCBAL().Save(New CLS_RatePlanTCINFO With {.HotelCode = "1001", .RatePlanCode = "BAR", .CveAge = "AG1", .CveCia = "CIA1", .Start = Day0, .Endd = Day0.AddDays(30)})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Server.Stop()
    End Sub

    ''' <summary>
    ''' Reuses the Id of the stored 1001 row, so every call overwrites that one record; tests call
    ''' it again to swap the stored front connection string.
    ''' </summary>
    Private Shared Sub Hotel(connStringFront As String)
        Dim bal As New CLS_HotelTCBAL
        bal.Save(New CLS_HotelTCInfo With {.Id = bal.GetEntityObject(New CLS_HotelTCInfo With {.HotelCode = "1001"}).Id, .HotelCode = "1001", .UserName = "demo", .Password = "demo",
                 .DefaultRoom = "DBL", .DefaultRatePlan = "BAR", .IdProyectoFront = "7", .ConnStringFront = connStringFront})
    End Sub

    Private Function D(days As Integer) As String
        Return Day0.AddDays(days).ToString("yyyy-MM-dd")
    End Function

    ''' <summary>
    ''' Stores a pending (Estatus 1) reservation for hotel 1001 whose UniqueID is "U" plus its
    ''' ResID, hence UR1 and UR2 in the inventory entries; returns its Id.
    ''' </summary>
    Private Shared Function Reserve(resId As String, room As String, rate As String, start As String, endd As String) As Integer
        Return New CLS_ReservacionesTCBAL().Save(New CLS_ReservacionesTCINFO With {.ResID_Value = resId, .UniqueID = "U" & resId, .HotelCode = "1001", .RoomTypeCode = room, .RatePlanCode = rate,
            .Start = start, .Endd = endd, .Estatus = 1, .Count = "2", .GivenName = "Ana", .Surname = "Ruiz", .AmountAfterTax = "300", .CurrencyCode = "MXN"})
    End Function

    ''' <summary>Runs one of Process's back-end jobs after what Process does first: login with the front-office
    ''' configuration, the report and book ids looked up by name.</summary>
    Private Function Pass(job As String) As Task
        Dim p As New CLS_ProcessBAL With {.HotelCode = "1001", .FrontMinetra = True}
        Dim hotel = New CLS_HotelTCBAL().GetEntityObject(New CLS_HotelTCInfo With {.HotelCode = "1001"})
        Dim be As New BackEndCore.CLS_BackEndMinetra
        ' Reads the configuration seeded from front.txt; the stored password goes through
        ' Decodifica_ before login, and Wait surfaces a failed login as an AggregateException.
        Dim conf = New CLS_CONFI_BAL With {.ConnectionString = Front}.GetConfiConfig(Nothing)
        be.Uri = conf.urlapi
        be.LoginAsync(conf.idprojectapi, conf.userapi, Util.Decodifica_(conf.passapi)).Wait()
        ' Both lookups take the first matching row, so a name missing on the back end fails here
        ' before the job runs.
        Dim report = Function(n As String) CInt(be.GetReportsAsync($"nombre = '{n}'").Result(0)("id"))
        Dim book = Function(n As String) CInt(be.GetBooksAsync($"desc_doc like '{n}'").Result(0)("cve_bloq"))
        p.IdGetInventarios = report("GetInventarioPendiente") : p.IdGetReservaciones = report("GetReservasPendientes")
        p.IdGetProfileF4 = report("GetProfileF4") : p.IdInventarioGetLastEntity = report("InventarioGetLastEntity")
        p.IdBookMsg = book("MsgId") : p.IdBookInvType = book("InvTypeCode") : p.IdBookReservaciones = book("Reservaciones")
        p.IdBookInventario = book("Inventario") : p.idBookRatePlan = book("RatePlan")
        Const F = BindingFlags.NonPublic Or BindingFlags.Instance
        ' A renamed field or method makes GetField or GetMethod return Nothing and the call fail;
        ' the job must take no arguments and return a Task for Invoke and DirectCast to work.
        GetType(CLS_ProcessBAL).GetField("BackEnd", F).SetValue(p, be)
        GetType(CLS_ProcessBAL).GetField("HotelInfo", F).SetValue(p, hotel)
        ' Tests read failures through GetBaseException, which reaches the innermost exception
        ' whether Invoke or the Task's Wait wrapped it.
        Return DirectCast(GetType(CLS_ProcessBAL).GetMethod(job, F).Invoke(p, Nothing), Task)
    End Function

    Private Function FrontRow(resId As String) As CLS_DB_DATOS_Info
        ' Single throws on none or several rows, so it also proves no duplicate front row was
        ' written.
        Return New CLS_DB_DATOS_BAL With {.ConnectionString = Front}.FindBy(New CLS_DB_DATOS_Info With {.numregstrda = resId}).Single
    End Function

    Private Shared Function Entries() As List(Of CLS_InventarioTCINFO)
        Return New CLS_InventarioTCBAL().GetInventarioPendiente("1001")
    End Function

    <Fact>
    Public Sub Inventory_SentFromFrontOccupancyAndCleared()
        ' Two DBL rooms held from D(0) to D(2) are the occupancy the inventory pass must read from
        ' the front office.
        Dim booked As New CLS_DB_DATOS_Info With {.numregstrda = "X1", .statusda = "R", .cveestda1 = "ADBL", .fhaentda = D(0), .fhasalda = D(2), .numcuada = 2}
        Assert.StartsWith("Reservación Generada: ", New CLS_DB_DATOS_BAL With {.ConnectionString = Front}.Guardar_Reserva(booked, booked, 1))
        Dim bal As New CLS_InventarioTCBAL
        Dim id = bal.Save(New CLS_InventarioTCINFO With {.HotelCode = "1001", .UniqueID = "U9", .Target = "Production", .Start = D(0), .Endd = D(2), .InvTypeCode = "DBL", .Count4 = "0", .Estatus = 1})
        Pass("ProcessInventoryBackEnd").Wait()
        Dim m = Server.Received.Single
        Assert.True(m.Accepted)
        Dim counts = m.Xml.SelectNodes("//*[local-name()='Inventory']").Cast(Of Xml.XmlElement).Select(
            Function(e) e("StatusApplicationControl", e.NamespaceURI).GetAttribute("Start") & "=" & e("InvCounts", e.NamespaceURI).FirstChild.Attributes("Count").Value)
        ' Ten DBL rooms less the two booked leave 8 for the nights of D(0) and D(1); D(2) is the
        ' departure day, so all 10 are free again.
        Assert.Equal({D(0) & "=8", D(1) & "=8", D(2) & "=10"}, counts)
        Assert.Equal(0, bal.GetEntityObject(id).Estatus)
    End Sub

    <Fact>
    Public Sub Reservations_CreatedInFrontWithTheirOwnCodesAndInventoryEntries()
        ' SUITE is no room type of hotel 1001 and XYZ no rate plan, so each reservation takes one
        ' fallback.
        Dim unknownRoom = Reserve("R1", "SUITE", "BAR", D(0), D(3))
        Dim unknownRate = Reserve("R2", "KING", "XYZ", D(1), D(2))
        Pass("ProcessReservationBackEnd").Wait()
        Dim res As New CLS_ReservacionesTCBAL
        Dim r1 = FrontRow("R1"), r2 = FrontRow("R2")
        ' The unknown room falls back to the hotel's DefaultRoom DBL; front codes get a letter
        ' prefix, A for the room, B for the agency and F for the company.
        Assert.Equal({"R", "ADBL", "BAG1", "FCIA1", D(0), D(3)}, {r1.statusda, r1.cveestda1, r1.cveestda2, r1.cveestda6, r1.fhaentda, r1.fhasalda})
        Assert.Equal({"R", "AKNG", "B", "F"}, {r2.statusda, r2.cveestda1, r2.cveestda2, r2.cveestda6})
        Assert.NotEqual(r1.numresda, r2.numresda)
        ' Each record keeps its front number as IdPMS and leaves the pending list.
        Assert.Equal({CDbl(r1.numresda), 0}, {res.GetEntityObject(unknownRoom).IdPMS, res.GetEntityObject(unknownRoom).Estatus})
        Assert.Equal({CDbl(r2.numresda), 0}, {res.GetEntityObject(unknownRate).IdPMS, res.GetEntityObject(unknownRate).Estatus})
        ' One pending entry per reservation under the channel room code: DBL after the fallback
        ' for R1, KING rather than the front KNG for R2.
        Assert.Equal({"UR1 DBL " & D(0) & " " & D(3) & " 1", "UR2 KING " & D(1) & " " & D(2) & " 1"}, Entries.Select(Function(e) $"{e.UniqueID} {e.InvTypeCode} {e.Start} {e.Endd} {e.Estatus}"))
        ' Keys match case-insensitively; GuaranteeType must carry through from the raw row.
        Dim row As New Hashtable(StringComparer.OrdinalIgnoreCase) From {{"NUM_DOC", "1"}, {"GuaranteeCode", "GT"}, {"GuaranteeType", "GuaranteeRequired"}}
        Assert.Equal("GuaranteeRequired", res.GetEntityObject(New List(Of Hashtable) From {row}).Single.GuaranteeType)
    End Sub

    <Fact>
    Public Sub FailedReservations_StayPendingForTheNextPass()
        Dim bal As New CLS_ReservacionesTCBAL
        Dim id = Reserve("R1", "DBL", "BAR", D(0), D(2))
        ' A read-only front connection makes the write fail; the pass still ends without throwing,
        ' but the reservation stays pending.
        Hotel(Util.Codifica_(Front & ";Read Only=True"))
        Pass("ProcessReservationBackEnd").Wait()
        Assert.Equal(1, bal.GetEntityObject(id).Estatus)
        Hotel(Util.Codifica_(Front))
        Dim item = bal.GetEntityObject(id)
        ' An empty Count makes SetReservaBackEnd fail and, unlike the read-only case, the pass
        ' throws; the record stays pending and no front row appears.
        item.Count = ""
        bal.Save(item)
        Dim ex = Assert.ThrowsAny(Of Exception)(Sub() Pass("ProcessReservationBackEnd").Wait())
        Assert.Contains("SetReservaBackEnd", ex.GetBaseException.Message)
        Assert.Equal(1, bal.GetEntityObject(id).Estatus)
        Assert.Empty(New CLS_DB_DATOS_BAL With {.ConnectionString = Front}.FindBy(New CLS_DB_DATOS_Info With {.numregstrda = "R1"}))
    End Sub

    <Fact>
    Public Sub Modification_EditsTheSameFrontReservation()
        Dim id = Reserve("R1", "DBL", "BAR", D(0), D(2))
        Pass("ProcessReservationBackEnd").Wait()
        Dim bal As New CLS_ReservacionesTCBAL
        Dim item = bal.GetEntityObject(id)
        Dim first = FrontRow("R1")
        Dim inv As New CLS_InventarioTCBAL
        Dim entry = Entries.Single
        entry.Estatus = 0
        inv.Save(entry)
        ' Estatus 2 with a new departure makes the pass edit the existing front reservation.
        item.Endd = D(4) : item.Estatus = 2
        bal.Save(item)
        Pass("ProcessReservationBackEnd").Wait()
        Dim edited = FrontRow("R1")
        Assert.Equal({first.Id, first.numresda}, {edited.Id, edited.numresda})
        Assert.Equal(D(4), edited.fhasalda)
        Assert.Equal({CDbl(first.numresda), 0}, {bal.GetEntityObject(id).IdPMS, bal.GetEntityObject(id).Estatus})
        ' The edit queues two pending entries, one ending at the old departure D(2) and one at the
        ' new D(4); clearing the first pass's entry above keeps it out of this list.
        Assert.Equal({D(2) & " 1", D(4) & " 1"}, Entries.Select(Function(e) e.Endd & " " & e.Estatus))
    End Sub

    <Fact>
    Public Sub NoStoredFrontConnection_RefusedByLicenceService()
        ' With no stored connection string the pass asks the licence service for project 7 and is
        ' refused; the reservation stays pending.
        Hotel("")
        Dim id = Reserve("R1", "DBL", "BAR", D(0), D(2))
        Dim ex = Assert.ThrowsAny(Of Exception)(Sub() Pass("ProcessReservationBackEnd").Wait())
        Assert.Contains("licence service refused project 7", ex.GetBaseException.Message)
        Assert.Equal(1, New CLS_ReservacionesTCBAL().GetEntityObject(id).Estatus)
    End Sub
End Class
