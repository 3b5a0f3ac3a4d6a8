' Runs a repeating sync loop for one hotel: Process loads the hotel's settings, logs into a
' back-end API and looks up report and book ids by name, then on each pass pushes pending
' reservations and inventory, followed by restrictions, LOS and rate plans. When FrontMinetra is
' true, reservations and inventory are read from back-end reports, written to the hotel's front
' database, and marked done by updating book rows. Otherwise reservations are read through local
' BAL classes, framed with a checksum and sent over a socket, and the number in the reply becomes
' the item's IdPMS. startProcess runs Process on a background thread, and stopProcess cancels the
' token the loop checks. Process must run before any back-end method, because it fills BackEnd,
' HotelInfo and the Id properties they all read. A failed pass is logged, and after ten seconds
' Process starts over.
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess

Namespace BusinessLayer
    Public Class CLS_ProcessBAL
        Implements IProcessInterfase

        ''' <summary>
        ''' Key for every pending-item query and for loading HotelInfo in Process. It must be set
        ''' before startProcess.
        ''' </summary>
        Public Property HotelCode As String
        ''' <summary>
        ''' Read on every pass to choose between the back-end and the local paths for reservations
        ''' and inventory. It is also copied into CLS_InventarioTCBAL and decides whether
        ''' ProcessInventoryBackEnd resets a row's Estatus.
        ''' </summary>
        Public Property FrontMinetra As Boolean
        ''' <summary>
        ''' Passed as the second argument to every SetNewMensaje call. startProcess sets it to True.
        ''' </summary>
        Public Property ServiceWindows As Boolean = False
        ''' <summary>
        ''' IdGetInventarios through IdInventarioGetLastEntity hold report ids taken from the "id"
        ''' column of the report found by name in Process. Each is passed to ExecReportAsync.
        ''' </summary>
        Public Property IdGetInventarios As Integer
        Public Property IdGetHotelInfo As Integer
        Public Property IdGetReservaciones As Integer
        Public Property IdGetProfileF4 As Integer
        Public Property IdInventarioGetLastEntity As Integer
        ''' <summary>
        ''' IdBookMsg through idBookRatePlan hold book keys taken from the "cve_bloq" column in
        ''' Process. They are used with GetBookRowsAsync, CreateRowAsync and UpdateRowAsync.
        ''' </summary>
        Public Property IdBookMsg As Integer
        Public Property IdBookInvType As Integer
        Public Property IdBookReservaciones As Integer
        Public Property IdBookInventario As Integer
        Public Property idBookRatePlan As Integer

        ''' <summary>
        ''' Created by startProcess and aborted by stopProcess. Process leaves this thread at its
        ''' first Await that does not complete at once.
        ''' </summary>
        Private m_Thread As System.Threading.Thread
        ' Cancelled by stopProcess; each run of the loop checks the source it started with.
        Private m_Cancel As New System.Threading.CancellationTokenSource
        ''' <summary>
        ''' Created and logged in by Process. Every back-end method and helper below calls through
        ''' it, so none of them may run before that login.
        ''' </summary>
        Private BackEnd As BackEndCore.CLS_BackEndMinetra
        ''' <summary>
        ''' Loaded once per run in Process. It supplies DefaultRoom, DefaultRatePlan,
        ''' ConnStringFront and IdProyectoFront to the back-end path. ProcessReservaciones declares
        ''' its own local of the same name, which hides this field inside the loop.
        ''' </summary>
        Private HotelInfo As EntityObjects.CLS_HotelTCInfo

        ''' <summary>
        ''' Local reservation path. Each pending reservation for HotelCode is checked for the
        ''' close-without-send cases, given default room and rate codes where its own are unknown,
        ''' then framed and sent to the hotel's server. A positive reservation number in the reply
        ''' is saved and an inventory row is recorded. An error anywhere outside the socket call
        ''' ends the rest of the pass and is rethrown to Process.
        ''' </summary>
        Private Sub ProcessReservaciones()
            Dim Response As String = ""
            Try
                Dim TPV As New CLS_ReservacionesTCBAL
                Dim INFOTIPO As New List(Of EntityObjects.CLS_ReservacionesTCINFO)
                INFOTIPO = TPV.GetReservasPendientes(HotelCode)
                For Each item In INFOTIPO
                    'modify status for cero (0) for cancellation reservation CONS-160
                    If item.Estatus = "3" And item.UniqueID = "0" Then
                        TPV.SetEstatus(item.Id, 0)
                        Continue For
                    End If

                    Dim HotelInfoBAL As New CLS_HotelTCBAL
                    Dim HotelInfo As New EntityObjects.CLS_HotelTCInfo
                    HotelInfo.HotelCode = item.HotelCode
                    ' Loaded per item from the item's own HotelCode, so the defaults and server
                    ' settings come from that item's hotel.
                    HotelInfo = HotelInfoBAL.GetEntityObject(HotelInfo)

                    ' The original codes are kept so that the item can be restored after the send.
                    ' The substituted defaults only shape the message sent and the inventory row.
                    Dim RoomActual As String = item.RoomTypeCode
                    Dim RatePlanActual As String = item.RatePlanCode

                    item.RoomTypeCode = RoomActual
                    item.RatePlanCode = RatePlanActual

                    'Validate
                    Dim BALInvTypeTrans As New CLS_InvTypeCodeTCBAL
                    Dim IsInvTypeCodeExists = BALInvTypeTrans.InvTypeCodeExists(item.HotelCode, item.RoomTypeCode)
                    ' A room type the hotel's inventory types do not know is replaced by the
                    ' hotel's DefaultRoom. Unknown rate plans get DefaultRatePlan in the same way
                    ' below.
                    If Not IsInvTypeCodeExists Then
                        item.RoomTypeCode = HotelInfo.DefaultRoom
                    End If

                    Dim BALRatePlanTrans As New CLS_RatePlanTCBAL
                    Dim IsRatePlanExists = BALRatePlanTrans.RatePlanExists(item.HotelCode, item.RatePlanCode)
                    If Not IsRatePlanExists Then
                        item.RatePlanCode = HotelInfo.DefaultRatePlan
                    End If

                    MOD_Interfase.SetNewMensaje(String.Format("Enviando reserva: {0} HotelCode: {1}", item.UniqueID, item.HotelCode), ServiceWindows)
                    ' A cancellation whose IdPMS is 0 is closed with status 0 and is not sent.
                    If item.Estatus = 3 And item.IdPMS = 0 Then
                        TPV.SetEstatus(item.Id, 0)
                        Continue For
                    End If

                    ' CadenaReservaServer1 builds the message body. AvoidInvalidCharacters2 then
                    ' rewrites one two-character sequence as í before the checksum is taken.
                    Dim ReservationString As String = TPV.CadenaReservaServer1(item)

                    ReservationString = AvoidInvalidCharacters2(ReservationString)

                    ' The frame is the fixed "004 007" prefix, the checksum as ten zero-padded
                    ' digits, the body, and a Chr(020) terminator. A checksum of 1234 is written
                    ' as "0000001234". The checksum covers the body with its accented letters,
                    ' before AvoidInvalidCharacters turns them into # tags.
                    ReservationString = $"004 007 {TPV.CheckSum(ReservationString).ToString("0000000000")} {ReservationString} {Chr(020)}"

                    ' Escapes the whole frame, so every accented letter in the body is sent as a
                    ' #-delimited tag and the frame grows longer.
                    ReservationString = AvoidInvalidCharacters(ReservationString)

                    Try
                        ' Host, port and timeout come from the item's hotel, and TimeOutServer1 is
                        ' converted to Int32. If the send throws, the item is skipped without a
                        ' status change and is sent again on the next pass.
                        Response = LORVAVEX.PROCNASA.BusinessLayer.CLS_Sockets.SimpleMessage(HotelInfo.HostServer1, HotelInfo.PortServer1, Convert.ToInt32(HotelInfo.TimeOutServer1), ReservationString)
                    Catch ex As Exception
                        Continue For
                    End Try

                    'reset
                    item.RoomTypeCode = RoomActual
                    item.RatePlanCode = RatePlanActual

                    ' The reservation number is read from the nine characters starting at index
                    ' 15, trimmed and converted to Integer. For example, "   000123" in that slot
                    ' gives 123. A reply shorter than 24 characters, or non-numeric text in the
                    ' slot, throws and ends the pass.
                    Dim NumReserva As Integer = Response.Substring(15, 9).Trim
                    If NumReserva > 0 Then
                        ' A cancellation keeps its existing IdPMS. Only the other statuses take
                        ' the returned number.
                        If item.Estatus <> 3 Then
                            item.IdPMS = NumReserva
                        End If

                        TPV.Save(item)
                        ' The status drops to 0 only when ResponseInterfase returns non-blank
                        ' text. Otherwise the saved item keeps its status.
                        If Not String.IsNullOrEmpty(TPV.ResponseInterfase(item).Trim()) Then
                            item.Estatus = 0
                            TPV.SetEstatus(item.Id, item.Estatus)
                        End If

                        'Validate
                        Dim BALInvTypeTrans2 As New CLS_InvTypeCodeTCBAL
                        ' The codes were restored just above, so the same check is repeated to
                        ' give the inventory row the same substituted codes that went into the
                        ' message.
                        Dim IsInvTypeCodeExists2 = BALInvTypeTrans2.InvTypeCodeExists(item.HotelCode, item.RoomTypeCode)
                        If Not IsInvTypeCodeExists2 Then
                            item.RoomTypeCode = HotelInfo.DefaultRoom
                        End If

                        Dim BALRatePlanTrans2 As New CLS_RatePlanTCBAL
                        Dim IsRatePlanExists2 = BALRatePlanTrans2.RatePlanExists(item.HotelCode, item.RatePlanCode)
                        If Not IsRatePlanExists2 Then
                            item.RatePlanCode = HotelInfo.DefaultRatePlan
                        End If

                        Dim INVInfo As New EntityObjects.CLS_InventarioTCINFO
                        Dim INVInfoLast As New EntityObjects.CLS_InventarioTCINFO
                        Dim INVBal As New CLS_InventarioTCBAL
                        INVInfoLast = INVBal.GetLastEntity(item.UniqueID)
                        ' A previous inventory row for this UniqueID whose dates or room type
                        ' differ from the reservation is saved again with Estatus 1. The new row
                        ' below is always saved, with Estatus 1 and Count4 0.
                        If INVInfoLast.Id > 0 And (INVInfoLast.Start <> item.Start Or INVInfoLast.Endd <> item.Endd Or INVInfoLast.InvTypeCode <> item.RoomTypeCode) Then
                            INVInfoLast.Estatus = 1
                            INVBal.Save(INVInfoLast)
                        End If

                        INVInfo.HotelCode = item.HotelCode
                        INVInfo.UniqueID = item.UniqueID
                        INVInfo.Target = "Production"
                        INVInfo.Start = item.Start
                        INVInfo.Endd = item.Endd
                        INVInfo.InvTypeCode = item.RoomTypeCode
                        INVInfo.Count4 = 0
                        INVInfo.Estatus = 1
                        INVInfo.MultiId = 0

                        INVBal.Save(INVInfo)

                    ElseIf NumReserva = 0 AndAlso Response.Substring(9, 5).Trim = "-20" Then
                        'No existe la reservacion
                        item.Estatus = 0
                        ' When the number is 0 and the trimmed characters 9 to 13 read "-20", the
                        ' item is closed with status 0 and reported as not found. Any other zero
                        ' reply leaves the item unchanged, so it is sent again on the next pass.
                        TPV.SetEstatus(item.Id, item.Estatus)
                        TPV.ResponseInterfase(item)
                        MOD_Interfase.SetNewMensaje("No se cancel resrava debido a que no se encontro:" & item.UniqueID.ToString, ServiceWindows)
                    End If
                Next

            Catch ex As Exception
                MOD_Interfase.SetNewMensaje("CLS_BoletosBAL.ProcessBoletos::" & ex.Message, ServiceWindows)
                ' Only the message is carried into the new exception. It reaches the handler in
                ' Process, which logs it and restarts.
                Throw New Exception(String.Format("CLS_BoletosBAL.ProcessBoletos: {0}", ex.Message))
            End Try
        End Sub

        ''' <summary>
        ''' FrontMinetra is always set to True here, so a process started this way takes the
        ''' back-end path in Process.
        ''' </summary>
        Public Sub startProcess()
            FrontMinetra = True
            ServiceWindows = True
            m_Thread = New Threading.Thread(AddressOf Process)
            m_Thread.Name = "Subproceso de eRevMax"
            ' As a background thread it does not keep the application alive at shutdown.
            m_Thread.IsBackground = True
            m_Thread.Start()
        End Sub
        ''' <summary>
        ''' Writes a timestamped line both to the console and to a daily file named LOG_yyyyMMdd.txt
        ''' in a LOG folder under the application base directory, creating the folder when needed. A
        ''' failure to write is printed to the console and goes no further.
        ''' </summary>
        Sub Log(message As String)
            Try

                ' Obtener ruta de la carpeta LOG
                Dim logDirectory As String = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LOG")
                Dim logFile As String = System.IO.Path.Combine(logDirectory, $"LOG_{DateTime.Now.ToString("yyyyMMdd")}.txt")

                ' Crear carpeta si no existe
                If Not System.IO.Directory.Exists(logDirectory) Then
                    System.IO.Directory.CreateDirectory(logDirectory)
                End If

                ' Formatear mensaje
                Dim logMessage As String = $"{DateTime.Now.ToString("hh:mm:ss.fff tt")} : {message}{Environment.NewLine}"

                ' Escribir en consola
                Console.WriteLine(logMessage)

                ' Escribir en archivo
                System.IO.File.AppendAllText(logFile, logMessage)

            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
        End Sub

        Public Sub stopProcess()
            ' Once Process has resumed after an Await on another thread, the loop is no longer
            ' running on m_Thread, so it also ends at its next check of the cancelled token. A
            ' later start gets a new token.
            m_Cancel.Cancel()
            ' Process reads the token once, at its start, so the replacement source only affects
            ' runs started after this call.
            m_Cancel = New System.Threading.CancellationTokenSource
            If m_Thread IsNot Nothing Then
                Try
                    m_Thread.Abort()
                Catch ex As Threading.ThreadAbortException

                End Try
            End If
        End Sub

        ''' <summary>
        ''' Local inventory path. Each pending item for HotelCode is passed to ResponseInterfase.
        ''' The whole loop shares one Try, so the first failure skips the remaining items and is
        ''' rethrown to Process.
        ''' </summary>
        Private Sub ProcessInventory()
            Try
                Dim TPV As New CLS_InventarioTCBAL
                TPV.FrontMinetra = FrontMinetra
                For Each item In TPV.GetInventarioPendiente(HotelCode)
                    MOD_Interfase.SetNewMensaje(String.Format("Procesando Inventario: {0} HotelCode: {1}", item.Id, item.HotelCode), ServiceWindows)
                    TPV.ResponseInterfase(item, ServiceWindows)
                    MOD_Interfase.SetNewMensaje("Proceso Inventario Terminado", ServiceWindows)
                Next
            Catch ex As Exception
                MOD_Interfase.SetNewMensaje("Sin Conexión3:" & ex.Message, ServiceWindows)
                Throw New Exception(String.Format("CLS_ProcessBAL.ProcessInventory: {0}", ex.Message))
            End Try
        End Sub

        ''' <summary>
        ''' Unlike ProcessInventory, each restriction has its own Try, so a failed item is reported
        ''' and the loop moves on. An error from GetRestrictionPendiente itself is not caught here
        ''' and reaches Process.
        ''' </summary>
        Private Sub ProcessRestriction()
            Dim TPV As New CLS_RestrictionTCBAL
            For Each item In TPV.GetRestrictionPendiente(HotelCode)
                Try
                    MOD_Interfase.SetNewMensaje(String.Format("Procesando Inventario: {0} HotelCode: {1}", item.Id, item.HotelCode), ServiceWindows)
                    MOD_Interfase.SetNewMensaje("Procesando Restriciones: " & item.Id.ToString, ServiceWindows)
                    TPV.ResponseInterfase(item, ServiceWindows)
                    MOD_Interfase.SetNewMensaje("Proceso Restriciones Terminado", ServiceWindows)
                Catch ex As Exception
                    MOD_Interfase.SetNewMensaje("Sin Conexión4:" & ex.Message, ServiceWindows)
                    Call String.Format("CLS_ProcessBAL.ProcessRestriction: {0}", ex.Message)
                End Try
            Next
        End Sub

        ''' <summary>
        ''' Works like ProcessRestriction, for pending LOS items: a failure on one item is reported
        ''' and the next item is still processed.
        ''' </summary>
        Private Sub ProcessLOS()
            Dim TPV As New CLS_LOSTCBAL
            For Each item In TPV.GetLOSPendiente(HotelCode)
                Try
                    MOD_Interfase.SetNewMensaje(String.Format("Procesando LOS: {0} HotelCode: {1}", item.Id, item.HotelCode), ServiceWindows)

                    MOD_Interfase.SetNewMensaje("Procesando LOS: " & item.Id.ToString, ServiceWindows)
                    TPV.ResponseInterfase(item, ServiceWindows)
                    MOD_Interfase.SetNewMensaje("Proceso LOS Terminado", ServiceWindows)
                Catch ex As Exception
                    MOD_Interfase.SetNewMensaje("Sin Conexión5:" & ex.Message, ServiceWindows)
                    Call String.Format("CLS_ProcessBAL.ProcessLOS: {0}", ex.Message)
                End Try
            Next
        End Sub

        ''' <summary>
        ''' Works like ProcessRestriction, for pending rate plans, with each failure reported per
        ''' item.
        ''' </summary>
        Private Sub ProcessRatePlan()
            Dim TPV As New CLS_RatePlanTCBAL
            For Each item In TPV.GetRatePlanPendiente(HotelCode)
                Try
                    MOD_Interfase.SetNewMensaje(String.Format("Procesando RatePlan: {0} HotelCode: {1}", item.RatePlanCode, item.HotelCode), ServiceWindows)
                    TPV.ResponseInterfase(item, ServiceWindows)
                    MOD_Interfase.SetNewMensaje("Proceso RatePlan Terminado", ServiceWindows)
                Catch ex As Exception
                    MOD_Interfase.SetNewMensaje("Sin Conexión6:" & ex.Message, ServiceWindows)
                    Call String.Format("CLS_ProcessBAL.ProcessRatePlan: {0}", ex.Message)
                End Try
            Next
        End Sub

        ''' <summary>
        ''' The nested Replace calls run from the innermost outward, so Ñ is replaced first and the
        ''' "?" plus ChrW(173) pair last. Each letter becomes a tag: "Año" becomes "A#n#o", and "Ü"
        ''' becomes "#:U#". Replacement text holds only ASCII letters, "#" and ":", so a later step
        ''' never rewrites an earlier step's output. If an exception occurs, ReturnValue is still
        ''' Nothing and Nothing is returned.
        ''' </summary>
        Private Function AvoidInvalidCharacters(OriginalChain As String) As String
            Dim ReturnValue As String
            Try
                ReturnValue = Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(OriginalChain, "Ñ", "#N#"), "ñ", "#n#"), "Á", "#A#"), "É", "#E#"), "Í", "#I#"), "Ó", "#O#"), "Ú", "#U#"), "Ä", "#:A#"), "Ö", "#:O#"), "Ü", "#:U#"), "á", "#a#"), "é", "#e#"), "í", "#i#"), "ó", "#o#"), "ú", "#u#"), "ä", "#:a#"), "ö", "#:o#"), "ü", "#:u#"), "Ã³", "#:o#"), "ß", "#:B#"), "?" & ChrW(173), "#i#")
            Catch ex As Exception
                MOD_Interfase.SetNewMensaje("Sin Conexión5:" & ex.Message, ServiceWindows)
                Call String.Format("CLS_ProcessBAL.AvoidInvalidCharacters: {0}", ex.Message)
            End Try
            Return ReturnValue
        End Function

        ''' <summary>
        ''' Turns the "?" plus ChrW(173) pair into í. In ProcessReservaciones this runs before the
        ''' checksum, and AvoidInvalidCharacters later sends that í as "#i#".
        ''' </summary>
        Private Function AvoidInvalidCharacters2(OriginalChain As String) As String
            Dim ReturnValue As String
            Try
                ReturnValue = Replace(OriginalChain, "?" & ChrW(173), "í")
            Catch ex As Exception
                MOD_Interfase.SetNewMensaje("Sin Conexión5:" & ex.Message, ServiceWindows)
                Call String.Format("CLS_ProcessBAL.AvoidInvalidCharacters2: {0}", ex.Message)
            End Try
            Return ReturnValue
        End Function

        ''' <summary>
        ''' Back-end reservation path. Pending reservations come from the IdGetReservaciones report
        ''' for HotelCode. Each one is checked against the InvTypeCode and RatePlan books, enriched
        ''' with rate plan, profile and front room data, saved into the hotel's front database, and
        ''' then marked with its new IdPMS and status 0, with an inventory row recorded. Only a
        ''' failed front save is skipped per item; any other error ends the pass and is rethrown.
        ''' </summary>
        Private Async Function ProcessReservationBackEnd() As Task
            Try
                Dim TPV As New CLS_ReservacionesTCBAL
                Dim INFOTIPO As List(Of EntityObjects.CLS_ReservacionesTCINFO)

                Dim utilities As New FrontWinForms.Classes.CLS_Utilerias

                Dim paramsRpt As New List(Of Hashtable) From {
                    New Hashtable From {
                        {"name", "@HOTELCODE"},
                        {"value", $"{HotelCode}"}
                    }
                }

                Dim resPendientes = Await BackEnd.ExecReportAsync(IdGetReservaciones, paramsRpt, True)

                ' A Nothing report result ends this pass quietly.
                If IsNothing(resPendientes) Then
                    Exit Function
                End If
                INFOTIPO = TPV.GetEntityObject(resPendientes)

                For Each item In INFOTIPO
                    Dim ratePlanInfo As New EntityObjects.CLS_RatePlanTCINFO
                    Dim profileInfoF4 As New EntityObjects.cls_ProfilesF4TCInfo
                    Dim InvTypeCodeInfo As New EntityObjects.CLS_InvTypeCodeTCINFO
                    Dim FlagRoomType As Boolean = True
                    Dim FlagRatePlan As Boolean = True

                    ' Same close-without-send rule as the local path, applied through the
                    ' reservations book.
                    If item.Estatus = "3" And item.UniqueID = "0" Then
                        Await updateEstatusBackEnd(IdBookReservaciones, item.Id, "Estatus", "0")
                        Continue For
                    End If

                    Dim RoomTypeCode As String = item.RoomTypeCode
                    Dim RatePlanCode As String = item.RatePlanCode

                    item.RoomTypeCode = RoomTypeCode
                    item.RatePlanCode = RatePlanCode

                    ' The room code is quoted with its single quotes doubled, so O'Neil becomes
                    ' 'O''Neil'. HotelCode is inserted without quotes.
                    Dim ValidateInvType = Await BackEnd.GetBookRowsAsync(IdBookInvType, $"HotelCode = {item.HotelCode} and Clave = '{Replace(item.RoomTypeCode, "'", "''")}'", "")
                    If ValidateInvType.count = 0 Then
                        FlagRoomType = False
                        item.RoomTypeCode = HotelInfo.DefaultRoom
                    End If

                    Dim ValidateRatePlan = Await BackEnd.GetBookRowsAsync(idBookRatePlan, $"HotelCode = {item.HotelCode} and RatePlanCode = '{Replace(item.RatePlanCode, "'", "''")}'", "")
                    If ValidateRatePlan.count = 0 Then
                        FlagRatePlan = False
                        item.RatePlanCode = HotelInfo.DefaultRatePlan
                    Else
                        ' The first matching rate plan row supplies NUM_DOC, CveAge and CveCia to
                        ' SetReservaBackEnd. When the default rate plan is used, ratePlanInfo
                        ' stays empty.
                        ratePlanInfo.Id = ValidateRatePlan(0)("NUM_DOC").ToString()
                        ratePlanInfo.CveAge = ValidateRatePlan(0)("CveAge").ToString()
                        ratePlanInfo.CveCia = ValidateRatePlan(0)("CveCia").ToString()
                    End If

                    MOD_Interfase.SetNewMensaje(String.Format("Enviando reserva: {0} HotelCode: {1}", item.ResID_Value, item.HotelCode), ServiceWindows)

                    ' A cancellation with IdPMS 0 is closed with status 0 and not saved to the
                    ' front database.
                    If item.Estatus = 3 And item.IdPMS = 0 Then
                        Await updateEstatusBackEnd(IdBookReservaciones, item.Id, "Estatus", "0")
                        Continue For
                    End If

                    Dim BO = New FrontCore.BusinessLayer.CLS_DB_DATOS_BAL
                    ' With no stored front connection, one is built from IdProyectoFront.
                    ' Otherwise the stored value is decoded. Process stores an encoded string at
                    ' startup when none exists.
                    If String.IsNullOrEmpty(HotelInfo.ConnStringFront.Trim()) Then
                        BO.ConnectionString = utilities.GetConnectionString(False, HotelInfo.IdProyectoFront)
                    Else
                        BO.ConnectionString = utilities.Decodifica_(HotelInfo.ConnStringFront)
                    End If
                    Dim ResInfo As New FrontCore.EntityObjects.CLS_DB_DATOS_Info

                    '***************** Get Reservation Profile
                    Dim paramsRptPr As New List(Of Hashtable) From {
                        New Hashtable From {
                            {"name", "@RESID"},
                            {"value", $"{item.UniqueID}"}
                        }
                    }

                    ' The profile is fetched by the reservation's UniqueID, and its first row
                    ' fills profileInfoF4. When the report returns Nothing, the profile stays
                    ' empty.
                    Dim resProfile = Await BackEnd.ExecReportAsync(IdGetProfileF4, paramsRptPr, True)

                    If Not IsNothing(resProfile) Then
                        profileInfoF4.Id = resProfile(0)("NUM_DOC").ToString()
                        profileInfoF4.UniqueID = resProfile(0)("UniqueID").ToString()
                        profileInfoF4.Type = resProfile(0)("Type").ToString()
                        profileInfoF4.F4 = resProfile(0)("F4").ToString()
                    End If

                    '***************** Validate InvType for get Code Front
                    Dim dataRow = Await BackEnd.GetBookRowsAsync(IdBookInvType, $"HotelCode = {item.HotelCode} and Clave = '{Replace(item.RoomTypeCode, "'", "''")}'", "")

                    ' This lookup filters on the hotel and Clave, and the first matching row is
                    ' taken. A missing column gives 0 instead of text.
                    If dataRow.count > 0 Then
                        InvTypeCodeInfo.ClaveFront = If(dataRow(0)("ClaveFront") Is Nothing, 0, dataRow(0)("ClaveFront").ToString())
                        InvTypeCodeInfo.Clave = If(dataRow(0)("Clave") Is Nothing, 0, dataRow(0)("Clave").ToString())
                    End If
                    '***************** End


                    'Save reservation on Front Tables
                    Dim NumVersion As Integer
                    ' An IdPMS above 0 means the reservation was already numbered. If the front
                    ' table has rows with that numresda, the last of them is the base and
                    ' NumVersion 2 edits it. In every other case NumVersion 1 creates a new
                    ' reservation.
                    If (item.IdPMS > 0) Then
                        ResInfo.numresda = item.IdPMS

                        Dim getReservation As List(Of FrontCore.EntityObjects.CLS_DB_DATOS_Info)
                        getReservation = BO.FindBy(ResInfo, Nothing)
                        If getReservation.Count > 0 Then
                            ResInfo = TPV.SetReservaBackEnd(InvTypeCodeInfo, profileInfoF4, ratePlanInfo, item, getReservation(getReservation.Count - 1))
                            NumVersion = 2
                        Else
                            ResInfo = TPV.SetReservaBackEnd(InvTypeCodeInfo, profileInfoF4, ratePlanInfo, item, ResInfo)
                            NumVersion = 1
                        End If
                    Else
                        ResInfo = TPV.SetReservaBackEnd(InvTypeCodeInfo, profileInfoF4, ratePlanInfo, item, ResInfo)
                        NumVersion = 1
                    End If


                    'Resultados de la creacion de reservas
                    Dim Resultado As String = ""

                    ' SystemConnectionString is shared, process-wide configuration. It points at
                    ' the front database only while the save runs, and the Finally block restores
                    ' it even when Continue For leaves early.
                    Dim constr As String = LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString
                    Try
                        LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString = BO.ConnectionString
                        '***** Creación o actualización en tabla de reservas
                        If ResInfo.numresda = 0 And ResInfo.numregstrda <> "0" Then
                            Dim BORegistro As New FrontCore.BusinessLayer.CLS_DB_DATOS_BAL
                            BORegistro.ConnectionString = BO.ConnectionString
                            Dim RegistroInfo As New FrontCore.EntityObjects.CLS_DB_DATOS_Info
                            RegistroInfo.numregstrda = ResInfo.numregstrda
                            Dim Registros As List(Of FrontCore.EntityObjects.CLS_DB_DATOS_Info) = BORegistro.FindBy(RegistroInfo, Nothing)
                            If Registros.Count > 0 Then
                                ResInfo.numresda = Registros(0).numresda
                                ResInfo.Id = Registros(0).Id
                                NumVersion = 2
                            End If
                        End If
                        ' Guardar_Reserva reports its outcome as text, and the checks below parse
                        ' that text.
                        Resultado = BO.Guardar_Reserva(ResInfo, ResInfo, NumVersion, Nothing, False)
                    Catch ex As Exception
                        ' A failed save is reported and the item keeps its status, so the next
                        ' pass sends it again.
                        MOD_Interfase.SetNewMensaje("CLS_ProcessBAL.ProcessReservationBackEnd: " & ex.Message, ServiceWindows)
                        Continue For
                    Finally
                        LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString = constr
                    End Try

                    'reset values for cadena TC
                    item.RoomTypeCode = RoomTypeCode
                    item.RatePlanCode = RatePlanCode

                    ' Any result without one of the two success phrases closes the item with
                    ' status 0, so it is not retried.
                    If Not (Resultado.Contains("Reservación Generada") Or Resultado.Contains("Reservación Editada")) Then
                        Await updateEstatusBackEnd(IdBookReservaciones, item.Id, "Estatus", "0")
                        MOD_Interfase.SetNewMensaje(String.Concat("No se cancelo la reserva debido a que no se encontro:", item.ResID_Value.ToString), ServiceWindows)
                        Continue For
                    End If

                    'Get and save IdPMS on tablePMS
                    Dim NumReserva As Integer
                    ' The number is the first word after the first colon. "Reservación Generada:
                    ' 4521 ok" gives parts(1) " 4521 ok", then words(0) "4521", so NumReserva is
                    ' 4521. A result with no colon, or a non-numeric first word, throws and ends
                    ' the pass.
                    Dim parts() As String = Resultado.Split(":")
                    Dim words() As String = parts(1).Trim().Split(" ")
                    If parts IsNot Nothing And parts.Count > 0 Then
                        NumReserva = words(0).Trim()
                    End If

                    ' When the parsed number is 0, nothing is updated and the item stays pending.
                    If NumReserva > 0 Then

                        If item.Estatus <> 3 Then
                            item.IdPMS = NumReserva
                        End If

                        ' IdPMS is written as NUMERO before Estatus is set to 0. If that first
                        ' update fails, updateEstatusBackEnd throws and the status is left as it
                        ' was.
                        Await updateEstatusBackEnd(IdBookReservaciones, item.Id, "IdPMS", item.IdPMS.ToString, "NUMERO")

                        Await updateEstatusBackEnd(IdBookReservaciones, item.Id, "Estatus", "0")
                        MOD_Interfase.SetNewMensaje(String.Concat("Reservación Generada: ", item.IdPMS.ToString), ServiceWindows)

                        ' The codes were restored above, and the flags put the defaults back so
                        ' the inventory row matches what was saved to the front database.
                        If Not FlagRoomType Then
                            item.RoomTypeCode = HotelInfo.DefaultRoom
                        End If
                        If Not FlagRatePlan Then
                            item.RatePlanCode = HotelInfo.DefaultRatePlan
                        End If

                        Dim INVInfo As New EntityObjects.CLS_InventarioTCINFO
                        ' Nothing means the report found no earlier inventory row. An earlier row
                        ' whose dates or room type differ is marked with Estatus 1, and the new
                        ' row is created in any case.
                        INVInfo = Await InventarioGetLastEntity(item)
                        If INVInfo IsNot Nothing Then
                            If INVInfo.Id > 0 And (INVInfo.Start <> item.Start Or INVInfo.Endd <> item.Endd Or INVInfo.InvTypeCode <> item.RoomTypeCode) Then
                                Await updateEstatusBackEnd(IdBookInventario, INVInfo.Id, "Estatus", "1")
                            End If
                        End If
                        Await saveInventarioBackend(New EntityObjects.CLS_InventarioTCINFO With {.HotelCode = item.HotelCode, .UniqueID = item.UniqueID, .Target = "Production", .Start = item.Start, .Endd = item.Endd, .InvTypeCode = item.RoomTypeCode, .Count4 = 0, .Estatus = 1, .MultiId = 0})
                    End If

                Next

            Catch ex As Exception
                MOD_Interfase.SetNewMensaje(String.Concat("Sin Conexión:", ex.Message), ServiceWindows)
                Throw New Exception(String.Format("CLS_ProcessBAL.ProcessReservationBackEnd: {0}", ex.Message))
            End Try

        End Function

        ''' <summary>
        ''' Sets one field of row Id in book IdBook. Tipo defaults to TEXTO, and every Estatus
        ''' change made in this class goes through that default. A False response from
        ''' UpdateRowAsync becomes an exception, and every error is rethrown with this method's name
        ''' as a prefix.
        ''' </summary>
        Private Async Function updateEstatusBackEnd(IdBook As Integer, Id As Integer, field As String, value As String, Optional Tipo As String = "TEXTO") As Task
            Try
                Dim dataRow As New List(Of Hashtable) From {
                    New Hashtable From {
                        {"field", field},
                        {"value", value},
                        {"type", Tipo},
                        {"fields", Nothing}
                    }
                }
                Dim fields As New List(Of Hashtable)

                Dim response = Await BackEnd.UpdateRowAsync(IdBook, Id, dataRow, fields)

                If Not response Then
                    Throw New Exception(String.Format("No actualizado: {0} = {1}", field, value))
                End If
            Catch ex As Exception
                Throw New Exception(String.Format("CLS_ProcessBAL.updateEstatusBackEnd: {0}", ex.Message))
            End Try
        End Function


        ''' <summary>
        ''' Maps the first row of the IdInventarioGetLastEntity report for the reservation's
        ''' UniqueID. Columns that are missing become "", and a Nothing report result returns
        ''' Nothing, which the caller checks.
        ''' </summary>
        Private Async Function InventarioGetLastEntity(obj As EntityObjects.CLS_ReservacionesTCINFO) As Task(Of EntityObjects.CLS_InventarioTCINFO)
            Dim item As New EntityObjects.CLS_InventarioTCINFO
            Dim paramsRpt As New List(Of Hashtable) From {
                New Hashtable From {
                    {"name", "@UNIQUEID"},
                    {"value", $"{obj.UniqueID}"}
                }
            }

            Dim resInventarios = Await BackEnd.ExecReportAsync(IdInventarioGetLastEntity, paramsRpt, True)

            If Not IsNothing(resInventarios) Then
                With item
                    .Id = If(resInventarios(0)("NUM_DOC") Is Nothing, "", resInventarios(0)("NUM_DOC").ToString())
                    .Start = If(resInventarios(0)("Start") Is Nothing, "", resInventarios(0)("Start").ToString())
                    .Endd = If(resInventarios(0)("Endd") Is Nothing, "", resInventarios(0)("Endd").ToString())
                    .InvTypeCode = If(resInventarios(0)("InvTypeCode") Is Nothing, "", resInventarios(0)("InvTypeCode").ToString())

                End With
            Else
                Return Nothing
            End If

            Return item

        End Function

        ''' <summary>
        ''' Builds one Hashtable per column, each with field, value and type. Estatus and MultiId
        ''' are typed NUMERO, and every other column, Count4 included, is TEXTO. The row is then
        ''' created in the inventory book.
        ''' </summary>
        Private Async Function saveInventarioBackend(InventInfo As EntityObjects.CLS_InventarioTCINFO) As Task

            Dim row As New List(Of Hashtable) From {
                        New Hashtable From {
                            {"field", "HotelCode"},
                            {"value", InventInfo.HotelCode},
                            {"type", "TEXTO"},
                            {"fields", Nothing}
                        }
                    }
            row.Add(New Hashtable From {
                        {"field", "UniqueID"},
                        {"value", InventInfo.UniqueID},
                        {"type", "TEXTO"},
                        {"fields", Nothing}
                    })
            row.Add(New Hashtable From {
                        {"field", "Target"},
                        {"value", InventInfo.Target},
                        {"type", "TEXTO"},
                        {"fields", Nothing}
                    })
            row.Add(New Hashtable From {
                        {"field", "Start"},
                        {"value", InventInfo.Start},
                        {"type", "TEXTO"},
                        {"fields", Nothing}
                    })
            row.Add(New Hashtable From {
                        {"field", "Endd"},
                        {"value", InventInfo.Endd},
                        {"type", "TEXTO"},
                        {"fields", Nothing}
                    })
            row.Add(New Hashtable From {
                        {"field", "InvTypeCode"},
                        {"value", InventInfo.InvTypeCode},
                        {"type", "TEXTO"},
                        {"fields", Nothing}
                    })
            row.Add(New Hashtable From {
                        {"field", "Count4"},
                        {"value", InventInfo.Count4},
                        {"type", "TEXTO"},
                        {"fields", Nothing}
                    })
            row.Add(New Hashtable From {
                        {"field", "Estatus"},
                        {"value", InventInfo.Estatus.ToString()},
                        {"type", "NUMERO"},
                        {"fields", Nothing}
                    })
            row.Add(New Hashtable From {
                        {"field", "MultiId"},
                        {"value", InventInfo.MultiId.ToString()},
                        {"type", "NUMERO"},
                        {"fields", Nothing}
                    })

            Dim fields As New List(Of Hashtable)

            Dim response = Await BackEnd.CreateRowAsync(IdBookInventario, row, fields)

        End Function


        ''' <summary>
        ''' Back-end inventory path. Each pending row from the IdGetInventarios report that has an
        ''' INVTYPECODE first gets a message row in IdBookMsg. It is then mapped, given DefaultRoom
        ''' if its type is unknown, and handed to ResponseInterfaseBackEnd with the new message id
        ''' and the login token. The numbered SetNewMensaje calls only mark progress, and any error
        ''' ends the pass.
        ''' </summary>
        Private Async Function ProcessInventoryBackEnd() As Task

            Try
                MOD_Interfase.SetNewMensaje("1", ServiceWindows)

                Dim TPV As New CLS_InventarioTCBAL
                TPV.FrontMinetra = FrontMinetra
                Dim paramsRpt As New List(Of Hashtable) From {
                    New Hashtable From {
                        {"name", "@HOTELCODE"},
                        {"value", $"{HotelCode}"}
                    }
                }
                Dim INFOTIPOList = Await BackEnd.ExecReportAsync(IdGetInventarios, paramsRpt, True)

                MOD_Interfase.SetNewMensaje("2", ServiceWindows)


                If Not IsNothing(INFOTIPOList) Then
                    Dim contador = 0
                    MOD_Interfase.SetNewMensaje("3", ServiceWindows)
                    ' The loop bound is the last index, so an empty list gives -1 and the loop
                    ' does not run.
                    Dim len = INFOTIPOList.count - 1
                    For contador = 0 To len

                        Dim inventInfo As New EntityObjects.CLS_InventarioTCINFO
                        inventInfo.Id = INFOTIPOList(contador)("NUM_DOC").ToString()
                        MOD_Interfase.SetNewMensaje("4", ServiceWindows)
                        If Not IsNothing(INFOTIPOList(contador)("INVTYPECODE")) Then

                            Dim InsertReg As Integer

                            ' The message row is created first because its returned id, InsertReg,
                            ' is passed to ResponseInterfaseBackEnd.
                            InsertReg = Await BackEnd.CreateRowAsync(IdBookMsg, New List(Of Hashtable) From {
                                        New Hashtable From {
                                            {"field", "Origen"},
                                            {"value", "InvH"},
                                            {"type", "TEXTO"},
                                            {"fields", Nothing}
                                        }
                                    }, New List(Of Hashtable)
                                    )
                            MOD_Interfase.SetNewMensaje("5" & INFOTIPOList(contador).ToString(), ServiceWindows)

                            inventInfo.HotelCode = INFOTIPOList(contador)("HOTELCODE").ToString()
                            inventInfo.Start = INFOTIPOList(contador)("START").ToString()
                            inventInfo.Endd = INFOTIPOList(contador)("ENDD").ToString()
                            inventInfo.InvTypeCode = INFOTIPOList(contador)("INVTYPECODE").ToString()
                            inventInfo.Count4 = INFOTIPOList(contador)("COUNT4").ToString()
                            inventInfo.Estatus = INFOTIPOList(contador)("ESTATUS").ToString()
                            inventInfo.MultiId = INFOTIPOList(contador)("MULTIID").ToString()

                            MOD_Interfase.SetNewMensaje("6" & String.Format("HotelCode = {0} and Clave = '{1}'", inventInfo.HotelCode, inventInfo.InvTypeCode), ServiceWindows)
                            ' Same lookup and quoting as the reservation path: an unknown room
                            ' type falls back to HotelInfo.DefaultRoom.
                            Dim dataRow = Await BackEnd.GetBookRowsAsync(IdBookInvType, String.Format("HotelCode = {0} and Clave = '{1}'", inventInfo.HotelCode, Replace(inventInfo.InvTypeCode, "'", "''")), "")

                            If dataRow.count = 0 Then
                                inventInfo.InvTypeCode = HotelInfo.DefaultRoom
                            End If
                            MOD_Interfase.SetNewMensaje("7", ServiceWindows)

                            MOD_Interfase.SetNewMensaje(String.Format("Procesando Inventario: {0} HotelCode: {1} Hab: {2} FechaIni:{3} FechaFin: {4}", inventInfo.Id, inventInfo.HotelCode, inventInfo.InvTypeCode, inventInfo.Start, inventInfo.Endd), ServiceWindows)
                            Await TPV.ResponseInterfaseBackEnd(inventInfo, HotelInfo, InsertReg, BackEnd.Token, ServiceWindows)
                            MOD_Interfase.SetNewMensaje("8", ServiceWindows)
                        End If

                        MOD_Interfase.SetNewMensaje("9", ServiceWindows)

                        ' Rows without INVTYPECODE still get Estatus 0 here, even though they were
                        ' not sent.
                        If FrontMinetra Then
                            Dim paramsUpd As New List(Of Hashtable) From {
                                New Hashtable From {
                                    {"field", "Estatus"},
                                    {"value", "0"},
                                    {"type", "NUMERO"},
                                    {"fields", Nothing}
                                }
                            }
                            Dim fieldsRpt As New List(Of Hashtable)

                            MOD_Interfase.SetNewMensaje("10", ServiceWindows)

                            Dim resrpt = Await BackEnd.UpdateRowAsync(IdBookInventario, inventInfo.Id, paramsUpd, fieldsRpt)

                            MOD_Interfase.SetNewMensaje("11", ServiceWindows)
                        End If

                        MOD_Interfase.SetNewMensaje("Proceso Inventario Terminado", ServiceWindows)
                    Next
                End If
            Catch ex As Exception
                MOD_Interfase.SetNewMensaje("Sin Conexión3:" & ex.Message, ServiceWindows)
                Throw New Exception(String.Format("CLS_ProcessBAL.ProcessInventoryBackEnd: {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' As an Async Sub it returns to its caller at the first incomplete Await, so every
        ''' exception must be handled inside it. The order is: load hotel settings, resolve the
        ''' front connection, read the API settings, log in, look up the report and book ids, then
        ''' loop.
        ''' </summary>
        Public Async Sub Process() Implements IProcessInterfase.Process
            ' Captured once, so this run follows the source that existed when it began, and the
            ' retry at the end reads a fresh token.
            Dim Cancel As System.Threading.CancellationToken = m_Cancel.Token
            Try
                Dim HotelInfoBAL As New CLS_HotelTCBAL
                HotelInfo = New EntityObjects.CLS_HotelTCInfo

                Dim utilities As New FrontWinForms.Classes.CLS_Utilerias

                'validate connection front
                MOD_Interfase.SetNewMensaje(String.Format("Obteniendo Configuracion del Hotel_ {0}", HotelCode.ToString), ServiceWindows)
                HotelInfo.HotelCode = HotelCode
                HotelInfo = HotelInfoBAL.GetEntityObject(HotelInfo)
                Dim ConStr As String = ""
                ' A missing stored connection is built from IdProyectoFront and saved encoded, so
                ' later runs and ProcessReservationBackEnd only need to decode it.
                If String.IsNullOrEmpty(HotelInfo.ConnStringFront.Trim) Then
                    ConStr = utilities.GetConnectionString(False, HotelInfo.IdProyectoFront)
                    HotelInfo.ConnStringFront = utilities.Codifica_(ConStr)
                    HotelInfoBAL.Save(HotelInfo)
                Else
                    ConStr = utilities.Decodifica_(HotelInfo.ConnStringFront)
                End If
                Dim backendconfi = New FrontCore.BusinessLayer.CLS_CONFI_BAL
                Dim configi = New FrontCore.EntityObjects.CLS_CONFI_Info
                backendconfi.ConnectionString = ConStr
                ' The front configuration supplies the API address, project, user and encoded
                ' password used for the login.
                configi = backendconfi.GetConfiConfig(Nothing)

                '****************** BackEnd Login Token
                BackEnd = New BackEndCore.CLS_BackEndMinetra
                BackEnd.Uri = configi.urlapi
                Await BackEnd.LoginAsync(configi.idprojectapi, configi.userapi, utilities.Decodifica_(configi.passapi))


                ' Reports are found by exact name and books by desc_doc. The first row of each
                ' result supplies its id.
                Dim rep_inventarios = Await BackEnd.GetReportsAsync("nombre = 'GetInventarioPendiente'")

                Dim rep_hotelinfo = Await BackEnd.GetReportsAsync("nombre = 'GetHotelInfo'")

                Dim rep_reservaciones = Await BackEnd.GetReportsAsync("nombre = 'GetReservasPendientes'")

                Dim rep_profiles = Await BackEnd.GetReportsAsync("nombre = 'GetProfileF4'")

                Dim rep_Inventario = Await BackEnd.GetReportsAsync("nombre = 'InventarioGetLastEntity'")

                Dim rep_Msg = Await BackEnd.GetBooksAsync("desc_doc like 'MsgId'")

                Dim rep_InvTypeCode = Await BackEnd.GetBooksAsync("desc_doc like 'InvTypeCode'")

                Dim rep_Reservation = Await BackEnd.GetBooksAsync("desc_doc like 'Reservaciones'")

                Dim rep_InventariosBook = Await BackEnd.GetBooksAsync("desc_doc like 'Inventario'")

                Dim rep_RatePlan = Await BackEnd.GetBooksAsync("desc_doc like 'RatePlan'")


                ' Only the first two lookups are checked for Nothing. A Nothing from any other
                ' lookup throws when it is indexed, and the handler below treats that as a failed
                ' run.
                If Not IsNothing(rep_inventarios) And Not IsNothing(rep_hotelinfo) Then
                    IdGetInventarios = rep_inventarios(0)("id").ToString()
                    IdGetHotelInfo = rep_hotelinfo(0)("id").ToString()
                    IdGetReservaciones = rep_reservaciones(0)("id").ToString()
                    IdGetProfileF4 = rep_profiles(0)("id").ToString()
                    IdInventarioGetLastEntity = rep_Inventario(0)("id").ToString()
                    IdBookMsg = rep_Msg(0)("cve_bloq").ToString()
                    IdBookInvType = rep_InvTypeCode(0)("cve_bloq").ToString()
                    IdBookReservaciones = rep_Reservation(0)("cve_bloq").ToString()
                    IdBookInventario = rep_InventariosBook(0)("cve_bloq").ToString()
                    idBookRatePlan = rep_RatePlan(0)("cve_bloq").ToString()

                    ' On the back-end path inventory runs before reservations. On the local path
                    ' reservations run first. Restrictions, LOS and rate plans follow on both
                    ' paths.
                    Do While Not Cancel.IsCancellationRequested

                        If FrontMinetra Then
                            Await ProcessInventoryBackEnd()
                            Await ProcessReservationBackEnd()
                        Else
                            ProcessReservaciones()
                            ProcessInventory()

                        End If
                        ProcessRestriction()
                        ProcessLOS()
                        ProcessRatePlan()

                        ' The message table is cleared after every completed pass.
                        MOD_Interfase.ClearMessageTable()
                        ' This is a fixed 10-second pause between passes, and it blocks the thread
                        ' that is running the loop. A stop during the pause ends the loop after it.
                        System.Threading.Thread.Sleep(10000)
                    Loop
                End If
            Catch ex As Threading.ThreadAbortException
            Catch ex As Exception
                ' A failure is written to the event log, the UI messages and the log file, and
                ' then the run waits ten seconds before the retry check.
                LORVAVEX.PROCNASA.BusinessLayer.CLS_EventLog.WriteToEventLog(ex.Message, "Interfase Garberex", EventLogEntryType.Error, "Application")
                MOD_Interfase.SetNewMensaje("Problemas al procesar Intentando de nuevo en 10 Seg.", ServiceWindows)
                LORVAVEX.PROCNASA.BusinessLayer.CLS_EventLog.AppendToLogFile(ex.Message)
                System.Threading.Thread.Sleep(10000)
                ' The retry starts again from configuration and login, unless the process was
                ' stopped. It runs as a new task, so failures do not nest calls on one stack, and
                ' errors rethrown by the processing methods all arrive here.
                If Not Cancel.IsCancellationRequested Then Task.Run(AddressOf Process)
            End Try

        End Sub

    End Class
End Namespace
