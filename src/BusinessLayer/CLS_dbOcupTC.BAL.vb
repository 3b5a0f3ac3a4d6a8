' Defines the "dbOcup" occupancy book, its entry template and its default subset, and moves
' occupancy records between hotel sources and the book's tables. Occupancy comes from two sources.
' SetOcupacion sends a date-range request over a socket to the hotel's server, parses the '#'- and
' '|'-delimited reply into CLS_dbOcupTCINFO objects and bulk-saves them through the DAL.
' SetOcupacion_V2 reads rows from the hotel's front database and only returns them.
' GetOcupacionByGpoHab splits a long range into windows, refreshes each through SetOcupacion, then
' reads the stored rows back filtered by group. Every constructor first fills the process-wide
' CONFIG and gUsuario if they are still empty, so later instances reuse them.
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace BusinessLayer
    ''' <summary>
    ''' Apart from m_EntityObjectDAL, an instance holds no data state, so several instances can be
    ''' created freely; SetOcupacion itself builds a second one just to call MultiSave.
    ''' </summary>
    Public Class CLS_dbOcupTCBAL

#Region "Declaraciones"
        ''' <summary>
        ''' Used as the book's name and description in GetBookStructure and as the key for looking
        ''' up the book id in GetOrCreateDefaultSubset, so renaming it breaks the link to an already
        ''' registered book.
        ''' </summary>
        Public Const BookName As String = "dbOcup"
        ''' <summary>
        ''' Code of the subset that GetOrCreateDefaultSubset looks up first and creates under this
        ''' same code when absent.
        ''' </summary>
        Public Const SubSetName As String = "SubSet-dbOcup"

        ''' <summary>
        ''' Shared only by Save and MultiSave; the read methods each create their own
        ''' CLS_dbOcupTCDAL per call.
        ''' </summary>
        Private m_EntityObjectDAL As New CLS_dbOcupTCDAL
        ''' <summary>
        ''' Stamped on the template built in GetBookStructure.
        ''' </summary>
        Public Const TemplateVersion As String = "4.4.1.7"
        Public Property FrontMinetra As Boolean
#End Region

