' Describes the Restriction book and its template fields, stores restriction records through
' CLS_RestrictionTCDAL, and posts pending restrictions as XML to the configured HTNG endpoint.
' Either constructor first makes sure the process-wide configuration and service user in
' sys_PROCNASA.GLOBAL exist, so every later data call shares those connection strings.
' SetRestrictions refreshes occupancy and writes new records with Estatus 1. ResponseInterfase
' turns one record into a message, posts it, and saves the record back with Estatus 0 and Sync 0.
' GetBookStructure, SetProcessDefault, GetOrCreateDefaultSubset and SetHelpDefault register the
' book, its sync procedure, its grid subset with a Sincronizar button, and the help lookups for
' its fields. The subset's button looks up the procedure code that SetProcessDefault saves.
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports sys_PROCNASA = LORVAVEX.PROCNASA
Imports sys_ConfigBAL = LORVAVEX.PROCNASA.BusinessLayer
' NAMESPACE DECLARATION -------------------------------------------------------
Namespace BusinessLayer
'------------------------------------------------------------------------------

''' <summary>
''' Restriction<br/>
''' GetTemplateFieldCollection<br/>
''' GetBookStructure<br/>
''' GetEntityObject<br/>
''' </summary>
''' <remarks></remarks>
Public Class CLS_RestrictionTCBAL

#Region "Propiedades --------------------------------------------------------------------------------------------"
    ''' <summary>
    ''' Nombre del Libro Restriction
    ''' </summary>
    ''' <remarks></remarks>
    Public Const BookName As String = "Restriction"

    ''' <summary>
    ''' Nombre del SubSet
    ''' </summary>
    ''' <remarks></remarks>
    Public Const SubSetName As String = "SubSet-Restriction"

    ''' <summary>
    ''' Objeto EntityObjectDAL
    ''' </summary>
    ''' <remarks>Cada Business Layer debe tener una propiedad DataAccessLayer de tipo EntityObjectDAL</remarks>
    Private m_EntityObjectDAL As DataLayer.CLS_RestrictionTCDAL

    ''' <summary>
    ''' Versión del Template
    ''' </summary>
    ''' <remarks></remarks>
    Public Const TemplateVersion As String = "4.4.2.2"

#End Region

    ''' <summary>
    ''' Contructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        'Inicializar Objetos
        m_EntityObjectDAL = New DataLayer.CLS_RestrictionTCDAL
        ' Configuration is shared by the whole process. It is built only when none exists or its
        ' system connection string is blank, so only the first instance to find that state reads
        ' it, and every later instance reuses it. After Read, the three CONN_STRING_* values are
        ' copied from the connection strings just read, and the system key is set to a fixed
        ' value.
        If sys_PROCNASA.GLOBAL.CONFIG Is Nothing OrElse sys_PROCNASA.GLOBAL.CONFIG.SystemConnectionString.Trim = "" Then
            sys_PROCNASA.GLOBAL.CONFIG = New sys_ConfigBAL.CLS_Config99("Lorvavex")
            With sys_PROCNASA.GLOBAL.CONFIG
                .Read()
                .CONN_STRING_SIST = .EstuderConnectionString
                .CONN_STRING_PASS = .PassConnectionString
                .CONN_STRING_BOOK = .SystemConnectionString
                .CLAVE_SISTEMA = "Interfase_eRevMax"
            End With
        End If

        ' The global user is filled from the service credentials in My.Settings only when no user
        ' with a non-blank login is set. If ExistUsuario_ reports false, gUsuario is left as it
        ' was and no error is raised.
        If sys_PROCNASA.GLOBAL.gUsuario Is Nothing OrElse sys_PROCNASA.GLOBAL.gUsuario.Login.Trim = "" Then
            If sys_PROCNASA.Classes.CLS_USUARIO.ExistUsuario_(My.Settings.ServiceLogin, My.Settings.ServicePassword) = True Then
                sys_PROCNASA.GLOBAL.gUsuario = sys_PROCNASA.Classes.CLS_USUARIO.GetUsuaurioByLogin_(My.Settings.ServiceLogin)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same setup as the parameterless constructor, but the configuration is read using
    ''' _PathLorvavexSys. This only takes effect when no configuration is loaded yet.
    ''' </summary>
    Public Sub New(_PathLorvavexSys As String)
        'Inicializar Objetos
        m_EntityObjectDAL = New DataLayer.CLS_RestrictionTCDAL
        If sys_PROCNASA.GLOBAL.CONFIG Is Nothing OrElse sys_PROCNASA.GLOBAL.CONFIG.SystemConnectionString.Trim = "" Then
            sys_PROCNASA.GLOBAL.CONFIG = New sys_ConfigBAL.CLS_Config99("Lorvavex", _PathLorvavexSys)
            With sys_PROCNASA.GLOBAL.CONFIG
                .Read()
                .CONN_STRING_SIST = .EstuderConnectionString
                .CONN_STRING_PASS = .PassConnectionString
                .CONN_STRING_BOOK = .SystemConnectionString
                .CLAVE_SISTEMA = "Interfase_eRevMax"
            End With
        End If

        ' As in the parameterless constructor, the service user is looked up only when no global
        ' user with a non-blank login exists.
        If sys_PROCNASA.GLOBAL.gUsuario Is Nothing OrElse sys_PROCNASA.GLOBAL.gUsuario.Login.Trim = "" Then
            If sys_PROCNASA.Classes.CLS_USUARIO.ExistUsuario_(My.Settings.ServiceLogin, My.Settings.ServicePassword) = True Then
                sys_PROCNASA.GLOBAL.gUsuario = sys_PROCNASA.Classes.CLS_USUARIO.GetUsuaurioByLogin_(My.Settings.ServiceLogin)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Template para el Libro Restriction
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetTemplateFieldCollection() As CLS_Template_Field_Collection
        ' Builds the 23 header-section fields of the template in a fixed order. SetHelpDefault
        ' finds HotelCode, MessageContentCode, RatePlanCode, InvTypeCode, Restriction and Status
        ' by these exact FieldName values, so renaming one here leaves that field without its help
        ' lookup.
        Dim FieldCollection As New CLS_Template_Field_Collection
        Dim Field As New eBook.BusinessLayer.CLS_Template_Fields

        ' Each field first advances CoordY by dy and tabindex by dTab, so the n-th field sits at Y
        ' = 5 + 20n with TabIndex 5n. The first field is at Y 25, tab 5; the 23rd is at Y 465, tab
        ' 115. Inserting a field shifts every later one down by one row and one tab step.
        Dim CoordY As Double = 5
        Dim dy As Double = 20
        Dim tabindex As Double = 0
        Dim dTab As Double = 5

        'Creando Campos
        CoordY += dy : tabindex += dTab
        Field = New eBook.BusinessLayer.CLS_Template_Fields
        ' Only HotelCode and UniqueID set BaseField to 1. The remaining fields keep whatever value
        ' CLS_Template_Fields gives them by default.
        Field.BaseField = 1
        Field.Coord_X = 5
        Field.Coord_Y = CoordY
        Field.Description = "HotelCode"
        Field.FieldName = "HotelCode"
        Field.FieldType = "TEXTO"
        Field.isMandatory = False
        Field.TabIndex = tabindex
        Field.Width = 112
        Field.Hide = False
        ' Text and date fields in the upper part of the list allow 500 characters; Estatus, Sync,
        ' SyncStart and SyncEndd use 50.
        Field.Length = 500
        Field.Read_Only = False
        Field.DefaultValue = ""
        ' Every field goes into section E, which is the section SetHelpDefault searches when it
        ' attaches help.
        Field.SectionType = "E"c
        Field.ActualizaChecka = True
        FieldCollection.Add(Field)
        'Creando Campos
        CoordY += dy : tabindex += dTab
        Field = New eBook.BusinessLayer.CLS_Template_Fields
        Field.BaseField = 1
        Field.Coord_X = 5
        Field.Coord_Y = CoordY
        Field.Description = "UniqueID"
        Field.FieldName = "UniqueID"
        Field.FieldType = "TEXTO"
        Field.isMandatory = False
        Field.TabIndex = tabindex
        Field.Width = 112
        ' UniqueID, MessageId, Version and TransactionIdentifier are hidden. The envelope values
        ' with the same names are produced in ResponseInterfase from generated message ids and a
        ' fixed version, not read from the record.
        Field.Hide = True
        Field.Length = 500
        Field.Read_Only = False
        Field.DefaultValue = ""
        Field.SectionType = "E"c
        Field.ActualizaChecka = True
        FieldCollection.Add(Field)

        'Creando Campos
        CoordY += dy : tabindex += dTab
        Field = New eBook.BusinessLayer.CLS_Template_Fields
        Field.Coord_X = 5
        Field.Coord_Y = CoordY
        Field.Description = "MessageId"
        Field.FieldName = "MessageId"
        Field.FieldType = "TEXTO"
        Field.isMandatory = False
        Field.TabIndex = tabindex
        Field.Width = 112
        Field.Hide = True
        Field.Length = 500
        Field.Read_Only = False
        Field.DefaultValue = ""
        Field.SectionType = "E"c
        Field.ActualizaChecka = True
        FieldCollection.Add(Field)

        'Creando Campos
        CoordY += dy : tabindex += dTab
        Field = New eBook.BusinessLayer.CLS_Template_Fields
        Field.Coord_X = 5
        Field.Coord_Y = CoordY
        Field.Description = "Version"
        Field.FieldName = "Version"
        Field.FieldType = "TEXTO"
        Field.isMandatory = False
        Field.TabIndex = tabindex
        Field.Width = 112
        Field.Hide = True
        Field.Length = 500
        Field.Read_Only = False
        Field.DefaultValue = ""
        Field.SectionType = "E"c
        Field.ActualizaChecka = True
        FieldCollection.Add(Field)

        'Creando Campos
        CoordY += dy : tabindex += dTab
        Field = New eBook.BusinessLayer.CLS_Template_Fields
        Field.Coord_X = 5
        Field.Coord_Y = CoordY
        Field.Description = "TransactionIdentifier"
        Field.FieldName = "TransactionIdentifier"
        Field.FieldType = "TEXTO"
        Field.isMandatory = False
        Field.TabIndex = tabindex
        Field.Width = 112
        Field.Hide = True
        Field.Length = 500
        Field.Read_Only = False
        Field.DefaultValue = ""
        Field.SectionType = "E"c
        Field.ActualizaChecka = True
        FieldCollection.Add(Field)

        'Creando Campos
        CoordY += dy : tabindex += dTab
        Field = New eBook.BusinessLayer.CLS_Template_Fields
        Field.Coord_X = 5
        Field.Coord_Y = CoordY
        Field.Description = "MessageContentCode"
        Field.FieldName = "MessageContentCode"
        Field.FieldType = "TEXTO"
        Field.isMandatory = False
        Field.TabIndex = tabindex
        Field.Width = 112
        Field.Hide = False
        Field.Length = 500
        Field.Read_Only = False
        Field.DefaultValue = ""
        Field.SectionType = "E"c
        Field.ActualizaChecka = True
        FieldCollection.Add(Field)


        'Creando Campos
        CoordY += dy : tabindex += dTab
        Field = New eBook.BusinessLayer.CLS_Template_Fields
        Field.Coord_X = 5
        Field.Coord_Y = CoordY
        Field.Description = "Start"
        Field.FieldName = "Start"
        ' Start and Endd are dates. ResponseInterfase formats them as yyyy-MM-dd and moves a past
        ' Start up to today.
        Field.FieldType = "FECHA"
        Field.isMandatory = False
        Field.TabIndex = tabindex
        Field.Width = 112
        Field.Hide = False
        Field.Length = 500
        Field.Read_Only = False
        Field.DefaultValue = ""
        Field.SectionType = "E"c
        Field.ActualizaChecka = True
        FieldCollection.Add(Field)

        'Creando Campos
        CoordY += dy : tabindex += dTab
        Field = New eBook.BusinessLayer.CLS_Template_Fields
        Field.Coord_X = 5
        Field.Coord_Y = CoordY
        Field.Description = "Endd"
        Field.FieldName = "Endd"
        Field.FieldType = "FECHA"
        Field.isMandatory = False
        Field.TabIndex = tabindex
        Field.Width = 112
        Field.Hide = False
        Field.Length = 500
        Field.Read_Only = False
        Field.DefaultValue = ""
        Field.SectionType = "E"c
        Field.ActualizaChecka = True
        FieldCollection.Add(Field)

        'Creando Campos
        CoordY += dy : tabindex += dTab
        Field = New eBook.BusinessLayer.CLS_Template_Fields
        Field.Coord_X = 5
        Field.Coord_Y = CoordY
        Field.Description = "RatePlanCode"
        Field.FieldName = "RatePlanCode"
        Field.FieldType = "TEXTO"
        Field.isMandatory = False
        Field.TabIndex = tabindex
        Field.Width = 112
        Field.Hide = False
        Field.Length = 500
        Field.Read_Only = False
        Field.DefaultValue = ""
        Field.SectionType = "E"c
        Field.ActualizaChecka = True
        FieldCollection.Add(Field)

        'Creando Campos
        CoordY += dy : tabindex += dTab
        Field = New eBook.BusinessLayer.CLS_Template_Fields
        Field.Coord_X = 5
        Field.Coord_Y = CoordY
        Field.Description = "InvTypeCode"
        Field.FieldName = "InvTypeCode"
        Field.FieldType = "TEXTO"
        Field.isMandatory = False
        Field.TabIndex = tabindex
        Field.Width = 112
        Field.Hide = False
        Field.Length = 500
        Field.Read_Only = False
        Field.DefaultValue = ""
        Field.SectionType = "E"c
        Field.ActualizaChecka = True
        FieldCollection.Add(Field)

        CoordY += dy : tabindex += dTab
        Field = New eBook.BusinessLayer.CLS_Template_Fields
        Field.Coord_X = 5
        Field.Coord_Y = CoordY
        Field.Description = "Mon"
        Field.FieldName = "Mon"
        ' The seven day flags use the SINO type. ResponseInterfase writes each one as 1 or 0 into
        ' the status message.
        Field.FieldType = "SINO"
        Field.isMandatory = False
        Field.TabIndex = tabindex
        Field.Width = 112
        Field.Hide = False
        Field.Length = 500
        Field.Read_Only = False
        Field.DefaultValue = ""
        Field.SectionType = "E"c
        Field.ActualizaChecka = True
        FieldCollection.Add(Field)

        'Creando Campos
        CoordY += dy : tabindex += dTab
        Field = New eBook.BusinessLayer.CLS_Template_Fields
        Field.Coord_X = 5
        Field.Coord_Y = CoordY
        Field.Description = "Tue"
        Field.FieldName = "Tue"
        Field.FieldType = "SINO"
        Field.isMandatory = False
        Field.TabIndex = tabindex
        Field.Width = 112
        Field.Hide = False
        Field.Length = 500
        Field.Read_Only = False
        Field.DefaultValue = ""
        Field.SectionType = "E"c
        Field.ActualizaChecka = True
        FieldCollection.Add(Field)

        'Creando Campos
        CoordY += dy : tabindex += dTab
        Field = New eBook.BusinessLayer.CLS_Template_Fields
        Field.Coord_X = 5
        Field.Coord_Y = CoordY
        Field.Description = "Weds"
        Field.FieldName = "Weds"
        Field.FieldType = "SINO"
        Field.isMandatory = False
        Field.TabIndex = tabindex
        Field.Width = 112
        Field.Hide = False
        Field.Length = 500
        Field.Read_Only = False
        Field.DefaultValue = ""
        Field.SectionType = "E"c
        Field.ActualizaChecka = True
        FieldCollection.Add(Field)

        'Creando Campos
        CoordY += dy : tabindex += dTab
        Field = New eBook.BusinessLayer.CLS_Template_Fields
        Field.Coord_X = 5
        Field.Coord_Y = CoordY
        Field.Description = "Thur"
        Field.FieldName = "Thur"
        Field.FieldType = "SINO"
        Field.isMandatory = False
        Field.TabIndex = tabindex
        Field.Width = 112
        Field.Hide = False
        Field.Length = 500
        Field.Read_Only = False
        Field.DefaultValue = ""
        Field.SectionType = "E"c
        Field.ActualizaChecka = True
        FieldCollection.Add(Field)

        'Creando Campos
        CoordY += dy : tabindex += dTab
        Field = New eBook.BusinessLayer.CLS_Template_Fields
        Field.Coord_X = 5
        Field.Coord_Y = CoordY
        Field.Description = "Fri"
        Field.FieldName = "Fri"
        Field.FieldType = "SINO"
        Field.isMandatory = False
        Field.TabIndex = tabindex
        Field.Width = 112
        Field.Hide = False
        Field.Length = 500
        Field.Read_Only = False
        Field.DefaultValue = ""
        Field.SectionType = "E"c
        Field.ActualizaChecka = True
        FieldCollection.Add(Field)

        'Creando Campos
        CoordY += dy : tabindex += dTab
        Field = New eBook.BusinessLayer.CLS_Template_Fields
        Field.Coord_X = 5
        Field.Coord_Y = CoordY
        Field.Description = "Sat"
        Field.FieldName = "Sat"
        Field.FieldType = "SINO"
        Field.isMandatory = False
        Field.TabIndex = tabindex
        Field.Width = 112
        Field.Hide = False
        Field.Length = 500
        Field.Read_Only = False
        Field.DefaultValue = ""
        Field.SectionType = "E"c
        Field.ActualizaChecka = True
        FieldCollection.Add(Field)

        'Creando Campos
        CoordY += dy : tabindex += dTab
        Field = New eBook.BusinessLayer.CLS_Template_Fields
        Field.Coord_X = 5
        Field.Coord_Y = CoordY
        Field.Description = "Sun"
        Field.FieldName = "Sun"
        Field.FieldType = "SINO"
        Field.isMandatory = False
        Field.TabIndex = tabindex
        Field.Width = 112
        Field.Hide = False
        Field.Length = 500
        Field.Read_Only = False
        Field.DefaultValue = ""
        Field.SectionType = "E"c
        Field.ActualizaChecka = True
        FieldCollection.Add(Field)
        '-----------------
        'Creando Campos
        CoordY += dy : tabindex += dTab
        Field = New eBook.BusinessLayer.CLS_Template_Fields
        Field.Coord_X = 5
        Field.Coord_Y = CoordY
        ' This field is named after BookName. SetHelpDefault attaches the CLS_RestrictionTypeTCBAL
        ' help to it by searching for BookName, so changing BookName renames both the book and
        ' this field.
        Field.Description = BookName
        Field.FieldName = BookName
        Field.FieldType = "TEXTO"
        Field.isMandatory = False
        Field.TabIndex = tabindex
        Field.Width = 112
        Field.Hide = False
        Field.Length = 500
        Field.Read_Only = False
        Field.DefaultValue = ""
        Field.SectionType = "E"c
        Field.ActualizaChecka = True
        FieldCollection.Add(Field)

        'Creando Campos
        CoordY += dy : tabindex += dTab
        Field = New eBook.BusinessLayer.CLS_Template_Fields
        Field.Coord_X = 5
        Field.Coord_Y = CoordY
        Field.Description = "Status"
        Field.FieldName = "Status"
        Field.FieldType = "TEXTO"
        Field.isMandatory = False
        Field.TabIndex = tabindex
        Field.Width = 112
        Field.Hide = False
        Field.Length = 500
        Field.Read_Only = False
        Field.DefaultValue = ""
        Field.SectionType = "E"c
        Field.ActualizaChecka = True
        FieldCollection.Add(Field)

        CoordY += dy : tabindex += dTab
        Field = New eBook.BusinessLayer.CLS_Template_Fields
        Field.Coord_X = 5
        Field.Coord_Y = CoordY
        Field.Description = "Estatus"
        Field.FieldName = "Estatus"
        ' Estatus and Sync are numeric fields with Letter A and B. SetRestrictions writes Estatus
        ' 1, and ResponseInterfase resets both to 0. A non-zero Sync makes ResponseInterfase use
        ' the SyncStart to SyncEndd window, clipped to Start and Endd.
        Field.FieldType = "NUMERO"
        Field.isMandatory = False
        Field.TabIndex = tabindex
        Field.Width = 112
        Field.Hide = False
        Field.Length = 50
        Field.Read_Only = False
        Field.DefaultValue = ""
        Field.SectionType = "E"c
        Field.ActualizaChecka = True
        Field.Letter = "A"
        FieldCollection.Add(Field)

        CoordY += dy : tabindex += dTab
        Field = New eBook.BusinessLayer.CLS_Template_Fields
        Field.Coord_X = 5
        Field.Coord_Y = CoordY
        Field.Description = "Sync"
        Field.FieldName = "Sync"
        Field.FieldType = "NUMERO"
        Field.isMandatory = False
        Field.TabIndex = tabindex
        Field.Width = 112
        Field.Hide = True
        Field.Length = 50
        Field.Read_Only = False
        Field.DefaultValue = ""
        Field.SectionType = "E"c
        Field.ActualizaChecka = True
        Field.Letter = "B"
        FieldCollection.Add(Field)

        'Creando Campos
        CoordY += dy : tabindex += dTab
        Field = New eBook.BusinessLayer.CLS_Template_Fields
        Field.Coord_X = 5
        Field.Coord_Y = CoordY
        Field.Description = "SyncStart"
        Field.FieldName = "SyncStart"
        ' SyncStart and SyncEndd are hidden dates. ResponseInterfase reads them only when Sync is
        ' non-zero.
        Field.FieldType = "FECHA"
        Field.isMandatory = False
        Field.TabIndex = tabindex
        Field.Width = 112
        Field.Hide = True
        Field.Length = 50
        Field.Read_Only = False
        Field.DefaultValue = ""
        Field.SectionType = "E"c
        Field.ActualizaChecka = True
        Field.Letter = ""
        FieldCollection.Add(Field)

        'Creando Campos
        CoordY += dy : tabindex += dTab
        Field = New eBook.BusinessLayer.CLS_Template_Fields
        Field.Coord_X = 5
        Field.Coord_Y = CoordY
        Field.Description = "SyncEndd"
        Field.FieldName = "SyncEndd"
        Field.FieldType = "FECHA"
        Field.isMandatory = False
        Field.TabIndex = tabindex
        Field.Width = 112
        Field.Hide = True
        Field.Length = 50
        Field.Read_Only = False
        Field.DefaultValue = ""
        Field.SectionType = "E"c
        Field.ActualizaChecka = True
        Field.Letter = ""
        FieldCollection.Add(Field)

        Return FieldCollection
    End Function

    ''' <summary>
    ''' Describes the book with header table RestrictionENC and detail table RestrictionDET, and
    ''' marks it as belonging to the module AssemblyName. It attaches a template whose fields are
    ''' rebuilt from GetTemplateFieldCollection on each call and tagged with TemplateVersion.
    ''' </summary>
    Public Function GetBookStructure(ByVal AssemblyName As String) As CLS_BookStructure
        'Construir Libro
        Dim [Structure] As CLS_BookStructure = Nothing
        Try
            Dim BookInfo As New CLS_BookInfo
            BookInfo.Description = BookName
            BookInfo.HeaderTableName = "RestrictionENC"
            BookInfo.DetailTableName = "RestrictionDET"
            BookInfo.Name = BookName
            BookInfo.IsForModule = True
            BookInfo.ModuleName = AssemblyName

            Dim TemplateInfo As New CLS_Template
            TemplateInfo.Description = BookName
            TemplateInfo.Fields = GetTemplateFieldCollection()
            TemplateInfo.Version = TemplateVersion

            [Structure] = New CLS_BookStructure(AssemblyName, BookInfo, "Book para el registro de Restriction", TemplateInfo)
        Catch ex As Exception
            ' Any failure is rethrown with the method name prefixed and the original kept as the
            ' inner exception, so the method never returns Nothing.
            Throw New Exception(String.Format("CLS_RestrictionTCBAL.GetBookStructure: {0}", ex.Message), ex)
        End Try
        Return [Structure]
    End Function

    Public Function GetEntityObject(ByVal Id As Integer) As EntityObjects.CLS_RestrictionTCINFO
        Try
            ' Uses a new DAL instance rather than m_EntityObjectDAL. A failure is printed to the
            ' console and rethrown as a plain Exception that carries only the prefixed message.
            Dim dal As New DataLayer.CLS_RestrictionTCDAL
            Return dal.GetEntityObject(Id)
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_RestrictionTCBAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Restricctiones pendientes
    ''' </summary>
    ''' <param name="HotelCode"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetRestrictionPendiente(ByVal HotelCode As String) As List(Of EntityObjects.CLS_RestrictionTCINFO)
        Try
            Dim dal As New DataLayer.CLS_RestrictionTCDAL
            ' Returns the DAL's list for the hotel unchanged. Errors are printed and rethrown in
            ' the same way as in GetEntityObject.
            Return dal.GetRestrictionPendiente(HotelCode)
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_RestrictionTCBAL.GetRestrictionPendiente: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Sends one restriction record to the channel and returns the raw response text. It returns an
    ''' empty string when the record's date range has nothing left to send. The record is changed
    ''' (Start, Estatus, Sync) and saved through Save on every path that returns, so the caller sees
    ''' the updated object.
    ''' </summary>
    Public Function ResponseInterfase(ByVal obj As EntityObjects.CLS_RestrictionTCINFO, ByVal ServiceWindows As Boolean) As String
        ' SecurityProtocol is a process-wide setting, so forcing TLS 1.2 here also applies to
        ' every later request the process makes.
        System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12

        ' Only the endpoint from My.Settings is fixed here. Method, headers, timeout and body are
        ' set once the message has been built.
        Dim myRequest As System.Net.WebRequest = System.Net.WebRequest.Create(My.Settings.HTNGEndpoint)

        ' The hotel record supplies the channel user name and password. It is fetched by copying
        ' HotelCode into an empty CLS_HotelTCInfo and replacing that object with what
        ' GetEntityObject returns.
        Dim BalHT As New CLS_HotelTCBAL()
        Dim ObjHT As New EntityObjects.CLS_HotelTCInfo()
        ObjHT.HotelCode = obj.HotelCode
        ObjHT = BalHT.GetEntityObject(ObjHT)

        ' Saving a new CLS_MsgIdTCINFO with Id 0 and Origen set to BookName yields the value used
        ' for MessageID, EchoToken and TransactionIdentifier. Because this runs before the date
        ' checks, each call uses up at least one id even when nothing is sent.
        Dim MsgId = New CLS_MsgIdTCBAL().Save(New EntityObjects.CLS_MsgIdTCINFO With {.Id = 0, .Origen = BookName})
        Dim xmlMsg As String = String.Empty
        ' The envelope comes from the Restriction resource and is filled by plain string
        ' replacement of @ placeholders. Replace does nothing when a placeholder is absent, so the
        ' resource and these names must stay in step.
        xmlMsg = My.Resources.Restriction

        xmlMsg = xmlMsg.Replace("@MessageID", MsgId)
        ' Text from the records is escaped, so markup characters such as & or < stay data.
        xmlMsg = xmlMsg.Replace("@Username", Security.SecurityElement.Escape(ObjHT.UserName))
        xmlMsg = xmlMsg.Replace("@Password", Security.SecurityElement.Escape(ObjHT.Password))
        xmlMsg = xmlMsg.Replace("@HotelCode", Security.SecurityElement.Escape(obj.HotelCode))
        xmlMsg = xmlMsg.Replace("@EchoToken", MsgId)
        ' Local time at second precision with no zone offset, shaped yyyy-MM-ddTHH:mm:ss, from one
        ' reading of the clock.
        Dim Stamp As Date = DateAndTime.Now
        xmlMsg = xmlMsg.Replace("@TimeStamp", String.Format("{0}-{1}-{2}T{3}:{4}:{5}", Stamp.Year.ToString("0000"),
                                                                                                    Stamp.Month.ToString("00"),
                                                                                                    Stamp.Day.ToString("00"),
                                                                                                    Stamp.Hour.ToString("00"),
                                                                                                    Stamp.Minute.ToString("00"),
                                                                                                    Stamp.Second.ToString("00"),
                                                                                                   Stamp.Millisecond.ToString))
        xmlMsg = xmlMsg.Replace("@Version", "1.001")
        xmlMsg = xmlMsg.Replace("@TransactionIdentifier", MsgId)
        xmlMsg = xmlMsg.Replace("@MessageContentCode", Security.SecurityElement.Escape(obj.MessageContentCode))

        Dim RestMsg As String = String.Empty
        ' The AvailStatusMessage fragment is filled separately from the RestrictionMsg resource
        ' and is then spliced into the envelope at @AvailStatusMessage.
        RestMsg = My.Resources.RestrictionMsg

        ' A start date in the past is moved to today, and the Save that runs below stores that
        ' change. Example: with Start on day 3, Endd on day 5 and today day 10, Start becomes day
        ' 10, which is after Endd, so the next branch closes the record without sending.
        If obj.Start.Date < Now.Date Then obj.Start = Now.Date

        ' After the clamp, an Endd earlier than Start means nothing remains to send. The record is
        ' cleared, saved, and an empty string is returned before any request is made.
        If obj.Endd < obj.Start Then
            obj.Estatus = 0
            obj.Sync = 0
            Save(obj)
            Return ""
        Else

            ' With Sync 0, the whole Start to Endd range is sent.
            If obj.Sync = 0 Then
                RestMsg = RestMsg.Replace("@Start", obj.Start.ToString("yyyy-MM-dd"))
                RestMsg = RestMsg.Replace("@End", obj.Endd.ToString("yyyy-MM-dd"))
            Else
                ' With Sync set, the SyncStart to SyncEndd window is clipped to the Start to Endd
                ' range. F1 and F2 keep the sync bound, F3 and F4 fall back to Start or Endd, and
                ' an empty code means the window lies wholly outside the range. Example: Start 10,
                ' Endd 20, SyncStart 5, SyncEndd 15 gives F3 and F2, so days 10 to 15 are sent. A
                ' SyncStart of 25 gives an empty FI, and the record is closed unsent.
                Dim FI As String = IIf(obj.SyncStart >= obj.Start, IIf(obj.SyncStart <= obj.Endd, "F1", ""), "F3")
                Dim FF As String = IIf(obj.SyncEndd <= obj.Endd, IIf(obj.SyncEndd >= obj.Start, "F2", ""), "F4")
                If FI <> "" And FF <> "" Then
                    RestMsg = RestMsg.Replace("@Start", IIf(FI = "F1", obj.SyncStart.ToString("yyyy-MM-dd"), obj.Start.ToString("yyyy-MM-dd")))
                    RestMsg = RestMsg.Replace("@End", IIf(FF = "F2", obj.SyncEndd.ToString("yyyy-MM-dd"), obj.Endd.ToString("yyyy-MM-dd")))
                Else
                    ' A sync window with no overlap is handled like an expired range: Estatus and
                    ' Sync are cleared, the record is saved, and an empty string is returned.
                    obj.Estatus = 0
                    obj.Sync = 0
                    Save(obj)
                    Return ""
                End If
            End If

            ' codes fills the attribute slot at @RatePlanCode, so it holds complete name="value"
            ' pairs rather than a bare code. Code 1 maps InvTypeCode through
            ' GetEntityObjectByClaveFront and falls back to the trimmed value when the lookup's
            ' Clave is empty. Code 3 sends both codes with InvTypeCode unmapped. Code 6, and any
            ' code not listed, sends no attribute.
            Dim codes As String = String.Empty
            Select Case obj.MessageContentCode
                Case "2"
                    codes = "RatePlanCode=""" & Security.SecurityElement.Escape(obj.RatePlanCode) & """"
                Case "6"
                    codes = ""
                Case "1"
                    codes = "InvTypeCode=""" & Security.SecurityElement.Escape(If(New CLS_InvTypeCodeTCBAL().GetEntityObjectByClaveFront(obj.InvTypeCode).Clave = "", obj.InvTypeCode.Trim, New CLS_InvTypeCodeTCBAL().GetEntityObjectByClaveFront(obj.InvTypeCode).Clave)) & """"
                Case "3"
                    codes = "RatePlanCode=""" & Security.SecurityElement.Escape(obj.RatePlanCode) & """ InvTypeCode=""" & Security.SecurityElement.Escape(obj.InvTypeCode) & """"
            End Select

            RestMsg = RestMsg.Replace("@RatePlanCode", codes)
            RestMsg = RestMsg.Replace("@Mon", IIf(obj.Mon = True, "1", "0"))
            RestMsg = RestMsg.Replace("@Tue", IIf(obj.Tue = True, "1", "0"))
            RestMsg = RestMsg.Replace("@Weds", IIf(obj.Weds = True, "1", "0"))
            RestMsg = RestMsg.Replace("@Thur", IIf(obj.Thur = True, "1", "0"))
            RestMsg = RestMsg.Replace("@Fri", IIf(obj.Fri = True, "1", "0"))
            RestMsg = RestMsg.Replace("@Sat", IIf(obj.Sat = True, "1", "0"))
            RestMsg = RestMsg.Replace("@Sun", IIf(obj.Sun = True, "1", "0"))
            RestMsg = RestMsg.Replace("@Status", Security.SecurityElement.Escape(obj.Status))
            ' A second id from the same Save call becomes the UniqueID of the status message,
            ' separate from MsgId.
            Dim resid = New CLS_MsgIdTCBAL().Save(New EntityObjects.CLS_MsgIdTCINFO With {.Id = 0, .Origen = BookName})
            ' The Restriction value is compared after Trim, so a Boxed value with surrounding
            ' spaces still splits in two. Any other value is escaped and sent as a single message.
            If obj.Restriction.Trim = "Boxed" Then
                Dim residArrival = New CLS_MsgIdTCBAL().Save(New EntityObjects.CLS_MsgIdTCINFO With {.Id = 0, .Origen = BookName})
                ' "Boxed" is sent as two AvailStatusMessage blocks built from the same filled
                ' template. The first carries Departure and UniqueID resid, the second Arrival and
                ' its own id residArrival.
                RestMsg = RestMsg.Replace("@Restriction", "Departure").Replace("@UniqueID", resid) & RestMsg.Replace("@Restriction", "Arrival").Replace("@UniqueID", residArrival)
            Else
                RestMsg = RestMsg.Replace("@Restriction", Security.SecurityElement.Escape(obj.Restriction))
                RestMsg = RestMsg.Replace("@UniqueID", resid)
            End If
            xmlMsg = xmlMsg.Replace("@AvailStatusMessage", RestMsg)
            Dim byteArray As Byte()
            ' The body is sent as UTF-8, as its header says. ContentLength is taken from this byte
            ' count, so both must come from the same array.
            byteArray = System.Text.Encoding.UTF8.GetBytes(xmlMsg)
            ' The exact bytes about to be posted are passed to SaveXML with the Rest label before
            ' the request is made, so this call also happens when the post later fails.
            SaveXML("Rest", byteArray)


            myRequest.Method = "POST"
            myRequest.ContentLength = byteArray.Length
            myRequest.ContentType = "text/xml; charset=UTF-8"
            ' The limit is 15 seconds. On a timeout or an error status, GetResponse throws
            ' WebException, which this method does not catch, and the record stays pending.
            myRequest.Timeout = 15000

            myRequest.Headers.Add("SOAPAction", "URI-of-action")
            ' In WebRequest, ContentLength must be set before GetRequestStream. The body is
            ' written and the stream is closed by Using before GetResponse sends the request.
            Using dataStream As IO.Stream = myRequest.GetRequestStream()
                dataStream.Write(byteArray, 0, byteArray.Length)
            End Using

            Using response As System.Net.HttpWebResponse = CType(myRequest.GetResponse(), System.Net.HttpWebResponse)

                ' The whole response body is read as text. It is handed unparsed to SetNewMensaje
                ' together with ServiceWindows, and is then returned to the caller.
                Dim reader As New IO.StreamReader(response.GetResponseStream())
                Dim StrVuelta As String = reader.ReadToEnd()
                reader.Close()
                ' The record is saved with Estatus 0 and Sync 0 once the channel has answered.
                obj.Estatus = 0
                obj.Sync = 0
                Save(obj)
                SetNewMensaje(StrVuelta, ServiceWindows)

                Return StrVuelta
            End Using

        End If

    End Function

    ''' <summary>
    ''' An Id of 0 inserts the record and returns the id the DAL's Insert gives back; any other Id
    ''' updates the record and returns that Id. A Nothing argument raises an exception that the
    ''' Catch below rewraps like every other failure, so every error is printed and rethrown with
    ''' the prefixed message.
    ''' </summary>
    Public Function Save(ByVal EntityObject As EntityObjects.CLS_RestrictionTCINFO) As Integer
        Dim Id As Integer = 0
        Try
            If Not EntityObject Is Nothing Then
                With EntityObject
                    If EntityObject.Id = 0 Then
                        Id = m_EntityObjectDAL.Insert(EntityObject)
                    Else
                        m_EntityObjectDAL.Update(EntityObject)
                        Id = .Id
                    End If
                    Return Id
                End With
            Else
                Throw New Exception("No recibí el parámetro correcto para guardar los datos.")
            End If
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_RestrictionTCDAL.Save: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Returns the subset stored under SubSetName when there is one. Otherwise it creates the
    ''' subset only when a book named BookName already exists (GetId above 0), and returns Nothing
    ''' when it does not.
    ''' </summary>
    Public Function GetOrCreateDefaultSubset() As eBook.EntityObjects.InternalBooks.CLS_SubsetInfo
        Dim Info As eBook.EntityObjects.InternalBooks.CLS_SubsetInfo = Nothing
        Dim Bal As New eBook.BusinessLayer.InternalBooks.CLS_SubSet
        Dim SubSet As eBook.EntityObjects.InternalBooks.CLS_SubsetInfo
        SubSet = Bal.GetSubSetConfiguration(SubSetName)
        If Not SubSet Is Nothing Then
            Info = SubSet
        Else
            'Obtener el Libro para Grid
            Dim BookBus As New CLS_Book
            Dim BookId As Integer = BookBus.GetId(BookName)
            If BookId > 0 Then
                'Creando el SubSet
                SubSet = New eBook.EntityObjects.InternalBooks.CLS_SubsetInfo
                SubSet.AllowEdit = True
                SubSet.AllowNew = True
                SubSet.MultiSelect = True
                SubSet.AllowEditOnGrid = True
                SubSet.Code = SubSetName
                SubSet.DisplayEmailButton = False
                SubSet.DisplayExcelButton = True
                SubSet.DisplayPreviewButton = True
                SubSet.SourceId = BookId
                SubSet.SourceType = eBook.EntityObjects.InternalBooks.CLS_SubsetInfo.eSubSetSourceType.book
                SubSet.Title = BookName
                ' The id returned by Save is written back before the button is built, because the
                ' button's IdConfiguracion points to this subset.
                SubSet.Id = Bal.Save(SubSet)

                'Crear el botón de Sincronizar
                Dim BalBoton As New eBook.BusinessLayer.InternalBooks.CLS_Button
                Dim btnInfo = New eBOOK.EntityObjects.InternalBooks.CLS_ButtonInfo
                btnInfo.ProgramName = eBOOK.EntityObjects.InternalBooks.CLS_ButtonInfo.eProgramName.ROOM_TIPE.ToString
                btnInfo.ProgramSectionName = "Sincronizar"
                btnInfo.Prompt = eBOOK.EntityObjects.InternalBooks.CLS_ButtonInfo.eSectionProgramName.btn_Sincronizar.ToString
                btnInfo.Description = "Sincronizar Restriciones"
                btnInfo.MinetraOptionType = Estuder.EntityObjects.CLS_OptionTypeInfo.eMinetraElement.Button
                btnInfo.ProcessType = eBOOK.EntityObjects.InternalBooks.CLS_ButtonInfo.eType.Procedure
                Dim cnn_bal As New eBook.BusinessLayer.InternalBooks.CLS_ProceduresDbBAL
                ' The button runs the procedure saved by SetProcessDefault, which builds the code
                ' Procedure_Process_SyncRestriction from the same parts. Id is read directly from
                ' the lookup result, so that procedure has to be stored before this runs.
                btnInfo.OptionTypeId = cnn_bal.GetEntityObjects("Procedure_Process_SyncRestriction").Id
                btnInfo.IdConfiguracion = SubSet.Id
                BalBoton.Save(btnInfo)

                Info = SubSet
            End If
        End If
        Return Info
    End Function

    ''' <summary>
    ''' Attaches lookup help to six template fields of the stored book. Each field is found by
    ''' FieldName, section E and the book's TemplateId, and its HelpId comes from the matching
    ''' catalog business class. A field that is not found is skipped; when several match, only the
    ''' first is updated and saved.
    ''' </summary>
    Public Sub SetHelpDefault()
        Dim LibroBus As New eBOOK.BusinessLayer.CLS_Book
        ' GetBook runs before the Try, so its exceptions do not pass through the Catch below.
        ' LibroInfo.TemplateId is used in every one of the six searches.
        Dim LibroInfo As eBOOK.EntityObjects.CLS_BookInfo = LibroBus.GetBook(BookName)
        Try
            Dim business As New CLS_HotelTCBAL
            Dim FieldCol = eBook.BusinessLayer.CLS_Template_Fields.FindBy(New eBook.BusinessLayer.CLS_Template_Fields With {.FieldName = "HotelCode", .SectionType = "E"c, .ActualizaChecka = True, .TemplateId = LibroInfo.TemplateId})
            If Not FieldCol Is Nothing AndAlso FieldCol.Count > 0 Then
                Dim field = FieldCol(0)
                field.HelpId = business.GetHelpId
                field.Save()
            End If

            Dim businessMsgContent As New CLS_MessageContentCodeTCBAL
            FieldCol = eBook.BusinessLayer.CLS_Template_Fields.FindBy(New eBook.BusinessLayer.CLS_Template_Fields With {.FieldName = "MessageContentCode", .SectionType = "E"c, .TemplateId = LibroInfo.TemplateId})
            If Not FieldCol Is Nothing AndAlso FieldCol.Count > 0 Then
                Dim field = FieldCol(0)
                field.HelpId = businessMsgContent.GetHelpId
                field.Save()
            End If

            Dim businessRatePlan As New CLS_RatePlanTCBAL
            FieldCol = eBook.BusinessLayer.CLS_Template_Fields.FindBy(New eBook.BusinessLayer.CLS_Template_Fields With {.FieldName = "RatePlanCode", .SectionType = "E"c, .TemplateId = LibroInfo.TemplateId})
            If Not FieldCol Is Nothing AndAlso FieldCol.Count > 0 Then
                Dim field = FieldCol(0)
                field.HelpId = businessRatePlan.GetHelpId
                field.Save()
            End If

            Dim businessInvType As New CLS_InvTypeCodeTCBAL
            FieldCol = eBook.BusinessLayer.CLS_Template_Fields.FindBy(New eBook.BusinessLayer.CLS_Template_Fields With {.FieldName = "InvTypeCode", .SectionType = "E"c, .TemplateId = LibroInfo.TemplateId})
            If Not FieldCol Is Nothing AndAlso FieldCol.Count > 0 Then
                Dim field = FieldCol(0)
                field.HelpId = businessInvType.GetHelpId
                field.Save()
            End If

            Dim businessRestType As New CLS_RestrictionTypeTCBAL
            ' The restriction type field is the one that GetTemplateFieldCollection names after
            ' BookName.
            FieldCol = eBook.BusinessLayer.CLS_Template_Fields.FindBy(New eBook.BusinessLayer.CLS_Template_Fields With {.FieldName = BookName, .SectionType = "E"c, .TemplateId = LibroInfo.TemplateId})
            If Not FieldCol Is Nothing AndAlso FieldCol.Count > 0 Then
                Dim field = FieldCol(0)
                field.HelpId = businessRestType.GetHelpId
                field.Save()
            End If

            Dim businessRestStatus As New CLS_RestrictionStatusTCBAL
            FieldCol = eBook.BusinessLayer.CLS_Template_Fields.FindBy(New eBook.BusinessLayer.CLS_Template_Fields With {.FieldName = "Status", .SectionType = "E"c, .TemplateId = LibroInfo.TemplateId})
            If Not FieldCol Is Nothing AndAlso FieldCol.Count > 0 Then
                Dim field = FieldCol(0)
                field.HelpId = businessRestStatus.GetHelpId
                field.Save()
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes occupancy for the range in blocks, then writes restriction records for each
    ''' inventory type of the hotel. For each type it writes one Open record over the whole range
    ''' and one Close record for each day that GetOcupacionByCierre returns. Returns True when all
    ''' of this ran. It returns False on the first exception and leaves the records already saved in
    ''' place.
    ''' </summary>
    Public Function SetRestrictions(ByVal HotelCode As String, FhaInicial As Date, FhaFinal As Date, ByVal ServiceWindows As Boolean) As Boolean
        Dim objOccup As New CLS_dbOcupTCBAL
        Try
            ' Each block is 31 days long with both ends included: it ends 30 days after its start,
            ' and the next block begins the day after. Example: from day 1 to day 45, the loop
            ' handles days 1 to 31, then stops because the next block end (day 62) is not before
            ' day 45. The call after the loop then handles days 32 to 45.
            Dim FhaFinalBloque As Date = DateAdd(DateInterval.Day, 30, FhaInicial)
            Dim FhaInicialOriginal As Date = FhaInicial
            While (FhaFinalBloque < FhaFinal)
                objOccup.SetOcupacion(HotelCode, FhaInicial, FhaFinalBloque, ServiceWindows)
                FhaInicial = DateAdd(DateInterval.Day, 1, FhaFinalBloque)
                FhaFinalBloque = DateAdd(DateInterval.Day, 30, FhaInicial)
            End While
            'Obtener las Ocupaciones.
            objOccup.SetOcupacion(HotelCode, FhaInicial, FhaFinal, ServiceWindows)
            ' The loop moved FhaInicial forward, so it is restored before the records are built
            ' over the full original range.
            FhaInicial = FhaInicialOriginal
            'Mandar las restricciones
            Dim inv As New BusinessLayer.CLS_InvTypeCodeTCBAL
            Dim listInv = inv.GetEntityObjectByHotelCode(HotelCode)
            For Each invRecord In listInv
                ' Each record is a new info object saved through Save without setting an Id.
                ' Estatus 1 is the value that ResponseInterfase resets to 0 after a send.
                Dim objrest As New CLS_RestrictionTCBAL
                Dim restInfo As New EntityObjects.CLS_RestrictionTCINFO
                restInfo.HotelCode = HotelCode
                restInfo.InvTypeCode = invRecord.Clave
                restInfo.Start = FhaInicial
                restInfo.Endd = FhaFinal
                restInfo.Mon = True
                restInfo.Thur = True
                restInfo.Tue = True
                restInfo.Weds = True
                restInfo.Fri = True
                restInfo.Sat = True
                restInfo.Sun = True
                ' Content code 1 makes ResponseInterfase send the InvTypeCode attribute, mapped
                ' through GetEntityObjectByClaveFront. Here InvTypeCode is the inventory record's
                ' Clave.
                restInfo.MessageContentCode = 1
                restInfo.Restriction = "Master"
                restInfo.Status = "Open"
                restInfo.Estatus = 1
                objrest.Save(restInfo)

                ' Each Close record covers a single day, with Start and Endd both set to the
                ' occupancy date. These records are saved after the Open record for the same
                ' inventory type.
                Dim listOccup = objOccup.GetOcupacionByCierre(HotelCode, invRecord.Clave, FhaInicial, FhaFinal)
                For Each occupc In listOccup
                    Dim objrestCer As New CLS_RestrictionTCBAL
                    Dim restInfoCer As New EntityObjects.CLS_RestrictionTCINFO
                    restInfoCer.HotelCode = HotelCode
                    restInfoCer.InvTypeCode = invRecord.Clave
                    restInfoCer.Start = occupc.Fecha
                    restInfoCer.Endd = occupc.Fecha
                    restInfoCer.Mon = True
                    restInfoCer.Thur = True
                    restInfoCer.Tue = True
                    restInfoCer.Weds = True
                    restInfoCer.Fri = True
                    restInfoCer.Sat = True
                    restInfoCer.Sun = True
                    restInfoCer.MessageContentCode = 1
                    restInfoCer.Restriction = "Master"
                    restInfoCer.Status = "Close"
                    restInfoCer.Estatus = 1
                    objrestCer.Save(restInfoCer)
                Next

            Next
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Sub SetProcessDefault()
        Try
            Dim cnn_bal As New eBook.BusinessLayer.InternalBooks.CLS_ProceduresDbBAL
            Dim cnn_info As New eBook.EntityObjects.InternalBooks.CLS_ProceduresDbInfo
            'Creando Parametros del procedimiento.
            Dim par_bal As New eBook.BusinessLayer.InternalBooks.CLS_ProgramParametersBAL
            Dim par_info As New eBook.EntityObjects.InternalBooks.CLS_ProgramParametersInfo
            Dim par_info1 As New eBook.EntityObjects.InternalBooks.CLS_ProgramParametersInfo

            Dim pid As Integer

            With cnn_info
                .Name = String.Format("Process_{0}", "SyncRestriction")
                .Description = .Name
                ' Code becomes Procedure_Process_SyncRestriction, the same string
                ' GetOrCreateDefaultSubset looks up for its button.
                .Code = String.Format("Procedure_{0}", .Name)
                ' A lookup that throws is taken to mean there is no existing procedure, so Id 0 is
                ' saved. Otherwise the existing Id is passed on, so running the method again
                ' reuses the same entry instead of passing 0.
                Try
                    .Id = cnn_bal.GetEntityObjects(.Code).Id
                Catch ex As Exception
                    .Id = 0
                End Try
                .StoredProcedure = My.Resources.ProcessSyncRestriction
            End With
            pid = cnn_bal.Save(cnn_info)
            ' Parameters are written only when Save returned a positive id. Each parameter reuses
            ' the Id of a parameter with the same name on this procedure, or 0 when its lookup
            ' throws.
            If pid > 0 Then
                par_info.ProcedureId = pid
                par_info.Name = "@FI"
                Try
                    par_info.Id = par_bal.GetEntityObjects(par_info.Name, par_info.ProcedureId).Id
                Catch ex As Exception
                    par_info.Id = 0
                End Try
                par_info.Description = "Fecha Inicial"
                par_info.Comparator = "="
                par_info.Type = "ENTRADA"
                par_info.FieldType = "FECHA"
                par_bal.Save(par_info)

                par_info1.ProcedureId = pid
                par_info1.Name = "@FF"
                Try
                    par_info1.Id = par_bal.GetEntityObjects(par_info1.Name, par_info1.ProcedureId).Id
                Catch ex As Exception
                    par_info1.Id = 0
                End Try
                par_info1.Description = "Fecha Final"
                par_info1.Comparator = "="
                par_info1.Type = "ENTRADA"
                par_info1.FieldType = "FECHA"
                par_bal.Save(par_info1)

                ' The entry is read back by pid, rather than reusing cnn_info, before the base
                ' stored procedure is updated.
                cnn_bal.UpdateBaseStoredProcedure(cnn_bal.GetEntityObjects(pid))
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
End Class
'------------------------------------------------------------------------------
End Namespace
'------------------------------------------------------------------------------
