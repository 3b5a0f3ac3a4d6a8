' Stand-in for the hotel platform's host program: it does the platform's part and no more. It installs
' the module into the platform, loads a sample hotel, starts the PMS and channel-manager stand-ins on
' loopback ports and runs the module's service for a hotel.
Imports System.IO
Imports System.Threading
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore.DataLayer
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore.EntityObjects
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess

Module Host
    Private ReadOnly ModuleAssembly As Reflection.Assembly = GetType(CLS_ProcessBAL).Assembly

    Function Main(args As String()) As Integer
        Dim front = args.Contains("--front")
        Directory.CreateDirectory("data")
        [GLOBAL].CONFIG = New BusinessLayer.CLS_Config99("Lorvavex")
        [GLOBAL].CONFIG.Read()
        Select Case If(args.Length > 0, args(0), "")
            Case "install"
                StandIns.ModuleInstaller.Install(ModuleAssembly)
                Console.WriteLine("Module installed.")
            Case "run"
                If args.Length < 2 Then Return Usage()
                Run(args(1), front)
            Case "start"
                StandIns.ModuleInstaller.Install(ModuleAssembly)
                Dim pms As New StandIns.PmsServer(Path.Combine("sample", "pms-rooms.txt"))
                pms.Start()
                Dim channel As New StandIns.ChannelServer(File.ReadAllLines(Path.Combine("sample", "channel-hotels.txt")))
                channel.Start()
                LORVAVEX.MINETRA.Satelites.eRevMaxCore.My.MySettings.Default.HTNGEndpoint = channel.Url
                Console.WriteLine("PMS stand-in on 127.0.0.1:{0}, channel manager stand-in at {1}", pms.Port, channel.Url)
                Dim code = LoadSample(pms.Port)
                Run(code, front)
                Console.WriteLine("The channel manager received {0} message(s); the PMS holds {1} reservation(s).", channel.Received.Count, pms.Reservations.Count)
                pms.Stop()
                channel.Stop()
            Case Else
                Return Usage()
        End Select
        Return 0
    End Function

    Private Function Usage() As Integer
        Console.WriteLine("Usage: Host install | run <HotelCode> [--front] | start [--front]")
        Return 1
    End Function

    ''' <summary>Sets the properties named in a file of Name=Value lines.</summary>
    Private Function Fill(Of T As New)(file As String) As T
        Dim obj As New T
        For Each line In IO.File.ReadAllLines(Path.Combine("sample", file)).Where(Function(l) l.Contains("=") AndAlso Not l.StartsWith("#"))
            Dim i = line.IndexOf("="c)
            CallByName(obj, line.Substring(0, i), CallType.Set, line.Substring(i + 1))
        Next
        Return obj
    End Function

    ''' <summary>The sample hotel, its room types, front office and pending work; only the PMS port changes on a later start.</summary>
    Private Function LoadSample(pmsPort As Integer) As String
        Dim hotels As New CLS_HotelTCBAL
        Dim hotel = Fill(Of CLS_HotelTCInfo)("hotel.txt")
        Dim stored = hotels.GetEntityObject(New CLS_HotelTCInfo With {.HotelCode = hotel.HotelCode})
        hotel.PortServer1 = pmsPort.ToString
        hotel.ConnStringFront = New FrontWinForms.Classes.CLS_Utilerias().Codifica_("Data Source=" & Path.GetFullPath(Path.Combine("data", "front.db")))
        hotel.Id = stored.Id
        hotels.Save(hotel)
        If stored.Id = 0 Then
            FrontCore.BusinessLayer.CLS_CONFI_BAL.Seed(New FrontWinForms.Classes.CLS_Utilerias().Decodifica_(hotel.ConnStringFront), Path.Combine("sample", "front-office.txt"))
            For Each line In File.ReadAllLines(Path.Combine("sample", "room-types.txt")).Where(Function(l) Not l.StartsWith("#"))
                Dim f = line.Split("|"c)
                Call New CLS_InvTypeCodeTCDAL().Insert(New CLS_InvTypeCodeTCINFO With {.HotelCode = hotel.HotelCode, .Clave = f(0), .Descripcion = f(1), .Total = f(2), .ClaveFront = f(3)})
            Next
            Call New CLS_ReservacionesTCBAL().Save(Fill(Of CLS_ReservacionesTCINFO)("reservation.txt"))
            Call New CLS_InventarioTCBAL().Save(Fill(Of CLS_InventarioTCINFO)("inventory.txt"))
        End If
        Return hotel.HotelCode
    End Function

    ''' <summary>Runs the service for one hotel and prints its log until Enter is pressed.</summary>
    Private Sub Run(hotelCode As String, front As Boolean)
        MOD_Interfase.InitMessageLogTable()
        Dim service As New CLS_ProcessBAL With {.HotelCode = hotelCode}
        If front Then
            service.startProcess()
        Else
            Call New Thread(AddressOf CType(service, IProcessInterfase).Process) With {.IsBackground = True}.Start()
        End If
        Console.WriteLine("Service running for hotel {0} ({1} mode). Press Enter to stop.", hotelCode, If(front, "back-end", "socket"))
        Dim shown = 0
        Dim printer As New Thread(Sub()
                                      Do
                                          Dim rows = If(front, SqlHelper.ExecuteDatatable("SELECT Fecha, Process FROM BitacoraENC ORDER BY CVE_ENC", [GLOBAL].CONFIG.SystemConnectionString), MOD_Interfase.dtMENSAJES.DefaultView.ToTable(False, "Fecha", "Proceso"))
                                          If rows.Rows.Count < shown Then shown = 0
                                          For i = shown To rows.Rows.Count - 1
                                              Console.WriteLine("{0}  {1}", rows.Rows(i)(0), rows.Rows(i)(1))
                                          Next
                                          shown = rows.Rows.Count
                                          Thread.Sleep(500)
                                      Loop
                                  End Sub) With {.IsBackground = True}
        printer.Start()
        Console.ReadLine()
        service.stopProcess()
        Console.WriteLine("Service stopped.")
    End Sub
End Module
