Imports System.IO
Imports System.Threading
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore.DataLayer
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore.EntityObjects
Imports StandIns

''' <summary>The service loop as the platform starts it: socket mode through IProcessInterfase.Process, back-end mode through startProcess.</summary>
<Collection("db")>
Public Class ServiceTests
    Implements IDisposable
    ''' <summary>
    ''' The channel accepts hotel 1001 with user and password demo, matching the hotel record saved
    ''' in the constructor.
    ''' </summary>
    Private ReadOnly Channel As New ChannelServer({"1001|demo|demo"})
    Private ReadOnly Pms As PmsServer
    ''' <summary>
    ''' Field initializers run in declaration order before the constructor body. So the database is
    ''' fresh and Dir is known before FrontCs and any record use them.
    ''' </summary>
    Private ReadOnly Dir As String = TestDb.Fresh()
    Private ReadOnly FrontCs As String = "Data Source=" & Path.Combine(Dir, "front.db")
    ''' <summary>
    ''' Dates start five days ahead, so every rate, restriction and stay period lies in the future
    ''' whichever day the tests run.
    ''' </summary>
    Private ReadOnly Day0 As Date = Today.AddDays(5)
    ''' <summary>
    ''' One instance serves both modes: socket mode through Process and back-end mode through
    ''' startProcess. Dispose calls stopProcess on it either way.
    ''' </summary>
    Private Service As New CLS_ProcessBAL With {.HotelCode = "1001"}
    Private Loop_ As Thread

    Public Sub New()
        ' PMS code and local code are both DBL here, with 10 rooms.
        File.WriteAllText(Path.Combine(Dir, "rooms.txt"), "DBL|DBL|10|0")
        Pms = New PmsServer(Path.Combine(Dir, "rooms.txt"))
        Pms.Start()
        Channel.Start()
        ' The module's endpoint setting is pointed at the channel server, so every OTA message
        ' goes there.
        Global.LORVAVEX.MINETRA.Satelites.eRevMaxCore.My.MySettings.Default.HTNGEndpoint = Channel.Url
        ' The front settings get the accepted password before the hotel record is saved.
        Front("secret")
        Dim utils As New FrontWinForms.Classes.CLS_Utilerias
        ' The front connection string is stored after passing through Codifica_.
        Call New CLS_HotelTCBAL().Save(New CLS_HotelTCInfo With {.HotelCode = "1001", .UserName = "demo", .Password = "demo", .HostServer1 = "127.0.0.1", .PortServer1 = Pms.Port.ToString,
            .TimeOutServer1 = "5", .DefaultRoom = "DBL", .DefaultRatePlan = "BAR", .IdProyectoFront = "1", .ConnStringFront = utils.Codifica_(FrontCs)})
        ' The seeds leave exactly one pending record in each of the five lists that Pending adds
        ' up, so Pending starts at 5.
        Call New CLS_InvTypeCodeTCDAL().Insert(New CLS_InvTypeCodeTCINFO With {.HotelCode = "1001", .Clave = "DBL", .ClaveFront = "DBL", .Descripcion = "Doble", .Total = 10})
        Call New CLS_RatePlanTCBAL().Save(New CLS_RatePlanTCINFO With {.HotelCode = "1001", .RatePlanCode = "BAR", .RateList = "BAR", .RatePlanNotifType = "Overlay", .Start = Day0, .Endd = Day0.AddDays(30),
            .CurrencyCode = "USD", .IsCommissionable = "False", .IsPercent = "False", .RestrictedDisplayIndicator = "False", .MessageContentCode = "8", .Estatus = 1, .CveAge = "AG", .CveCia = "CIA"})
        ' Save returns the rate id, which links the base amount of 120 before tax for two guests.
        Dim rateId = New CLS_RateTCBAL().Save(New CLS_RateTCINFO With {.RatePlanCode = "BAR", .InvTypeCode = "DBL", .Start = Day0, .Endd = Day0.AddDays(5), .CurrencyCode = "USD", .UnitMultiplier = "1",
            .RateTimeUnit = "Day", .Mon = "True", .Tue = "True", .Weds = "True", .Thur = "True", .Fri = "True", .Sat = "True", .Sun = "True"})
        Call New CLS_RateBaseTCDAL().Insert(New CLS_RateBaseTCINFO With {.RateId = rateId, .AgeQualifyingCode = "10", .NumberOfGuests = "2", .AmountBeforeTax = "120"})
        Call New CLS_RestrictionTCBAL().Save(New CLS_RestrictionTCINFO With {.HotelCode = "1001", .MessageContentCode = "2", .Start = Day0, .Endd = Day0.AddDays(3), .RatePlanCode = "BAR",
            .Mon = "True", .Tue = "True", .Weds = "True", .Thur = "True", .Fri = "True", .Sat = "True", .Sun = "True", .Restriction = "Master", .Status = "Close", .Estatus = 1})
        Call New CLS_LOSTCBAL().Save(New CLS_LOSTCINFO With {.HotelCode = "1001", .MessageContentCode = "2", .Start = Day0, .Endd = Day0.AddDays(3), .RatePlanCode = "BAR", .Mon = "True", .Tue = "True",
            .Weds = "True", .Thur = "True", .Fri = "True", .Sat = "True", .Sun = "True", .ArrivalDateBased = "False", .MinMaxMessageType = "SetMinLOS", .Time = "2", .TimeUnit = "Day", .Estatus = 1})
        Call New CLS_InventarioTCBAL().Save(New CLS_InventarioTCINFO With {.HotelCode = "1001", .UniqueID = "INV-1", .Target = "Production", .Start = Day0.ToString("yyyy-MM-dd"),
            .Endd = Day0.AddDays(2).ToString("yyyy-MM-dd"), .InvTypeCode = "DBL", .Count4 = "0", .Estatus = 1, .MultiId = 0})
        Call New CLS_ReservacionesTCBAL().Save(New CLS_ReservacionesTCINFO With {.UniqueID = "TC-1", .ResID_Value = "501", .ResID_Type = "14", .HotelCode = "1001", .RoomTypeCode = "DBL",
            .RatePlanCode = "BAR", .NumberOfUnits = "1", .Start = Day0.ToString("yyyy-MM-dd"), .Endd = Day0.AddDays(2).ToString("yyyy-MM-dd"), .AmountAfterTax = "300", .CurrencyCode = "USD",
            .Count = "2", .Count2 = "0", .GivenName = "Ana", .Surname = "Lopez", .CityName = "Cancun", .AddressLine = "Calle 1", .Comments = "", .SpecialRq = "", .CardNumber = "",
            .GuaranteeCode = "None", .MembershipID = "0", .Estatus = 1, .IdPMS = 0})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' A socket-mode loop thread is aborted, and Join waits up to 15 seconds for it.
        If Loop_ IsNot Nothing Then Loop_.Abort() : Loop_.Join(15000)
        ' stopProcess runs even when the test already called it.
        Service.stopProcess()
        Channel.Stop()
        Pms.Stop()
    End Sub

    Private Sub Front(password As String)
        ' The front file holds key=value lines; only the password varies between tests.
        File.WriteAllText(Path.Combine(Dir, "front.txt"), "urlapi=http://127.0.0.1" & vbLf & "idprojectapi=1" & vbLf & "userapi=LORVAVEX" & vbLf & "passapi=" & password & vbLf & "rooms.DBL=101-110")
        ' Seed loads that file into the front database at FrontCs.
        FrontCore.BusinessLayer.CLS_CONFI_BAL.Seed(FrontCs, Path.Combine(Dir, "front.txt"))
    End Sub

    Private Sub SocketMode()
        ' The message log is reset before the loop starts, so WaitFor only sees messages from this
        ' run.
        MOD_Interfase.InitMessageLogTable()
        ' Process is reached through the interface and runs on a background thread. The test
        ' thread can poll meanwhile, and the thread won't keep the process alive.
        Loop_ = New Thread(AddressOf CType(Service, IProcessInterfase).Process) With {.IsBackground = True}
        Loop_.Start()
    End Sub

    ''' <summary>The loop writes the message log on its own thread while this one reads it, so a read
    ''' that meets a write ("Collection was modified") is tried again.</summary>
    Private Shared Sub WaitFor(done As Func(Of Boolean), seconds As Integer)
        ' Polls every 200 ms until done returns True or the limit passes. done is checked once
        ' more at or after the limit before the test fails.
        Dim limit = Now.AddSeconds(seconds)
        Dim ok = False
        Do
            Try
                ok = done()
            Catch ex As InvalidOperationException
            End Try
            If ok OrElse Now >= limit Then Exit Do
            Thread.Sleep(200)
        Loop
        Assert.True(ok, "timed out")
    End Sub

    ''' <summary>
    ''' Sums the five pending lists for hotel 1001. A result of 0 means every seeded record was
    ''' handled.
    ''' </summary>
    Private Function Pending() As Integer
        Return New CLS_ReservacionesTCBAL().GetReservasPendientes("1001").Count + New CLS_InventarioTCBAL().GetInventarioPendiente("1001").Count +
            New CLS_RestrictionTCBAL().GetRestrictionPendiente("1001").Count + New CLS_LOSTCBAL().GetLOSPendiente("1001").Count + New CLS_RatePlanTCBAL().GetRatePlanPendiente("1001").Count
    End Function

    ''' <summary>
    ''' Returns the names of accepted messages, each once and sorted, so the number and order of
    ''' sends don't matter here.
    ''' </summary>
    Private Function Sent() As String()
        Return Channel.Received.Where(Function(m) m.Accepted).Select(Function(m) m.Name).Distinct.OrderBy(Function(n) n).ToArray
    End Function

    <Fact>
    Public Sub SocketMode_OnePassSendsTheReservationToThePmsAndTheRestToTheChannel()
        SocketMode()
        WaitFor(Function() Pending() = 0, 30)
        ' The PMS stores the channel's reservation number 501 in numregda, and the local row gets
        ' the PMS number back as IdPMS.
        Assert.Equal("501", Pms.Reservations.Single.Field("numregda"))
        Assert.Equal(Pms.Reservations.Single.Number, New CLS_ReservacionesTCBAL().GetEntityObject("TC-1").IdPMS)
        Assert.Equal({"OTA_HotelAvailNotifRQ", "OTA_HotelInvCountNotifRQ", "OTA_HotelRatePlanNotifRQ"}, Sent())
        ' The availability message must have arrived exactly twice.
        Assert.Equal(2, Channel.Received.Where(Function(m) m.Name = "OTA_HotelAvailNotifRQ").Count)
    End Sub

    <Fact>
    Public Sub BackEndMode_StartProcessDoesTheSameThroughTheBackEndAndStopProcessEndsIt()
        ' In back-end mode the reservation goes to the front database instead. It is found there
        ' by numregstrda 501, its numresda becomes IdPMS, and the PMS holds nothing.
        Service.startProcess()
        WaitFor(Function() Pending() = 0, 30)
        Dim booked = New FrontCore.BusinessLayer.CLS_DB_DATOS_BAL With {.ConnectionString = FrontCs}.FindBy(New FrontCore.EntityObjects.CLS_DB_DATOS_Info With {.numregstrda = "501"}).Single
        Assert.Equal(booked.numresda, New CLS_ReservacionesTCBAL().GetEntityObject("TC-1").IdPMS)
        Assert.Empty(Pms.Reservations)
        Assert.Equal({"OTA_HotelAvailNotifRQ", "OTA_HotelInvCountNotifRQ", "OTA_HotelRatePlanNotifRQ"}, Sent())
        Service.stopProcess()
        ' The loop thread is private, so reflection reads m_Thread. It must end within 15 seconds
        ' of stopProcess.
        Dim loopThread = CType(GetType(CLS_ProcessBAL).GetField("m_Thread", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Service), Thread)
        Assert.True(loopThread.Join(15000))
        ' The loop went on after login on a pool thread; after the stop it sends nothing more.
        Call New CLS_InventarioTCBAL().Save(New CLS_InventarioTCINFO With {.HotelCode = "1001", .UniqueID = "INV-2", .Target = "Production", .Start = Day0.ToString("yyyy-MM-dd"),
            .Endd = Day0.ToString("yyyy-MM-dd"), .InvTypeCode = "DBL", .Count4 = "0", .Estatus = 1, .MultiId = 0})
        ' After 13 seconds, the inventory row saved after the stop must still be the single
        ' pending record.
        Thread.Sleep(13000)
        Assert.Equal(1, Pending())
    End Sub

    <Fact>
    Public Sub RefusedLogin_IsLoggedAndRetried()
        ' An empty front password makes the login fail. The loop must log a message starting
        ' "Problemas al procesar" within 10 seconds.
        Front("")
        SocketMode()
        WaitFor(Function() MOD_Interfase.dtMENSAJES.Select("Proceso LIKE 'Problemas al procesar*'").Length > 0, 10)
        ' While the login is refused, all five seeded records stay pending.
        Assert.Equal(5, Pending())
        ' Restoring the password without restarting the loop must let a later retry clear
        ' everything within 40 seconds.
        Front("secret")
        WaitFor(Function() Pending() = 0, 40)
    End Sub
End Class
