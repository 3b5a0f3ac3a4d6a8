' Defines the business-layer entry point for the "LOS" book: it describes the book's fields and
' structure, reads and saves its records, and sends a record to a remote endpoint as an XML
' message. Both constructors first fill in the shared [GLOBAL] configuration and service user if
' they are missing, and every later call depends on that shared state. In ResponseInterfase, a
' record is filled into a resource template with the hotel's credentials and a fresh message id.
' The template is then posted over HTTP, and the record's status is reset and saved once an answer
' arrives. The subset and help routines expect the book and its template to be registered already,
' since they look both up by name.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore.DataLayer
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore.EntityObjects
Imports LORVAVEX.PROCNASA
Namespace BusinessLayer
''' <summary>
''' Book-level operations for LOS records. BookName is the single key that ties together the book,
''' its subset title, the message-id origin and the payload passed to SaveXML.
''' </summary>
Public Class CLS_LOSTCBAL
    ''' <summary>
    ''' Serves as the book's name and description, the subset title, the Origen of each message id
    ''' and the first argument to SaveXML.
    ''' </summary>
    Public Const BookName As String = "LOS"
    ''' <summary>
    ''' The subset code that GetOrCreateDefaultSubset searches for first and assigns when it has to
    ''' create the subset.
    ''' </summary>
    Public Const SubSetName As String = "SubSet-LOS"
