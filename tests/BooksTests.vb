Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore.DataLayer
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore.EntityObjects

''' <summary>Records of the books through the module's own classes, on tables made from the books' structures.</summary>
<Collection("db")>
Public Class BooksTests
    ''' <summary>
    ''' xUnit builds a new instance for every test, so each test starts from a freshly reset
    ''' database.
    ''' </summary>
    Public Sub New()
        TestDb.Fresh()
    End Sub

    <Fact>
    Public Sub Hotel_SavedReadBackByCodeAndUpdated()
        Dim bal As New CLS_HotelTCBAL
        Dim h As New CLS_HotelTCInfo With {.HotelCode = "707", .Descripcion = "Playa", .UserName = "u", .Password = "p", .HostServer1 = "127.0.0.1", .PortServer1 = "9000", .TimeOutServer1 = "5"}
        ' Save returns the record's Id; saving the same object again with that Id updates the row
        ' and returns the same Id.
        h.Id = bal.Save(h)
        h.Descripcion = "Playa Norte"
        Assert.Equal(h.Id, bal.Save(h))
        ' The lookup goes by HotelCode alone; the query object's Id is left at 0.
        Dim back = bal.GetEntityObject(New CLS_HotelTCInfo With {.HotelCode = "707"})
        Assert.True(h.Id > 0)
        Assert.Equal(h.Id, back.Id)
        Assert.Equal("Playa Norte", back.Descripcion)
        Assert.Equal("9000", back.PortServer1)
    End Sub

    <Fact>
    Public Sub RoomType_FoundByClaveClaveFrontAndHotel()
        Dim id = New CLS_InvTypeCodeTCDAL().Insert(New CLS_InvTypeCodeTCINFO With {.HotelCode = "707", .Clave = "DBL", .Descripcion = "Doble", .Total = 12, .ClaveFront = "D2"})
        Dim bal As New CLS_InvTypeCodeTCBAL
        Assert.Equal(id, bal.GetEntityObjectByClave("DBL").Id)
        Assert.Equal(12, bal.GetEntityObjectByClaveFront("D2").Total)
        ' InvTypeCodeExists needs both hotel and code to match; hotel 708 has no DBL.
        Assert.True(bal.InvTypeCodeExists("707", "DBL"))
        Assert.False(bal.InvTypeCodeExists("708", "DBL"))
        Assert.Equal("DBL", bal.GetEntityObjectByHotelCode("707").Single.Clave)
    End Sub

    <Fact>
    Public Sub Reservation_SaveUpsertsByResIdValue()
        Dim bal As New CLS_ReservacionesTCBAL
        ' Reservations are keyed on ResID_Value: the second R1 overwrites the first row's Surname
        ' and returns its Id, while R2 gets a row of its own.
        Dim first = bal.Save(New CLS_ReservacionesTCINFO With {.ResID_Value = "R1", .HotelCode = "707", .Surname = "LOPEZ", .Estatus = 1})
        Dim again = bal.Save(New CLS_ReservacionesTCINFO With {.ResID_Value = "R1", .HotelCode = "707", .Surname = "PEREZ", .Estatus = 1})
        Dim other = bal.Save(New CLS_ReservacionesTCINFO With {.ResID_Value = "R2", .HotelCode = "707", .Surname = "RUIZ", .Estatus = 1})
        Assert.Equal(first, again)
        Assert.NotEqual(first, other)
        Assert.Equal("PEREZ", bal.GetEntityObject(first).Surname)
    End Sub

    <Fact>
    Public Sub Reservation_SetEstatusTakesOnlyThatOneOutOfPending()
        Dim bal As New CLS_ReservacionesTCBAL
        Dim id = bal.Save(New CLS_ReservacionesTCINFO With {.ResID_Value = "R1", .HotelCode = "707", .Estatus = 1})
        Dim other = bal.Save(New CLS_ReservacionesTCINFO With {.ResID_Value = "R2", .HotelCode = "707", .Estatus = 1})
        bal.SetEstatus(id, 0)
        Assert.Equal(0, bal.GetEntityObject(id).Estatus)
        ' A blank hotel code lists pending reservations of every hotel; only R2 is left once R1's
        ' Estatus drops to 0.
        Assert.Equal(other, bal.GetReservasPendientes("").Single.Id)
    End Sub

    <Fact>
    Public Sub Inventory_GetLastEntityTakesTheNewest()
        Dim bal As New CLS_InventarioTCBAL
        bal.Save(New CLS_InventarioTCINFO With {.UniqueID = "U1", .HotelCode = "707", .InvTypeCode = "DBL", .Start = "2024-03-01", .Endd = "2024-03-05", .Count4 = "4", .Estatus = 1})
        ' Both entries share UniqueID U1; GetLastEntity must return this later one.
        Dim newest = bal.Save(New CLS_InventarioTCINFO With {.UniqueID = "U1", .HotelCode = "707", .InvTypeCode = "SGL", .Start = "2024-03-02", .Endd = "2024-03-06", .Count4 = "2", .Estatus = 1})
        Dim last = bal.GetLastEntity("U1")
        Assert.Equal(newest, last.Id)
        Assert.Equal("SGL", last.InvTypeCode)
        ' An unknown UniqueID yields an object with Id 0 rather than Nothing.
        Assert.Equal(0, bal.GetLastEntity("U2").Id)
    End Sub

    <Fact>
    Public Sub Rate_SavedWithItsBasesAndAdditionalAmounts()
        Dim rates As New CLS_RateTCBAL
        Dim rateId = rates.Save(New CLS_RateTCINFO With {.RatePlanCode = "BAR", .InvTypeCode = "DBL", .Start = #2024-03-01#, .Endd = #2024-03-31#, .CurrencyCode = "USD", .Tarifa1P = "100.5"})
        Dim bases As New CLS_RateBaseTCDAL, adic As New CLS_RateAdicTCDAL
        bases.Insert(New CLS_RateBaseTCINFO With {.RateId = rateId, .AgeQualifyingCode = "10", .NumberOfGuests = "1", .AmountBeforeTax = "100"})
        bases.Insert(New CLS_RateBaseTCINFO With {.RateId = rateId, .AgeQualifyingCode = "10", .NumberOfGuests = "2", .AmountBeforeTax = "120"})
        ' Attached to the next rate Id, so it must not show up in GetRateBases(rateId).
        bases.Insert(New CLS_RateBaseTCINFO With {.RateId = rateId + 1, .AgeQualifyingCode = "10", .NumberOfGuests = "1", .AmountBeforeTax = "90"})
        adic.Insert(New CLS_RateAdicTCINFO With {.RateId = rateId, .AgeQualifyingCode = "8", .Amount = "15"})
        Dim rate = rates.GetRates("BAR").Single
        Assert.Equal(rateId, rate.Id)
        Assert.Equal(#2024-03-31#, rate.Endd)
        Assert.Equal(100.5, CDbl(rate.Tarifa1P))
        ' Amounts come back as text; sorting makes the check independent of the order rows are
        ' read.
        Assert.Equal({"100", "120"}, New CLS_RateBaseTCBAL().GetRateBases(rateId).Select(Function(b) b.AmountBeforeTax).OrderBy(Function(a) a))
        Assert.Equal("15", New CLS_RateAdicTCBAL().GetRateAdicionales(rateId).Single.Amount)
    End Sub

    ''' <summary>Each pending list keeps Estatus &gt; 0 only, filters by hotel, and lists every hotel for a blank code.</summary>
    <Fact>
    Public Sub PendingLists_KeepEstatusAboveZeroAndFilterByHotel()
        ' Saves three records per kind: 707 pending, 707 cleared and 708 with Estatus 2; 707 then
        ' lists one, and the blank code " " lists both pending ones, so Estatus 2 counts as
        ' pending too.
        Dim check = Sub(save As Func(Of String, Double, Integer), pending As Func(Of String, IEnumerable(Of Object)))
                        save("707", 1) : save("707", 0) : save("708", 2)
                        Assert.Single(pending("707"))
                        Assert.Equal(2, pending(" ").Count)
                    End Sub
        Dim res As New CLS_ReservacionesTCBAL, inv As New CLS_InventarioTCBAL, los As New CLS_LOSTCBAL, rst As New CLS_RestrictionTCBAL, rp As New CLS_RatePlanTCBAL
        ' Reservations upsert on ResID_Value, so each save needs its own value or the three would
        ' collapse into one row.
        check(Function(h, e) res.Save(New CLS_ReservacionesTCINFO With {.ResID_Value = h & "-" & e, .HotelCode = h, .Estatus = e}), Function(h) res.GetReservasPendientes(h))
        check(Function(h, e) inv.Save(New CLS_InventarioTCINFO With {.HotelCode = h, .Estatus = e}), Function(h) inv.GetInventarioPendiente(h))
        check(Function(h, e) los.Save(New CLS_LOSTCINFO With {.HotelCode = h, .Estatus = e}), Function(h) los.GetLOSPendiente(h))
        check(Function(h, e) rst.Save(New CLS_RestrictionTCINFO With {.HotelCode = h, .Estatus = e}), Function(h) rst.GetRestrictionPendiente(h))
        check(Function(h, e) rp.Save(New CLS_RatePlanTCINFO With {.HotelCode = h, .Estatus = e}), Function(h) rp.GetRatePlanPendiente(h))
    End Sub

    ''' <summary>
    ''' Every row has 10 rooms in group G1 with one blocked, and Ocup is 10 less Disp, so Ocup(1,
    ''' "DBL", 0, 5) gives 5 free and 5 occupied.
    ''' </summary>
    Private Shared Function Ocup(day As Integer, hab As String, cier As Integer, disp As Integer, Optional hotel As String = "707") As CLS_dbOcupTCINFO
        Return New CLS_dbOcupTCINFO With {.Fecha = New Date(2024, 3, day), .Hab = hab, .Gpo = "G1", .HotelCode = hotel, .TotHab = 10, .Cier = cier, .Disp = disp, .Ocup = 10 - disp, .Bloq = 1}
    End Function

    <Fact>
    Public Sub Occupancy_MultiSaveReplacesOnlyTheRangeOfTheHotel()
        Dim bal As New CLS_dbOcupTCBAL
        bal.MultiSave({Ocup(1, "DBL", 0, 5), Ocup(2, "DBL", 0, 5), Ocup(3, "DBL", 0, 5)}.ToList, #2024-03-01#, #2024-03-03#, "707")
        bal.MultiSave({Ocup(2, "DBL", 0, 5, "708")}.ToList, #2024-03-02#, #2024-03-02#, "708")
        ' This second 707 save covers 1-2 March only: day 1 DBL is replaced (Disp 7), day 2 DBL
        ' disappears because the list holds only SGL for that day, day 3 keeps its 5, and hotel
        ' 708's day 2 is untouched.
        bal.MultiSave({Ocup(1, "DBL", 0, 7), Ocup(2, "SGL", 0, 3)}.ToList, #2024-03-01#, #2024-03-02#, "707")
        Dim find = Function(day As Integer, hab As String, hotel As String) bal.GetEntityObject(New CLS_dbOcupTCINFO With {.Fecha = New Date(2024, 3, day), .Hab = hab, .HotelCode = hotel})
        Assert.Equal(7, find(1, "DBL", "707").Disp)
        ' A missing row reads back with Id 0.
        Assert.Equal(0, find(2, "DBL", "707").Id)
        Assert.True(find(2, "SGL", "707").Id > 0)
        Assert.Equal(5, find(3, "DBL", "707").Disp)
        Assert.Equal(5, find(2, "DBL", "708").Disp)
    End Sub

    <Fact>
    Public Sub Occupancy_ByCierreSumsOnlyClosedRows()
        Dim bal As New CLS_dbOcupTCBAL
        ' Only day 1 has closed rows inside 1-4 March, DBL and SGL with Cier 1; STE is open, day 2
        ' is open and day 5 lies outside the range.
        bal.MultiSave({Ocup(1, "DBL", 1, 4), Ocup(1, "SGL", 1, 2), Ocup(1, "STE", 0, 9), Ocup(2, "DBL", 0, 6), Ocup(5, "DBL", 1, 1)}.ToList, #2024-03-01#, #2024-03-05#, "707")
        Dim closed = bal.GetOcupacionByCierre("707", "G1", #2024-03-01#, #2024-03-04#)
        Dim day1 = closed.Single
        Assert.Equal(#2024-03-01#, day1.Fecha)
        ' Sums of the two closed rows: Disp 4+2=6, TotHab 10+10=20, Ocup 6+8=14.
        Assert.Equal(6, day1.Disp)
        Assert.Equal(20, day1.TotHab)
        Assert.Equal(14, day1.Ocup)
    End Sub
End Class