#Region "Constructor"
        ''' <summary>
        ''' CONFIG is global, so only the first construction that finds it missing, or finds its
        ''' system connection string blank, reads the configuration; every later instance reuses it
        ''' as is.
        ''' </summary>
        Public Sub New()
            'Constructor
            If CONFIG Is Nothing OrElse CONFIG.SystemConnectionString.Trim = "" Then
                CONFIG = New CLS_Config99("Lorvavex")
                With CONFIG
                    .Read()
                    ' Maps the three strings read from the configuration onto the CONN_STRING_*
                    ' slots. Once Read yields a non-blank SystemConnectionString, later
                    ' constructors skip this whole block.
                    .CONN_STRING_SIST = .EstuderConnectionString
                    .CONN_STRING_PASS = .PassConnectionString
                    .CONN_STRING_BOOK = .SystemConnectionString
                    .CLAVE_SISTEMA = "Interfase_eRevMax"
                End With
            End If

            ' The service account from My.Settings is loaded only when no user with a login is
            ' set. If ExistUsuario_ fails, gUsuario stays unset and the next construction tries
            ' again.
            If gUsuario Is Nothing OrElse gUsuario.Login.Trim = "" Then
                If Classes.CLS_USUARIO.ExistUsuario_(My.Settings.ServiceLogin, My.Settings.ServicePassword) Then
                    gUsuario = Classes.CLS_USUARIO.GetUsuaurioByLogin_(My.Settings.ServiceLogin)
                End If
            End If
        End Sub
        ''' <summary>
        ''' _PathLorvavexSys is only used when CONFIG still needs loading; if another instance
        ''' already filled it, the path is ignored.
        ''' </summary>
        Public Sub New(_PathLorvavexSys As String)
            'Constructor
            If CONFIG Is Nothing OrElse CONFIG.SystemConnectionString.Trim = "" Then
                ' Same as the parameterless constructor, except that the configuration is read
                ' from _PathLorvavexSys.
                CONFIG = New CLS_Config99("Lorvavex", _PathLorvavexSys)
                With CONFIG
                    .Read()
                    .CONN_STRING_SIST = .EstuderConnectionString
                    .CONN_STRING_PASS = .PassConnectionString
                    .CONN_STRING_BOOK = .SystemConnectionString
                    .CLAVE_SISTEMA = "Interfase_eRevMax"
                End With
            End If

            If gUsuario Is Nothing OrElse gUsuario.Login.Trim = "" Then
                If Classes.CLS_USUARIO.ExistUsuario_(My.Settings.ServiceLogin, My.Settings.ServicePassword) Then
                    gUsuario = Classes.CLS_USUARIO.GetUsuaurioByLogin_(My.Settings.ServiceLogin)
                End If
            End If
        End Sub
#End Region

#Region "Métodos Públicos"
        ''' <summary>
        ''' Builds the book's twelve entry fields in a single vertical column at X 5, width 112, all
        ''' optional, editable, visible and in section "E".
        ''' </summary>
        Public Function GetTemplateFieldCollection() As CLS_Template_Field_Collection
            Dim lc As New CLS_Template_Field_Collection
            Dim lf As New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            Dim margen_y As Double = 5
            Dim delta_y As Double = 20
            Dim tabIndex As Double = 0
            Dim SubtabIndex As Double = 5

            ' The Y position and tab index grow before each field is added, so the first field
            ' (Fecha) sits at Y 25 with tab 5, and field n at Y 5+20n with tab 5n, ending with
            ' HotelCode at Y 245 and tab 60.
            margen_y = margen_y + delta_y
            tabIndex = tabIndex + SubtabIndex
            'BaseField =1 --> Encabezado
            lf = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            ' Only Fecha sets BaseField; every other field keeps whatever default
            ' CLS_Template_Fields gives it.
            lf.BaseField = 1
            lf.Coord_X = 5
            lf.Coord_Y = margen_y
            lf.Description = "Fecha"
            lf.FieldName = "Fecha"
            lf.FieldType = "FECHA"
            lf.isMandatory = False
            lf.TabIndex = tabIndex
            lf.Width = 112
            lf.Hide = False
            lf.Length = 500
            lf.Read_Only = False
            lf.DefaultValue = ""
            lf.SectionType = "E"
            lf.ActualizaChecka = True
            lc.Add(lf)

            margen_y = margen_y + delta_y
            tabIndex = tabIndex + SubtabIndex
            'BaseField =1 --> Encabezado
            lf = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            lf.Coord_X = 5
            lf.Coord_Y = margen_y
            lf.Description = "Hab"
            lf.FieldName = "Hab"
            lf.FieldType = "TEXTO"
            lf.isMandatory = False
            lf.TabIndex = tabIndex
            lf.Width = 112
            lf.Hide = False
            lf.Length = 500
            lf.Read_Only = False
            lf.DefaultValue = ""
            lf.SectionType = "E"
            lf.ActualizaChecka = True
            lc.Add(lf)

            margen_y = margen_y + delta_y
            tabIndex = tabIndex + SubtabIndex
            'BaseField =1 --> Encabezado
            lf = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            lf.Coord_X = 5
            lf.Coord_Y = margen_y
            lf.Description = "Gpo"
            lf.FieldName = "Gpo"
            lf.FieldType = "TEXTO"
            lf.isMandatory = False
            lf.TabIndex = tabIndex
            lf.Width = 112
            lf.Hide = False
            lf.Length = 500
            lf.Read_Only = False
            lf.DefaultValue = ""
            lf.SectionType = "E"
            lf.ActualizaChecka = True
            lc.Add(lf)

            margen_y = margen_y + delta_y
            tabIndex = tabIndex + SubtabIndex
            'BaseField =1 --> Encabezado
            lf = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            lf.Coord_X = 5
            lf.Coord_Y = margen_y
            lf.Description = "TotHab"
            lf.FieldName = "TotHab"
            lf.FieldType = "NUMERO"
            lf.isMandatory = False
            lf.TabIndex = tabIndex
            lf.Width = 112
            lf.Hide = False
            lf.Length = 500
            lf.Read_Only = False
            lf.DefaultValue = ""
            lf.SectionType = "E"
            lf.ActualizaChecka = True
            ' The eight numeric fields, TotHab through Bloq, get the letters A to H in order; the
            ' date and text fields get no letter.
            lf.Letter = "A"
            lc.Add(lf)

            margen_y = margen_y + delta_y
            tabIndex = tabIndex + SubtabIndex
            lf = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            lf.Coord_X = 5
            lf.Coord_Y = margen_y
            lf.Description = "Inic"
            lf.FieldName = "Inic"
            lf.FieldType = "NUMERO"
            lf.isMandatory = False
            lf.TabIndex = tabIndex
            lf.Width = 112
            lf.Hide = False
            lf.Length = 500
            lf.Read_Only = False
            lf.DefaultValue = ""
            lf.SectionType = "E"
            lf.ActualizaChecka = True
            lf.Letter = "B"
            lc.Add(lf)

            margen_y = margen_y + delta_y
            tabIndex = tabIndex + SubtabIndex
            lf = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            lf.Coord_X = 5
            lf.Coord_Y = margen_y
            lf.Description = "Entr"
            lf.FieldName = "Entr"
            lf.FieldType = "NUMERO"
            lf.isMandatory = False
            lf.TabIndex = tabIndex
            lf.Width = 112
            lf.Hide = False
            lf.Length = 500
            lf.Read_Only = False
            lf.DefaultValue = ""
            lf.SectionType = "E"
            lf.ActualizaChecka = True
            lf.Letter = "C"
            lc.Add(lf)

            margen_y = margen_y + delta_y
            tabIndex = tabIndex + SubtabIndex
            lf = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            lf.Coord_X = 5
            lf.Coord_Y = margen_y
            lf.Description = "Sali"
            lf.FieldName = "Sali"
            lf.FieldType = "NUMERO"
            lf.isMandatory = False
            lf.TabIndex = tabIndex
            lf.Width = 112
            lf.Hide = False
            lf.Length = 500
            lf.Read_Only = False
            lf.DefaultValue = ""
            lf.SectionType = "E"
            lf.ActualizaChecka = True
            lf.Letter = "D"
            lc.Add(lf)

            margen_y = margen_y + delta_y
            tabIndex = tabIndex + SubtabIndex
            lf = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            lf.Coord_X = 5
            lf.Coord_Y = margen_y
            lf.Description = "Cier"
            lf.FieldName = "Cier"
            lf.FieldType = "NUMERO"
            lf.isMandatory = False
            lf.TabIndex = tabIndex
            lf.Width = 112
            lf.Hide = False
            lf.Length = 500
            lf.Read_Only = False
            lf.DefaultValue = ""
            lf.SectionType = "E"
            lf.ActualizaChecka = True
            lf.Letter = "E"
            lc.Add(lf)

            margen_y = margen_y + delta_y
            tabIndex = tabIndex + SubtabIndex
            lf = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            lf.Coord_X = 5
            lf.Coord_Y = margen_y
            lf.Description = "Disp"
            lf.FieldName = "Disp"
            lf.FieldType = "NUMERO"
            lf.isMandatory = False
            lf.TabIndex = tabIndex
            lf.Width = 112
            lf.Hide = False
            ' From Disp onward, HotelCode included, Length is 50 instead of the 500 used by the
            ' earlier fields.
            lf.Length = 50
            lf.Read_Only = False
            lf.DefaultValue = ""
            lf.SectionType = "E"
            lf.ActualizaChecka = True
            lf.Letter = "F"
            lc.Add(lf)

            margen_y = margen_y + delta_y
            tabIndex = tabIndex + SubtabIndex
            lf = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            lf.Coord_X = 5
            lf.Coord_Y = margen_y
            lf.Description = "Ocup"
            lf.FieldName = "Ocup"
            lf.FieldType = "NUMERO"
            lf.isMandatory = False
            lf.TabIndex = tabIndex
            lf.Width = 112
            lf.Hide = False
            lf.Length = 50
            lf.Read_Only = False
            lf.DefaultValue = ""
            lf.SectionType = "E"
            lf.ActualizaChecka = True
            lf.Letter = "G"
            lc.Add(lf)

            margen_y = margen_y + delta_y
            tabIndex = tabIndex + SubtabIndex
            lf = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            lf.Coord_X = 5
            lf.Coord_Y = margen_y
            lf.Description = "Bloq"
            lf.FieldName = "Bloq"
            lf.FieldType = "NUMERO"
            lf.isMandatory = False
            lf.TabIndex = tabIndex
            lf.Width = 112
            lf.Hide = False
            lf.Length = 50
            lf.Read_Only = False
            lf.DefaultValue = ""
            lf.SectionType = "E"
            lf.ActualizaChecka = True
            lf.Letter = "H"
            lc.Add(lf)

            margen_y = margen_y + delta_y
            tabIndex = tabIndex + SubtabIndex
            lf = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            lf.Coord_X = 5
            lf.Coord_Y = margen_y
            ' Holds the hotel code that SetOcupacion and SetOcupacion_V2 copy onto every record.
            lf.Description = "HotelCode"
            lf.FieldName = "HotelCode"
            lf.FieldType = "TEXTO"
            lf.isMandatory = False
            lf.TabIndex = tabIndex
            lf.Width = 112
            lf.Hide = False
            lf.Length = 50
            lf.Read_Only = False
            lf.DefaultValue = ""
            lf.SectionType = "E"
            lf.ActualizaChecka = True
            lc.Add(lf)
            Return lc
        End Function
        ''' <summary>
        ''' Assembles the registration data for the book: a header/detail table pair, the template
        ''' from GetTemplateFieldCollection and TemplateVersion, all tied to AssemblyName as the
        ''' owning module.
        ''' </summary>
        Public Function GetBookStructure(AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
            Dim BookStruct As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure = Nothing
            Try

                Dim BookInfo As New eBook.EntityObjects.CLS_BookInfo
                BookInfo.Description = BookName
                ' The header table dbOcupENC and the detail table dbOcupDET are what the book
                ' structure points to; the DAL must use the same names.
                BookInfo.HeaderTableName = "dbOcupENC"
                BookInfo.DetailTableName = "dbOcupDET"
                BookInfo.Name = BookName
                BookInfo.IsForModule = True
                BookInfo.ModuleName = AssemblyName

                Dim Template As New eBook.BusinessLayer.CLS_Template
                Template.Description = BookName
                Template.Fields = GetTemplateFieldCollection()
                Template.Version = TemplateVersion

                BookStruct = New CoreFoundation.eBook.BusinessLayer.CLS_BookStructure(AssemblyName, BookInfo, "Book para el registro de Ocupacion", Template)
            Catch ex As Exception
                ' The failure is rethrown with a prefixed message, and the original exception is
                ' kept as InnerException.
                Throw New Exception(String.Format("CLS_InventarioTCBAL.GetBookStructure: {0}", ex.Message), ex)
            End Try
            Return BookStruct

        End Function

        ''' <summary>
        ''' Asks the license service's back-end endpoint for the project with this id, then turns
        ''' its eBook server, user, password and database into a SQL connection string via
        ''' SqlHelper.
        ''' </summary>
        Public Function GetConnectionString_ProyectoFront(IdProyectoFront As Integer) As String
            Dim svcProxy As New CoreFoundation.Chk_Net.BusinessLayer.CLS_LicenseServiceProxy With {
                .ActiveService = CoreFoundation.Chk_Net.BusinessLayer.CLS_LicenseServiceProxy.eActiveService.BackEnd_Service
            }
            Dim ProjectInfo As CoreFoundation.CHK_NET.EntityObjects.CLS_ProjectInfo
            ProjectInfo = svcProxy.GetProject(IdProyectoFront)
            Dim SysConnnectionString As String = SqlHelper.BuildSQLConnectionString(ProjectInfo.EbookServer, ProjectInfo.EbookUser, ProjectInfo.EbookPassword, ProjectInfo.EbookDatabase)

            ProjectInfo = Nothing
            Return SysConnnectionString
        End Function

        ''' <summary>
        ''' Reads one record by id through a fresh DAL instance.
        ''' </summary>
        Public Function GetEntityObject(Id As Integer) As EntityObjects.CLS_dbOcupTCINFO
            Dim oOcupDAL As CLS_dbOcupTCDAL
            Try
                oOcupDAL = New CLS_dbOcupTCDAL
                Return oOcupDAL.GetEntityObject(Id)
            Catch ex As Exception
                Dim msg As String
                msg = String.Format("CLS_InventarioTCBAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(msg)
                ' Only the message text reaches the caller; the original exception is not attached
                ' as inner.
                Throw New Exception(msg)
            End Try

        End Function
        ''' <summary>
        ''' Inserts or updates one record and returns its id either way: the new id from Insert, or
        ''' the existing Id after Update.
        ''' </summary>
        Public Function Save(EntityObject As EntityObjects.CLS_dbOcupTCINFO) As Integer
            Dim newId As Integer = 0
            Try
                If Not EntityObject Is Nothing Then
                    ' An Id of 0 marks a record that has never been stored.
                    If EntityObject.Id = 0 Then
                        'Inserto
                        newId = m_EntityObjectDAL.Insert(EntityObject)
                    Else
                        'actualizo
                        m_EntityObjectDAL.Update(EntityObject)
                        newId = EntityObject.Id
                    End If
                    Return newId
                Else
                    ' This exception is caught by the method's own Catch, so callers see it with
                    ' the "CLS_dbOcupTCDAL.Save:" prefix.
                    Throw New Exception("No recibí el parámetro correcto para guardar los datos.")
                End If

            Catch ex As Exception

                Dim msg As String
                msg = String.Format("CLS_dbOcupTCDAL.Save: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function
        ''' <summary>
        ''' Passes the whole list, the date range and the hotel code to the DAL in one call and
        ''' returns the DAL's Boolean result unchanged.
        ''' </summary>
        Public Function MultiSave(EntityObject As List(Of EntityObjects.CLS_dbOcupTCINFO), fechaIni As Date, fechaFin As Date, HotelCode As String) As Boolean
            Try
                Return m_EntityObjectDAL.MultiSave(EntityObject, fechaIni, fechaFin, HotelCode)
            Catch ex As Exception
                Dim msg As String
                msg = String.Format("CLS_dbOcupTCDAL.Save: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function
        ''' <summary>
        ''' Fetches occupancy for one hotel over a date range from the hotel's socket server and
        ''' stores it. It does nothing when the hotel code has no record with an Id above 0.
        ''' </summary>
        Public Sub SetOcupacion(HotelCode As String, fhaInicial As Date, fhaFinal As Date, ServiceWindows As Boolean)
            Dim oHotelBAL As New CLS_HotelTCBAL
            Dim oHotelInfo As New EntityObjects.CLS_HotelTCInfo

            oHotelInfo.HotelCode = HotelCode
            ' The hotel record supplies the host, port and timeout of server 1 used below.
            oHotelInfo = oHotelBAL.GetEntityObject(oHotelInfo)
            SetNewMensaje(String.Format("Obteniendo Ocupacion HotelCode: {0}", oHotelInfo.HotelCode), ServiceWindows) 'BajaLog 13-Jun-2024
            If (oHotelInfo.Id > 0) Then
                ' The end date sent to the server is one day past fhaFinal; a final date on the
                ' last day of a month therefore goes out as the first of the next month.
                Dim fhaFin As Date = DateAdd(DateInterval.Day, 1, fhaFinal)
                Dim msgResult As String
                ' Request layout: "002 026", the start and end dates each as four-digit year plus
                ' two-digit month and day with no separators, then "1 PGRL" and the Chr(20)
                ' terminator from Parametros(6).
                Dim Mensaje As String = "002 026 {0}{1}{2} {3}{4}{5} 1 PGRL{6}"
                Dim Parametros(6) As Object
                Parametros(0) = fhaInicial.Year.ToString("0000")
                Parametros(1) = fhaInicial.Month.ToString("00")
                Parametros(2) = fhaInicial.Day.ToString("00")
                Parametros(3) = fhaFin.Year.ToString("0000")
                Parametros(4) = fhaFin.Month.ToString("00")
                Parametros(5) = fhaFin.Day.ToString("00")
                Parametros(6) = Chr(20)
                Mensaje = String.Format(Mensaje, Parametros)
                'Envio el primer mensaje para obtener la clave de servicio
                SetNewMensaje(Mensaje, True)
                ' The port and timeout fields are converted to Integer here, so non-numeric values
                ' in the hotel record throw before anything is sent.
                msgResult = CLS_Sockets.MultipleMessage(oHotelInfo.HostServer1, CInt(oHotelInfo.PortServer1), Convert.ToInt32(oHotelInfo.TimeOutServer1), Mensaje)
                Dim ocupBal As New CLS_dbOcupTCBAL
                ' Chr(20) is removed from the whole reply, which is then split into records on
                ' '#'; inside each record the fields are split on '|'.
                Dim Mensaje_Result() As String = msgResult.Replace(Chr(20), "").Split("#")
                Dim c As Integer = 1
                Dim li As String = Mensaje_Result.Length.ToString
                Dim lMsgParam() As String
                Dim oColl As New List(Of EntityObjects.CLS_dbOcupTCINFO)
                For Each MsgItem As String In Mensaje_Result
                    lMsgParam = MsgItem.Split("|")
                    ' The record whose first field is exactly "002 126 FECHA" is the reply header
                    ' and is skipped; every other record is parsed as data.
                    If lMsgParam(0) <> "002 126 FECHA" Then
                        Dim oOcup As New EntityObjects.CLS_dbOcupTCINFO
                        ' The first field must start with eight digits: characters 0–3 are the
                        ' year, 4–5 the month and 6–7 the day, joined with hyphens before
                        ' Date.Parse.
                        Dim fecha As String = String.Format("{0}-{1}-{2}", lMsgParam(0).Substring(0, 4), lMsgParam(0).Substring(4, 2), lMsgParam(0).Substring(6, 2))
                        oOcup.Fecha = Date.Parse(fecha)
                        oOcup.Hab = lMsgParam(1)
                        oOcup.Gpo = lMsgParam(2)
                        ' Fields 3 to 10 must convert with CDbl, which uses the current culture's
                        ' decimal separator. A data record with fewer than eleven fields throws
                        ' IndexOutOfRangeException, which is not caught in this method.
                        oOcup.TotHab = CDbl(lMsgParam(3))
                        oOcup.Inic = CDbl(lMsgParam(4))
                        oOcup.Entr = CDbl(lMsgParam(5))
                        oOcup.Sali = CDbl(lMsgParam(6))
                        oOcup.Cier = CDbl(lMsgParam(7))
                        oOcup.Disp = CDbl(lMsgParam(8))
                        oOcup.Ocup = CDbl(lMsgParam(9))
                        oOcup.Bloq = CDbl(lMsgParam(10))
                        oOcup.HotelCode = HotelCode

                        oColl.Add(oOcup)
                    End If
                    c += 1
                Next
                ' The save uses the requested fhaFinal, not the one-day-extended fhaFin that was
                ' sent to the server.
                ocupBal.MultiSave(oColl, fhaInicial, fhaFinal, HotelCode)
            End If
        End Sub
        ''' <summary>
        ''' Reads occupancy for one room class of a hotel straight from the hotel's front database
        ''' and returns it without saving. When HotelInfo.Id is not above 0, control reaches End
        ''' Function and the caller gets Nothing.
        ''' </summary>
        Public Function SetOcupacion_V2(HotelInfo As EntityObjects.CLS_HotelTCInfo, Grupo As String, fhaInicial As Date, fhaFinal As Date, ServiceWindows As Boolean) As List(Of EntityObjects.CLS_dbOcupTCINFO)
            Call SetNewMensaje(String.Format("Obteniendo Ocupacion HotelCode: {0} Hab: {1}", HotelInfo.HotelCode, Grupo), ServiceWindows) 'BajaLog 13-Jun-2024
            If (HotelInfo.Id > 0) Then
                Dim fhaFin As Date = DateAdd(DateInterval.Day, 1, fhaFinal)
                Dim oColl As New List(Of EntityObjects.CLS_dbOcupTCINFO)

                Dim Data As New DataTable
                Dim oOcupBAL As New FrontCore.BusinessLayer.CLS_DB_OCUP_BAL
                Dim Utilerias As New FrontWinForms.Classes.CLS_Utilerias

                ' ConnStringFront is stored encoded and has to pass through Decodifica_ before
                ' CLS_DB_OCUP_BAL can use it.
                oOcupBAL.ConnectionString = Utilerias.Decodifica_(HotelInfo.ConnStringFront)
                Dim DetailRow() As DataRow
                ' All rows for the range are fetched first, and only then filtered by room class
                ' below.
                Data = oOcupBAL.GetOcupByFecha(fhaInicial, fhaFinal)
                ' Single quotes in Grupo are doubled so the value stays inside the DataTable
                ' filter literal. For example, O'K becomes CLAVE = 'O''K'. A Nothing Grupo becomes
                ' an empty string and matches only an empty CLAVE.
                DetailRow = Data.Select(String.Format("CLAVE = '{0}'", If(Grupo, "").Replace("'", "''")))

                For i = 0 To DetailRow.Length - 1
                    'fecha, clave aplica para habitacion, hab grupo de habitacion, entr entradas, HAB numero de habitaciones en la categoria
                    '                                                       disp,inic,entr,sali,cier,ocup 23-Nov-2022
                    Dim RowDet As DataRow = DetailRow(i)
                    Dim ocup As New EntityObjects.CLS_dbOcupTCINFO
                    ocup.Fecha = RowDet.Item("fecha")
                    ocup.Hab = RowDet.Item("clave".ToUpper)
                    ' A blank Gpo column falls back to the CLAVE value, so Gpo is never left empty
                    ' for rows that have a CLAVE.
                    ocup.Gpo = If(String.IsNullOrEmpty(RowDet.Item("Gpo").ToString.Trim), RowDet.Item("clave".ToUpper), RowDet.Item("Gpo"))
                    ' These assignments rely on implicit conversion from the column values, so a
                    ' DBNull in any of them throws instead of yielding zero.
                    ocup.TotHab = RowDet.Item("HAB")
                    ocup.Inic = RowDet.Item("inic".ToUpper)
                    ocup.Entr = RowDet.Item("entr".ToUpper)
                    ocup.Sali = RowDet.Item("sali".ToUpper)
                    ocup.Cier = RowDet.Item("cier".ToUpper)
                    ocup.Disp = RowDet.Item("DISP")
                    ocup.Ocup = RowDet.Item("OCUP")
                    ocup.HotelCode = HotelInfo.HotelCode
                    oColl.Add(ocup)
                Next
                ' Bloq is not filled from this source, so it keeps the entity's default value.
                Return oColl
            End If

        End Function

        ''' <summary>
        ''' Refreshes the stored occupancy for the hotel in windows through SetOcupacion, then
        ''' returns the stored rows for Grupo over the whole original range. Each window is fetched
        ''' for every group of the hotel; Grupo only filters the final read.
        ''' </summary>
        Public Function GetOcupacionByGpoHab(HotelCode As String, Grupo As String, FhaInicial As Date, FhaFinal As Date, ServiceWindows As Boolean) As List(Of EntityObjects.CLS_dbOcupTCINFO)
            Dim oOcupDAL As New CLS_dbOcupTCDAL
            Try
                ' Each window spans 16 days. For a range from day 1 to day 40, the loop fetches
                ' days 1–16 and 17–32; 33+15 = 48 is not before 40, so the closing call covers
                ' days 33–40.
                Dim SigFhaFinal As Date = DateAdd(DateInterval.Day, 15, FhaInicial)
                Dim FhaInicialOrigen As Date = FhaInicial
                While SigFhaFinal < FhaFinal
                    SetOcupacion(HotelCode, FhaInicial, SigFhaFinal, ServiceWindows)
                    FhaInicial = DateAdd(DateInterval.Day, 1, SigFhaFinal)
                    SigFhaFinal = DateAdd(DateInterval.Day, 15, FhaInicial)
                End While
                ' This call always runs, so a range of 16 days or less, or one whose end is before
                ' its start, becomes a single request.
                SetOcupacion(HotelCode, FhaInicial, FhaFinal, ServiceWindows)
                ' FhaInicial has been moved forward by the loop, so the saved original start is
                ' used for the read-back.
                Return oOcupDAL.GetOcupacionByGpoHab(HotelCode, Grupo, FhaInicialOrigen, FhaFinal)
            Catch ex As Exception
                Dim msg As String
                msg = String.Format("GetOcupacionByGpoHab.Save: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function
        ''' <summary>
        ''' Passes straight through to SetOcupacion_V2, so nothing is saved, and the result is
        ''' Nothing when the hotel's Id is not above 0.
        ''' </summary>
        Public Function GetOcupacionByGpoHab_BackEnd(HotelInfo As EntityObjects.CLS_HotelTCInfo, Grupo As String, FhaInicial As Date, FhaFinal As Date, ServiceWindows As Boolean) As List(Of EntityObjects.CLS_dbOcupTCINFO)
            Dim oOcupDAL As New CLS_dbOcupTCDAL
            Try
                Return SetOcupacion_V2(HotelInfo, Grupo, FhaInicial, FhaFinal, ServiceWindows)
            Catch ex As Exception
                Dim msg As String
                msg = String.Format("GetOcupacionByGpoHab.Save: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function
        ''' <summary>
        ''' Looks a record up by the values carried in Obj, through a fresh DAL instance; which
        ''' fields the DAL matches on is decided there.
        ''' </summary>
        Public Function GetEntityObject(Obj As EntityObjects.CLS_dbOcupTCINFO) As EntityObjects.CLS_dbOcupTCINFO
            Dim oOcupDal As New CLS_dbOcupTCDAL
            Try
                Return oOcupDal.GetEntityObject(Obj)
            Catch ex As Exception
                Dim msg As String
                msg = String.Format("CLS_dbOcupTCDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function
        ''' <summary>
        ''' Returns the subset stored under SubSetName, or creates and saves it against the dbOcup
        ''' book when it does not exist yet.
        ''' </summary>
        Public Function GetOrCreateDefaultSubset() As eBook.EntityObjects.InternalBooks.CLS_SubsetInfo
            Dim SubSetInfo As eBook.EntityObjects.InternalBooks.CLS_SubsetInfo = Nothing
            Dim oSubSetBal As New eBook.BusinessLayer.InternalBooks.CLS_SubSet
            Dim oCurrentSubSet As eBook.EntityObjects.InternalBooks.CLS_SubsetInfo = oSubSetBal.GetSubSetConfiguration(SubSetName)
            If Not oCurrentSubSet Is Nothing Then
                SubSetInfo = oCurrentSubSet
            Else
                'Creo el Subset de acuerdo a la configuracion actual
                Dim oSubSet As eBook.EntityObjects.InternalBooks.CLS_SubsetInfo

                Dim oBalBook As New CoreFoundation.eBOOK.BusinessLayer.CLS_Book
                Dim BookId As Integer = oBalBook.GetId(BookName)
                ' The subset can only be created once the book named BookName has an id; otherwise
                ' the method returns Nothing and a later call tries again.
                If BookId > 0 Then
                    oSubSet = New eBook.EntityObjects.InternalBooks.CLS_SubsetInfo
                    oSubSet.AllowEdit = True
                    oSubSet.AllowNew = True
                    oSubSet.Code = SubSetName
                    oSubSet.DisplayEmailButton = False
                    oSubSet.DisplayExcelButton = True
                    oSubSet.DisplayPreviewButton = True
                    oSubSet.SourceId = BookId
                    oSubSet.SourceType = eBook.EntityObjects.InternalBooks.CLS_SubsetInfo.eSubSetSourceType.eBook
                    oSubSet.Title = "Registros de Ocupación"

                    ' The id returned by Save is written back so the returned object matches the
                    ' stored subset.
                    oSubSet.Id = oSubSetBal.Save(oSubSet)
                    SubSetInfo = oSubSet

                End If

            End If
            Return SubSetInfo
        End Function

        ''' <summary>
        ''' Any exception is rethrown with the method name.
        ''' </summary>
        Public Function GetOcupacionByCierre(HotelCode As String, Gpo As String, Fhainicial As Date, FhaFinal As Date) As List(Of EntityObjects.CLS_dbOcupTCINFO)
            Dim oOcupDAL As New CLS_dbOcupTCDAL
            Try
                ' Unlike GetOcupacionByGpoHab, this reads the stored data as it is; nothing is
                ' fetched from the hotel first.
                Return oOcupDAL.GetOcupacionByCierre(HotelCode, Gpo, Fhainicial, FhaFinal)
            Catch ex As Exception
                Throw New Exception(String.Format("CLS_dbOcupTCBAL.GetOcupacionByCierre: {0}", ex.Message))
            End Try
        End Function
#End Region

    End Class
End Namespace