#Region "Construtores"
    ''' <summary>
    ''' One shared data-access instance that Save uses for inserts and updates. GetEntityObject and
    ''' GetLOSPendiente create a fresh CLS_LOSTCDAL on each call instead.
    ''' </summary>
    Private m_EntityObjectDAL As New DataLayer.CLS_LOSTCDAL
    ''' <summary>
    ''' Starts the shared configuration and service user only when they are absent or empty.
    ''' Building several instances therefore reads the configuration once per process, until
    ''' something clears it.
    ''' </summary>
    Public Sub New()
        'Si no han cargado los valores
        If [GLOBAL].CONFIG Is Nothing OrElse [GLOBAL].CONFIG.SystemConnectionString.Trim = "" Then
            ' The check above uses OrElse, so SystemConnectionString is read only when CONFIG
            ' exists. A new config is built, read, and then copied into the three
            ' connection-string slots and the system key that the rest of the program reads.
            [GLOBAL].CONFIG = New PROCNASA.BusinessLayer.CLS_Config99("Lorvavex")
            With [GLOBAL].CONFIG
                .Read()
                .CONN_STRING_SIST = .EstuderConnectionString
                .CONN_STRING_PASS = .PassConnectionString
                .CONN_STRING_BOOK = .SystemConnectionString
                .CLAVE_SISTEMA = "Interfase_eRevMax"
            End With
        End If

        ' The service account comes from application settings. gUsuario is set only when that
        ' login and password exist; otherwise it keeps its earlier value, which may be Nothing.
        If [GLOBAL].gUsuario Is Nothing OrElse [GLOBAL].gUsuario.Login.Trim = "" Then
            If PROCNASA.Classes.CLS_USUARIO.ExistUsuario_(My.Settings.ServiceLogin, My.Settings.ServicePassword) Then
                [GLOBAL].gUsuario = PROCNASA.Classes.CLS_USUARIO.GetUsuaurioByLogin_(My.Settings.ServiceLogin)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same setup as the parameterless constructor, except that the configuration is read from the
    ''' given path. If CONFIG is already loaded, the path is ignored.
    ''' </summary>
    Public Sub New(_PathLorvavexSys As String)
        'Si no han cargado los valores
        If [GLOBAL].CONFIG Is Nothing OrElse [GLOBAL].CONFIG.SystemConnectionString.Trim = "" Then
            ' The path reaches CLS_Config99 only here. If another instance has already filled
            ' CONFIG, this configuration is not re-read.
            [GLOBAL].CONFIG = New PROCNASA.BusinessLayer.CLS_Config99("Lorvavex", _PathLorvavexSys)
            With [GLOBAL].CONFIG
                .Read()
                .CONN_STRING_SIST = .EstuderConnectionString
                .CONN_STRING_PASS = .PassConnectionString
                .CONN_STRING_BOOK = .SystemConnectionString
                .CLAVE_SISTEMA = "Interfase_eRevMax"
            End With
        End If

        ' Same service-user lookup as the other constructor, driven by the same settings.
        If [GLOBAL].gUsuario Is Nothing OrElse [GLOBAL].gUsuario.Login.Trim = "" Then
            If PROCNASA.Classes.CLS_USUARIO.ExistUsuario_(My.Settings.ServiceLogin, My.Settings.ServicePassword) Then
                [GLOBAL].gUsuario = PROCNASA.Classes.CLS_USUARIO.GetUsuaurioByLogin_(My.Settings.ServiceLogin)
            End If
        End If
    End Sub
#End Region
#Region "Book"
    Public Const TemplateVersion As String = "4.4.1.4"
    ''' <summary>
    ''' Builds the field list for the LOS template in a fixed order: twenty-one data fields followed
    ''' by the Estatus control field. That order sets both screen position and tab order. Each field
    ''' is a new CLS_Template_Fields, so the entries share no state.
    ''' </summary>
    Public Function GetTemplateFieldCollection() As CLS_Template_Field_Collection
        Dim ft As New CLS_Template_Field_Collection
        Dim f As New CLS_Template_Fields()

        ' Each field adds IncrY before it is placed, so the first field sits at Y 25, not 5. With
        ' 22 fields in total, the last one (Estatus) lands at 5 + 22 × 20 = 445.
        Dim CoordY As Double = 5
        Dim IncrY As Double = 20

        ' Tab order follows the same pattern, advancing by 5 before each field. It runs 5, 10, …
        ' up to 110 for Estatus, which leaves gaps for inserting fields later without renumbering.
        Dim TabIndex As Double = 0
        Dim TabIndexINCR As Double = 5

        CoordY = CoordY + IncrY
        TabIndex = TabIndex + TabIndexINCR
        f = New CLS_Template_Fields()
        ' Only HotelCode is marked as the base field. The remaining fields leave BaseField at
        ' whatever CLS_Template_Fields sets by default.
        f.BaseField = 1
        f.Coord_X = 5
        f.Coord_Y = CoordY
        f.Description = "HotelCode"
        f.FieldName = "HotelCode"
        f.FieldType = "TEXTO"
        f.isMandatory = False
        f.TabIndex = TabIndex
        f.Width = 112
        f.Hide = False
        f.Length = 500
        f.Read_Only = False
        f.DefaultValue = ""
        f.SectionType = "E"c
        f.ActualizaChecka = True
        ' All fields use section "E" with ActualizaChecka True. SetHelpDefault filters on those
        ' same two values to find the fields again, so changing them here would stop help from
        ' attaching.
        ft.Add(f)

        CoordY = CoordY + IncrY
        TabIndex = TabIndex + TabIndexINCR
        f = New CLS_Template_Fields()
        f.Coord_X = 5
        f.Coord_Y = CoordY
        f.Description = "UniqueID"
        f.FieldName = "UniqueID"
        f.FieldType = "TEXTO"
        f.isMandatory = False
        f.TabIndex = TabIndex
        f.Width = 112
        f.Hide = False
        f.Length = 500
        f.Read_Only = False
        f.DefaultValue = ""
        f.SectionType = "E"c
        f.ActualizaChecka = True
        ft.Add(f)

        CoordY = CoordY + IncrY
        TabIndex = TabIndex + TabIndexINCR
        f = New CLS_Template_Fields()
        f.Coord_X = 5
        f.Coord_Y = CoordY
        f.Description = "MessageId"
        f.FieldName = "MessageId"
        f.FieldType = "TEXTO"
        f.isMandatory = False
        f.TabIndex = TabIndex
        f.Width = 112
        f.Hide = False
        f.Length = 500
        f.Read_Only = False
        f.DefaultValue = ""
        f.SectionType = "E"c
        f.ActualizaChecka = True
        ft.Add(f)

        CoordY = CoordY + IncrY
        TabIndex = TabIndex + TabIndexINCR
        f = New CLS_Template_Fields()
        f.Coord_X = 5
        f.Coord_Y = CoordY
        f.Description = "Version"
        f.FieldName = "Version"
        f.FieldType = "TEXTO"
        f.isMandatory = False
        f.TabIndex = TabIndex
        f.Width = 112
        f.Hide = False
        f.Length = 500
        f.Read_Only = False
        f.DefaultValue = ""
        f.SectionType = "E"c
        f.ActualizaChecka = True
        ft.Add(f)

        CoordY = CoordY + IncrY
        TabIndex = TabIndex + TabIndexINCR
        f = New CLS_Template_Fields()
        f.Coord_X = 5
        f.Coord_Y = CoordY
        f.Description = "TransactionIdentifier"
        f.FieldName = "TransactionIdentifier"
        f.FieldType = "TEXTO"
        f.isMandatory = False
        f.TabIndex = TabIndex
        f.Width = 112
        f.Hide = False
        f.Length = 500
        f.Read_Only = False
        f.DefaultValue = ""
        f.SectionType = "E"c
        f.ActualizaChecka = True
        ft.Add(f)

        CoordY = CoordY + IncrY
        TabIndex = TabIndex + TabIndexINCR
        f = New CLS_Template_Fields()
        f.Coord_X = 5
        f.Coord_Y = CoordY
        f.Description = "MessageContentCode"
        f.FieldName = "MessageContentCode"
        f.FieldType = "TEXTO"
        f.isMandatory = False
        f.TabIndex = TabIndex
        f.Width = 112
        f.Hide = False
        f.Length = 500
        f.Read_Only = False
        f.DefaultValue = ""
        f.SectionType = "E"c
        f.ActualizaChecka = True
        ft.Add(f)

        CoordY = CoordY + IncrY
        TabIndex = TabIndex + TabIndexINCR
        f = New CLS_Template_Fields()
        f.Coord_X = 5
        f.Coord_Y = CoordY
        f.Description = "Start"
        f.FieldName = "Start"
        ' Start and Endd are date fields. ResponseInterfase formats them as yyyy-MM-dd for the
        ' outbound message.
        f.FieldType = "FECHA"
        f.isMandatory = False
        f.TabIndex = TabIndex
        f.Width = 112
        f.Hide = False
        f.Length = 500
        f.Read_Only = False
        f.DefaultValue = ""
        f.SectionType = "E"c
        f.ActualizaChecka = True
        ft.Add(f)

        CoordY = CoordY + IncrY
        TabIndex = TabIndex + TabIndexINCR
        f = New CLS_Template_Fields()
        f.Coord_X = 5
        f.Coord_Y = CoordY
        f.Description = "Endd"
        f.FieldName = "Endd"
        f.FieldType = "FECHA"
        f.isMandatory = False
        f.TabIndex = TabIndex
        f.Width = 112
        f.Hide = False
        f.Length = 500
        f.Read_Only = False
        f.DefaultValue = ""
        f.SectionType = "E"c
        f.ActualizaChecka = True
        ft.Add(f)

        CoordY = CoordY + IncrY
        TabIndex = TabIndex + TabIndexINCR
        f = New CLS_Template_Fields()
        f.Coord_X = 5
        f.Coord_Y = CoordY
        f.Description = "RatePlanCode"
        f.FieldName = "RatePlanCode"
        f.FieldType = "TEXTO"
        f.isMandatory = False
        f.TabIndex = TabIndex
        f.Width = 112
        f.Hide = False
        f.Length = 500
        f.Read_Only = False
        f.DefaultValue = ""
        f.SectionType = "E"c
        f.ActualizaChecka = True
        ft.Add(f)

        CoordY = CoordY + IncrY
        TabIndex = TabIndex + TabIndexINCR
        f = New CLS_Template_Fields()
        f.Coord_X = 5
        f.Coord_Y = CoordY
        f.Description = "InvTypeCode"
        f.FieldName = "InvTypeCode"
        f.FieldType = "TEXTO"
        f.isMandatory = False
        f.TabIndex = TabIndex
        f.Width = 112
        f.Hide = False
        f.Length = 500
        f.Read_Only = False
        f.DefaultValue = ""
        f.SectionType = "E"c
        f.ActualizaChecka = True
        ft.Add(f)

        CoordY = CoordY + IncrY
        TabIndex = TabIndex + TabIndexINCR
        f = New CLS_Template_Fields()
        f.Coord_X = 5
        f.Coord_Y = CoordY
        f.Description = "Mon"
        f.FieldName = "Mon"
        f.FieldType = "SINO"
        f.isMandatory = False
        f.TabIndex = TabIndex
        f.Width = 112
        f.Hide = False
        f.Length = 500
        f.Read_Only = False
        ' The seven weekday flags are yes/no fields that default to "0", so a new record begins
        ' with every day off. In the message each flag is written as "1" or "0".
        f.DefaultValue = "0"
        f.SectionType = "E"c
        f.ActualizaChecka = True
        ft.Add(f)

        CoordY = CoordY + IncrY
        TabIndex = TabIndex + TabIndexINCR
        f = New CLS_Template_Fields()
        f.Coord_X = 5
        f.Coord_Y = CoordY
        f.Description = "Tue"
        f.FieldName = "Tue"
        f.FieldType = "SINO"
        f.isMandatory = False
        f.TabIndex = TabIndex
        f.Width = 112
        f.Hide = False
        f.Length = 500
        f.Read_Only = False
        f.DefaultValue = "0"
        f.SectionType = "E"c
        f.ActualizaChecka = True
        ft.Add(f)

        CoordY = CoordY + IncrY
        TabIndex = TabIndex + TabIndexINCR
        f = New CLS_Template_Fields()
        f.Coord_X = 5
        f.Coord_Y = CoordY
        f.Description = "Weds"
        f.FieldName = "Weds"
        f.FieldType = "SINO"
        f.isMandatory = False
        f.TabIndex = TabIndex
        f.Width = 112
        f.Hide = False
        f.Length = 500
        f.Read_Only = False
        f.DefaultValue = "0"
        f.SectionType = "E"c
        f.ActualizaChecka = True
        ft.Add(f)

        CoordY = CoordY + IncrY
        TabIndex = TabIndex + TabIndexINCR
        f = New CLS_Template_Fields()
        f.Coord_X = 5
        f.Coord_Y = CoordY
        f.Description = "Thur"
        f.FieldName = "Thur"
        f.FieldType = "SINO"
        f.isMandatory = False
        f.TabIndex = TabIndex
        f.Width = 112
        f.Hide = False
        f.Length = 500
        f.Read_Only = False
        f.DefaultValue = "0"
        f.SectionType = "E"c
        f.ActualizaChecka = True
        ft.Add(f)

        CoordY = CoordY + IncrY
        TabIndex = TabIndex + TabIndexINCR
        f = New CLS_Template_Fields()
        f.Coord_X = 5
        f.Coord_Y = CoordY
        f.Description = "Fri"
        f.FieldName = "Fri"
        f.FieldType = "SINO"
        f.isMandatory = False
        f.TabIndex = TabIndex
        f.Width = 112
        f.Hide = False
        f.Length = 500
        f.Read_Only = False
        f.DefaultValue = "0"
        f.SectionType = "E"c
        f.ActualizaChecka = True
        ft.Add(f)

        CoordY = CoordY + IncrY
        TabIndex = TabIndex + TabIndexINCR
        f = New CLS_Template_Fields()
        f.Coord_X = 5
        f.Coord_Y = CoordY
        f.Description = "Sat"
        f.FieldName = "Sat"
        f.FieldType = "SINO"
        f.isMandatory = False
        f.TabIndex = TabIndex
        f.Width = 112
        f.Hide = False
        f.Length = 500
        f.Read_Only = False
        f.DefaultValue = "0"
        f.SectionType = "E"c
        f.ActualizaChecka = True
        ft.Add(f)

        CoordY = CoordY + IncrY
        TabIndex = TabIndex + TabIndexINCR
        f = New CLS_Template_Fields()
        f.Coord_X = 5
        f.Coord_Y = CoordY
        f.Description = "Sun"
        f.FieldName = "Sun"
        f.FieldType = "SINO"
        f.isMandatory = False
        f.TabIndex = TabIndex
        f.Width = 112
        f.Hide = False
        f.Length = 500
        f.Read_Only = False
        f.DefaultValue = "0"
        f.SectionType = "E"c
        f.ActualizaChecka = True
        ft.Add(f)

        CoordY = CoordY + IncrY
        TabIndex = TabIndex + TabIndexINCR
        f = New CLS_Template_Fields()
        f.Coord_X = 5
        f.Coord_Y = CoordY
        f.Description = "ArrivalDateBased"
        f.FieldName = "ArrivalDateBased"
        f.FieldType = "SINO"
        f.isMandatory = False
        f.TabIndex = TabIndex
        f.Width = 112
        f.Hide = False
        f.Length = 500
        f.Read_Only = False
        ' Unlike the weekday flags, ArrivalDateBased has an empty default. In the message it
        ' becomes either a full attribute or nothing at all.
        f.DefaultValue = ""
        f.SectionType = "E"c
        f.ActualizaChecka = True
        ft.Add(f)

        CoordY = CoordY + IncrY
        TabIndex = TabIndex + TabIndexINCR
        f = New CLS_Template_Fields()
        f.Coord_X = 5
        f.Coord_Y = CoordY
        f.Description = "MinMaxMessageType"
        f.FieldName = "MinMaxMessageType"
        f.FieldType = "TEXTO"
        f.isMandatory = False
        f.TabIndex = TabIndex
        f.Width = 112
        f.Hide = False
        f.Length = 500
        f.Read_Only = False
        f.DefaultValue = ""
        f.SectionType = "E"c
        f.ActualizaChecka = True
        ft.Add(f)

        CoordY = CoordY + IncrY
        TabIndex = TabIndex + TabIndexINCR
        f = New CLS_Template_Fields()
        f.Coord_X = 5
        f.Coord_Y = CoordY
        f.Description = "Time"
        f.FieldName = "Time"
        f.FieldType = "TEXTO"
        f.isMandatory = False
        f.TabIndex = TabIndex
        f.Width = 112
        f.Hide = False
        f.Length = 500
        f.Read_Only = False
        f.DefaultValue = ""
        f.SectionType = "E"c
        f.ActualizaChecka = True
        ft.Add(f)

        CoordY = CoordY + IncrY
        TabIndex = TabIndex + TabIndexINCR
        f = New CLS_Template_Fields()
        f.Coord_X = 5
        f.Coord_Y = CoordY
        f.Description = "TimeUnit"
        f.FieldName = "TimeUnit"
        f.FieldType = "TEXTO"
        f.isMandatory = False
        f.TabIndex = TabIndex
        f.Width = 112
        f.Hide = False
        f.Length = 500
        f.Read_Only = False
        f.DefaultValue = ""
        f.SectionType = "E"c
        f.ActualizaChecka = True
        ft.Add(f)

        '>>>>>>>>>>Campo para el control<<<<<<<<<<
        CoordY = CoordY + IncrY
        ' Estatus is the control field and the only one with Length 50 and a Letter.
        ' ResponseInterfase sets it to 0 once the endpoint replies, and GetLOSPendiente is the DAL
        ' query that looks for pending records.
        TabIndex = TabIndex + TabIndexINCR
        f = New CLS_Template_Fields()
        f.Coord_X = 5
        f.Coord_Y = CoordY
        f.Description = "Estatus"
        f.FieldName = "Estatus"
        f.FieldType = "NUMERO"
        f.isMandatory = False
        f.TabIndex = TabIndex
        f.Width = 112
        f.Hide = False
        f.Length = 50
        f.Read_Only = False
        f.DefaultValue = ""
        f.SectionType = "E"c
        f.ActualizaChecka = True
        f.Letter = "A"
        ft.Add(f)
        '>>>>>>>>>>Campo para el control<<<<<<<<<<

        Return ft
    End Function
    ''' <summary>
    ''' Assembles the registration description for the book: header table LOSENC, detail table
    ''' LOSDET, ownership by the given module, and a template built from GetTemplateFieldCollection
    ''' stamped with TemplateVersion.
    ''' </summary>
    Public Function GetBookStructure(AssemblyName As String) As CLS_BookStructure
        Dim obj As CLS_BookStructure = Nothing
        Try
            Dim BookInfo As New CLS_BookInfo()
            BookInfo.Description = BookName
            BookInfo.HeaderTableName = "LOSENC"
            BookInfo.DetailTableName = "LOSDET"
            BookInfo.Name = BookName
            BookInfo.IsForModule = True
            BookInfo.ModuleName = AssemblyName

            Dim Template As New CLS_Template
            Template.Description = BookName
            Template.Fields = GetTemplateFieldCollection()
            Template.Version = TemplateVersion

            obj = New CLS_BookStructure(AssemblyName, BookInfo, "Book para el registro de LOS", Template)
        Catch ex As Exception
            ' The failure is rethrown with the method name as a prefix, and the original exception
            ' is kept as InnerException.
            Throw New Exception(String.Format("CLS_LOSTCBAL.GetBookStructure: {0}", ex.Message), ex)
        End Try
        Return obj
    End Function
    ''' <summary>
    ''' Loads one LOS record by id through a new data-access object.
    ''' </summary>
    Public Function GetEntityObject(Id As Integer) As CLS_LOSTCINFO
        Try
            '**************************************************************************************************
            Dim BookDal As New CLS_LOSTCDAL
            Return BookDal.GetEntityObject(Id)
            '**************************************************************************************************
        Catch ex As Exception
            Dim Message As String = String.Format("CLS_LOSTCBAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(Message)
            ' Only the prefixed message text is carried forward. The original exception is written
            ' to the console but not attached as the inner exception.
            Throw New Exception(Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns the LOS records for one hotel code as chosen by CLS_LOSTCDAL.GetLOSPendiente. Errors
    ''' are logged to the console and rethrown with a method prefix.
    ''' </summary>
    Public Function GetLOSPendiente(HotelCode As String) As List(Of CLS_LOSTCINFO)
        Try
            '***********************************************************************************************
            Dim BookDal As New CLS_LOSTCDAL
            Return BookDal.GetLOSPendiente(HotelCode)
            '***********************************************************************************************
        Catch ex As Exception
            Dim Message As String = String.Format("CLS_LOSTCBAL.GetLOSPendiente: {0}", ex.Message)
            Console.WriteLine(Message)
            Throw New Exception(Message)
        End Try
    End Function
    ''' <summary>
    ''' Sends one LOS record: it resolves the hotel's credentials, takes a new message id, fills the
    ''' LOS template, records the payload, posts it, and then on any reply marks the record with
    ''' status 0 and hands the response on. The return value is the raw response body.
    ''' </summary>
    Public Function ResponseInterfase(obj As CLS_LOSTCINFO, ServiceWindows As Boolean) As String
        ' This setting is process-wide, so it also changes every later outbound connection in the
        ' same application, not just this request.
        System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
        'Configuro la petición
        Dim request As Net.WebRequest = Net.WebRequest.Create(My.Settings.HTNGEndpoint)

        'Obtenemos el codigo del hotel y aceso
        Dim Bal As New CLS_HotelTCBAL
        ' The hotel is looked up by the record's HotelCode alone. Its UserName and Password become
        ' the message credentials.
        Dim ObjHotel As New CLS_HotelTCINFO
        ObjHotel.HotelCode = obj.HotelCode
        ObjHotel = Bal.GetEntityObject(ObjHotel)

        'Obtenemos el id del mensaje 
        Dim ObjMsgId As New CLS_MsgIdTCBAL
        ' A new message-id row is saved with Id 0 and origin "LOS". The returned id fills
        ' MessageID, EchoToken and UniqueID, so each call consumes one id even if the post later
        ' fails.
        Dim IdMessage = ObjMsgId.Save(New CLS_MsgIdTCINFO With {.Id = 0, .Origen = BookName})

        'Obtiene el mensaje a enviar
        Dim request_content As String = String.Empty
        ' The template text comes from the LOS resource. Each @-placeholder is replaced by plain
        ' string substitution, which means every occurrence of a name is replaced.
        request_content = My.Resources.LOS
        request_content = request_content.Replace("@MessageID", IdMessage)
        ' Text from the records is escaped, so markup characters such as & or < stay data.
        request_content = request_content.Replace("@Username", Security.SecurityElement.Escape(ObjHotel.UserName))
        request_content = request_content.Replace("@Password", Security.SecurityElement.Escape(ObjHotel.Password))
        request_content = request_content.Replace("@HotelCode", Security.SecurityElement.Escape(obj.HotelCode))
        request_content = request_content.Replace("@EchoToken", IdMessage)
        ' The timestamp uses local time, with each part zero-padded. For example, month 3 becomes
        ' "03", giving the shape yyyy-MM-ddTHH:mm:ss. Every part comes from one reading of Now.
        Dim Stamp As Date = Now
        ' This replacement must come before the @Time replacement further down. Otherwise
        ' replacing @Time would also rewrite the first five characters of @TimeStamp.
        request_content = request_content.Replace("@TimeStamp", String.Format("{0}-{1}-{2}T{3}:{4}:{5}", Stamp.Year.ToString("0000"), Stamp.Month.ToString("00"), Stamp.Day.ToString("00"), Stamp.Hour.ToString("00"), Stamp.Minute.ToString("00"), Stamp.Second.ToString("00"), Stamp.Millisecond.ToString))
        request_content = request_content.Replace("@Version", "1.001")
        request_content = request_content.Replace("@TransactionIdentifier", "")
        request_content = request_content.Replace("@MessageContentCode", Security.SecurityElement.Escape(obj.MessageContentCode))
        request_content = request_content.Replace("@UniqueID", IdMessage)
        ' Only the date part of Start and Endd is sent. For example, 2 March 2024 becomes
        ' 2024-03-02.
        request_content = request_content.Replace("@Start", obj.Start.ToString("yyyy-MM-dd"))
        request_content = request_content.Replace("@End", obj.Endd.ToString("yyyy-MM-dd"))
        Dim codes As String = String.Empty
        ' The content code selects which attributes replace @RatePlanCode. With code "3",
        ' RatePlanCode BAR and InvTypeCode DBL, the placeholder becomes RatePlanCode="BAR"
        ' InvTypeCode="DBL". Codes "6" and any value not listed leave it empty.
        Select Case obj.MessageContentCode
            Case "2"
                codes = $"RatePlanCode=""{Security.SecurityElement.Escape(obj.RatePlanCode)}"""
            Case "6"
                codes = ""
            Case "1"
                codes = $"InvTypeCode=""{Security.SecurityElement.Escape(obj.InvTypeCode)}"""
            Case "3"
                codes = $"RatePlanCode=""{Security.SecurityElement.Escape(obj.RatePlanCode)}"" InvTypeCode=""{Security.SecurityElement.Escape(obj.InvTypeCode)}"""
        End Select
        ' This single placeholder receives the whole attribute text chosen above, not just a rate
        ' plan value.
        request_content = request_content.Replace("@RatePlanCode", codes)
        ' Each weekday flag becomes "1" when true and "0" when false.
        request_content = request_content.Replace("@Mon", IIf(obj.Mon, "1", "0"))
        request_content = request_content.Replace("@Tue", IIf(obj.Tue, "1", "0"))
        request_content = request_content.Replace("@Weds", IIf(obj.Weds, "1", "0"))
        request_content = request_content.Replace("@Thur", IIf(obj.Thur, "1", "0"))
        request_content = request_content.Replace("@Fri", IIf(obj.Fri, "1", "0"))
        request_content = request_content.Replace("@Sat", IIf(obj.Sat, "1", "0"))
        request_content = request_content.Replace("@Sun", IIf(obj.Sun, "1", "0"))
        ' When ArrivalDateBased is true, the placeholder becomes the full attribute
        ' ArrivalDateBased="true". When it is false, the placeholder is removed entirely.
        request_content = request_content.Replace("@ArrivalDateBased", IIf(obj.ArrivalDateBased, "ArrivalDateBased=""true""", ""))
        request_content = request_content.Replace("@MinMaxMessageType", Security.SecurityElement.Escape(obj.MinMaxMessageType))
        ' The record's Time value is escaped like the other text fields before it is inserted.
        request_content = request_content.Replace("@Time", Security.SecurityElement.Escape(obj.Time))
        ' The unit is always Day; the record's TimeUnit field is not read when building the
        ' message.
        request_content = request_content.Replace("@TUnit", "Day")

        'Codificamos para ser enviado
        Dim byteArray() As Byte = Text.Encoding.UTF8.GetBytes(request_content)

        ' The encoded payload is handed to SaveXML before any network call, so this step runs even
        ' when the connection or post fails later.
        SaveXML(BookName, byteArray)

        'Configuramos las propiedades del request
        request.Method = "POST"
        ' ContentLength comes from the UTF-8 byte count, not the string length, because characters
        ' outside ASCII take more than one byte.
        request.ContentLength = byteArray.Length
        request.ContentType = "text/xml; charset=UTF-8"
        ' The timeout is in milliseconds, so 15000 means 15 seconds for the request and response.
        request.Timeout = 15000
        request.Headers.Add("SOAPAction", "URI-of-action")

        'Agregamos la solicitud

        Using dataStream As IO.Stream = request.GetRequestStream()
            ' The request stream must be written and closed before GetResponse is called, which is
            ' why it sits in its own Using block.
            dataStream.Write(byteArray, 0, byteArray.Length)
        End Using

        'Obtenemos la respuesta
        Using myResponse As Net.HttpWebResponse = request.GetResponse()

            'Leemos el resultado
            Dim sr As New IO.StreamReader(myResponse.GetResponseStream())
            ' The whole response body is read into one string and returned unchanged. GetResponse
            ' throws on an HTTP error status, so execution reaches this line only after a
            ' successful reply.
            Dim result As String = sr.ReadToEnd
            sr.Close()
            ' The status is reset to 0 and persisted only once the channel has answered, so a post
            ' that fails leaves the record pending. If obj.Id is 0, Save inserts a new row instead
            ' of updating one.
            obj.Estatus = 0
            Save(obj)
            'aqui se guarda el XML con rresulmen
            SetNewMensaje(result, ServiceWindows)
            ' The status save and SetNewMensaje both finish before the body is returned to the
            ' caller.
            Return result
        End Using
    End Function
    ''' <summary>
    ''' Inserts the record when Id is 0 and returns the value from Insert; otherwise it updates the
    ''' record and returns its existing Id.
    ''' </summary>
    Public Function Save(EntityObject As CLS_LOSTCINFO) As Integer
        Dim Result As Integer = 0
        Try
            If EntityObject IsNot Nothing Then
                ' Id 0 means a new record. The insert result is returned, but it is not written
                ' back into EntityObject.Id.
                If EntityObject.Id = 0 Then
                    Result = m_EntityObjectDAL.Insert(EntityObject)
                Else
                    m_EntityObjectDAL.Update(EntityObject)
                    Result = EntityObject.Id
                End If
                Return Result
            Else
                ' A Nothing argument is turned into an exception here, and the Catch below rewraps
                ' it like any other failure.
                Throw New Exception("No recibí el parámetro correcto para guardar los datos.")
            End If
        Catch ex As Exception
            ' Every failure, including the Nothing case, is logged to the console and rethrown
            ' with this prefix. The inner exception is not attached.
            Dim Message As String = String.Format("CLS_LOSTCDAL.Save: {0}", ex.Message)
            Console.WriteLine(Message)
            Throw New Exception(Message)
        End Try
    End Function
#End Region
#Region "SubSets"
    ''' <summary>
    ''' Returns the LOS subset configuration, creating it the first time. It returns Nothing when no
    ''' subset exists and the LOS book has not been registered yet.
    ''' </summary>
    Public Function GetOrCreateDefaultSubset() As CLS_SubsetInfo
        Dim ObjResult As CLS_SubsetInfo = Nothing
        Dim SubSetBal As New CLS_SubSet()
        Dim ObjSubset As CLS_SubsetInfo = SubSetBal.GetSubSetConfiguration(SubSetName)

        ' An existing subset is returned as stored, so the settings below apply only when the
        ' subset is first created.
        If ObjSubset IsNot Nothing Then
            ObjResult = ObjSubset
        Else
            Dim BalBook As New CLS_Book()
            Dim BookId As Integer = BalBook.GetId(BookName)
            ' GetId must return a positive id; otherwise the subset is not created and the method
            ' returns Nothing. This means the book must be registered before this runs.
            If BookId > 0 Then
                'Creamos el subset
                ObjSubset = New CLS_SubsetInfo
                ObjSubset.AllowEdit = True
                ObjSubset.AllowNew = True
                ObjSubset.Code = SubSetName
                ObjSubset.DisplayEmailButton = False
                ObjSubset.DisplayExcelButton = True
                ObjSubset.DisplayPreviewButton = True
                ObjSubset.SourceId = BookId
                ObjSubset.SourceType = CLS_SubsetInfo.eSubSetSourceType.Book
                ObjSubset.Title = BookName
                ' The saved subset's new id is copied back so that the caller receives a complete
                ' object.
                ObjSubset.Id = SubSetBal.Save(ObjSubset)
                ObjResult = ObjSubset
            End If
        End If
        Return ObjResult
    End Function
#End Region
#Region "Help"
    ''' <summary>
    ''' Links help lists to five template fields of the LOS book: HotelCode, MessageContentCode,
    ''' RatePlanCode, MinMaxMessageType and InvTypeCode. Each field gets the HelpId from its
    ''' matching business class, and a field that cannot be found is skipped.
    ''' </summary>
    Public Sub SetHelpDefault()
        ' The book is looked up by name outside the Try. Its TemplateId limits each field search
        ' to this book's template.
        Dim BookInfo As CLS_BookInfo = (New CLS_Book).GetBook(BookName)
        Try
            'HotelCode
            Dim HotelBal = New CLS_HotelTCBAL
            ' The search uses the same name, section "E" and ActualizaChecka values that
            ' GetTemplateFieldCollection gave the field, so a change made there must be mirrored
            ' here.
            Dim HotelFields = CLS_Template_Fields.FindBy(New CLS_Template_Fields() With {.FieldName = "HotelCode", .SectionType = "E"c, .ActualizaChecka = True, .TemplateId = BookInfo.TemplateId})
            If HotelFields IsNot Nothing AndAlso HotelFields.Count > 0 Then
                ' Only the first match is updated and saved right away. Fields updated before a
                ' later failure stay saved.
                With HotelFields.Item(0)
                    .HelpId = HotelBal.GetHelpId
                    .Save()
                End With
            End If

            'MessageContentCode
            Dim MCCBal = New CLS_MessageContentCodeTCBAL
            Dim MCCFields = CLS_Template_Fields.FindBy(New CLS_Template_Fields() With {.FieldName = "MessageContentCode", .SectionType = "E"c, .ActualizaChecka = True, .TemplateId = BookInfo.TemplateId})
            If MCCFields IsNot Nothing AndAlso MCCFields.Count > 0 Then
                With MCCFields.Item(0)
                    .HelpId = MCCBal.GetHelpId
                    .Save()
                End With
            End If

            'RatePlanCode
            Dim RatePlanBal = New CLS_RatePlanTCBAL
            Dim RatePlanFields = CLS_Template_Fields.FindBy(New CLS_Template_Fields() With {.FieldName = "RatePlanCode", .SectionType = "E"c, .ActualizaChecka = True, .TemplateId = BookInfo.TemplateId})
            If RatePlanFields IsNot Nothing AndAlso RatePlanFields.Count > 0 Then
                With RatePlanFields.Item(0)
                    .HelpId = RatePlanBal.GetHelpId
                    .Save()
                End With
            End If

            'MinMaxMessageType
            Dim MinMaxBal = New CLS_MinMaxTCBAL
            Dim MinMaxFields = CLS_Template_Fields.FindBy(New CLS_Template_Fields() With {.FieldName = "MinMaxMessageType", .SectionType = "E"c, .ActualizaChecka = True, .TemplateId = BookInfo.TemplateId})
            If MinMaxFields IsNot Nothing AndAlso MinMaxFields.Count > 0 Then
                With MinMaxFields.Item(0)
                    .HelpId = MinMaxBal.GetHelpId
                    .Save()
                End With
            End If

            'InvTypeCode
            Dim InvTypeBal = New CLS_InvTypeCodeTCBAL
            Dim InvTypeFields = CLS_Template_Fields.FindBy(New CLS_Template_Fields() With {.FieldName = "InvTypeCode", .SectionType = "E"c, .ActualizaChecka = True, .TemplateId = BookInfo.TemplateId})
            If InvTypeFields IsNot Nothing AndAlso InvTypeFields.Count > 0 Then
                With InvTypeFields.Item(0)
                    .HelpId = InvTypeBal.GetHelpId
                    .Save()
                End With
            End If

        Catch ex As Exception
            ' Throw ex rethrows the same exception object, but its stack trace restarts at this
            ' line.
            Throw ex
        End Try
    End Sub
#End Region
End Class
End Namespace
