' Registers rate plans as a platform book and sends each plan, with its rates, as an XML message
' built from resource templates to the endpoint in the HTNGEndpoint setting. GetBookStructure with
' its field template, GetOrCreateDefaultSubset, GetHelpId, SetHelpDefault, SetProcessDefault and
' SetTriggers create the book, its screen subset and buttons, lookup helps, stored procedures and
' insert trigger. SendRatePlan checks a plan's dates and rate children and marks it Estatus 1.
' ResponseInterfase builds and posts the message, saves the plan back with Estatus and Sync at 0,
' and sets Estatus 2 when the reply contains "Error". Both constructors fill the process-wide
' configuration and service user only when they are not set yet, so later instances reuse them.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore.DataLayer
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore.EntityObjects
Namespace BusinessLayer
    ''' <summary>
    ''' Business layer for the rate plan book. Its only instance field is a data-access object;
    ''' every other method works from the shared global configuration and user that the constructors
    ''' prepare.
    ''' </summary>
    Public Class CLS_RatePlanTCBAL

#Region "Campos"
        ''' <summary>
        ''' Representa el libro principal del objeto de integración
        ''' </summary>
        Public Const BookName As String = "RatePlan"
        ''' <summary>
        ''' BookName is used for the book, its template, the subset title, the message id origin,
        ''' the trigger's book and the saved XML, so it links every setup and send step. SubSetName
        ''' is the code GetOrCreateDefaultSubset looks for; with a new value the next call finds
        ''' nothing and builds a second subset with its own buttons.
        ''' </summary>
        Public Const SubSetName As String = "SubSet-RatePlan"
#End Region

#Region "Propiedades"
        ''' <summary>
        ''' Representa la capa de acceso a datos para la tabla RatePlan
        ''' </summary>
        Private m_EntityObjectDAL As New CLS_RatePlanTCDAL

        ''' <summary>
        ''' GetBookStructure copies this string onto the template next to the field list. The
        ''' m_EntityObjectDAL above is used only by Save; the read methods each build their own
        ''' CLS_RatePlanTCDAL per call.
        ''' </summary>
        Public Const TemplateVersion As String = "4.4.6.5"
#End Region

#Region "Constructores"

        ''' <summary>
        ''' Reads the configuration from its default location. Both constructors run the same two
        ''' guarded steps and differ only in what they pass to CLS_Config99.
        ''' </summary>
        Public Sub New() 'Carga el sistema LORVAVEX por default

            ' OrElse short-circuits, so SystemConnectionString is read only when CONFIG exists. A
            ' blank string after Trim counts as unconfigured and loads a fresh object, which
            ' replaces the shared one for the whole process.
            If LORVAVEX.PROCNASA.GLOBAL.CONFIG Is Nothing OrElse LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString.Trim = "" Then
                LORVAVEX.PROCNASA.GLOBAL.CONFIG = New LORVAVEX.PROCNASA.BusinessLayer.CLS_Config99("Lorvavex")
                With LORVAVEX.PROCNASA.GLOBAL.CONFIG
                    ' Read has to run before the copies below, since the three connection strings
                    ' it loads are what they copy.
                    .Read()

                    ' The generic CONN_STRING_* slots are filled from the named strings just read:
                    ' SIST from the Welravia string, PASS from the Pass string and BOOK from the
                    ' System string.
                    .CONN_STRING_SIST = .WelraviaConnectionString
                    .CONN_STRING_PASS = .PassConnectionString
                    .CONN_STRING_BOOK = .SystemConnectionString

                    ' The system key gets this fixed value only when the configuration is loaded
                    ' here; a configuration already present keeps its own key.
                    .CLAVE_SISTEMA = "Interfase_eRevMax"
                End With
            End If

            ' The service user is loaded only when none is set or its Login is blank, so a user
            ' already in place is not replaced.
            If LORVAVEX.PROCNASA.GLOBAL.gUsuario Is Nothing OrElse LORVAVEX.PROCNASA.GLOBAL.gUsuario.Login.Trim = "" Then
                ' Login and password come from My.Settings. When ExistUsuario_ returns False,
                ' gUsuario is left as it was, possibly Nothing, and the constructor still finishes
                ' without error.
                If LORVAVEX.PROCNASA.Classes.CLS_USUARIO.ExistUsuario_(My.Settings.ServiceLogin, My.Settings.ServicePassword) Then
                    ' The user is fetched by login alone, after the check above has passed with
                    ' both login and password.
                    LORVAVEX.PROCNASA.GLOBAL.gUsuario = LORVAVEX.PROCNASA.Classes.CLS_USUARIO.GetUsuaurioByLogin_(My.Settings.ServiceLogin)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Same steps as the default constructor, except that the configuration is read from the
        ''' given path. The path is used only when the configuration has to be loaded.
        ''' </summary>
        Public Sub New(_PathLorvavexSys As String)

            If LORVAVEX.PROCNASA.GLOBAL.CONFIG Is Nothing OrElse LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString.Trim = "" Then
                ' The path goes to CLS_Config99 together with the system name.
                LORVAVEX.PROCNASA.GLOBAL.CONFIG = New LORVAVEX.PROCNASA.BusinessLayer.CLS_Config99("Lorvavex", _PathLorvavexSys)
                With LORVAVEX.PROCNASA.GLOBAL.CONFIG
                    .Read()

                    .CONN_STRING_SIST = .WelraviaConnectionString
                    .CONN_STRING_PASS = .PassConnectionString
                    .CONN_STRING_BOOK = .SystemConnectionString

                    .CLAVE_SISTEMA = "Interfase_eRevMax"
                End With
            End If

            If LORVAVEX.PROCNASA.GLOBAL.gUsuario Is Nothing OrElse LORVAVEX.PROCNASA.GLOBAL.gUsuario.Login.Trim = "" Then
                If LORVAVEX.PROCNASA.Classes.CLS_USUARIO.ExistUsuario_(My.Settings.ServiceLogin, My.Settings.ServicePassword) Then
                    LORVAVEX.PROCNASA.GLOBAL.gUsuario = LORVAVEX.PROCNASA.Classes.CLS_USUARIO.GetUsuaurioByLogin_(My.Settings.ServiceLogin)
                End If
            End If

        End Sub

#End Region

#Region "Métodos"

        ''' <summary>
        ''' Builds the field layout of the book's header section for GetBookStructure; every field
        ''' uses SectionType "E". Each block creates a new field object, sets it, adds it and then
        ''' advances the position. Y starts at 5 and rises by 20 before each field, and TabIndex
        ''' starts at 0 and rises by 5, so field n sits at Y = 5 + 20n with TabIndex 5n. The first
        ''' field, HotelCode, gets Y 25 and TabIndex 5; the 28th and last, CveCia, gets Y 565 and
        ''' TabIndex 140.
        ''' </summary>
        Public Function GetTemplateFieldCollection() As CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection
            'Cargamos una nueva coleccion
            Dim _Col As New CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection
            ' This first instance is replaced at the start of the first block. Each field added to
            ' the collection is its own fresh object, so later changes to _Obj never touch a field
            ' already added.
            Dim _Obj As New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields

            'Variables usuales dentro del template
            Dim _dtCoordY As Double = 5
            ' Vertical gap between fields. All fields share Coord_X 5, so they stack in one
            ' column.
            Dim _dtCoordYInc As Double = 20

            Dim _dtTabIndex As Double = 0
            ' Every field uses the same tab step, so the tab order follows the vertical order.
            Dim _dtTabIndexInc As Double = 5

            ' The position advances before the first field as well, so no field sits at the
            ' starting Y of 5.
            _dtCoordY += _dtCoordYInc
            _dtTabIndex += _dtTabIndexInc

            _Obj = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            _Obj.Coord_X = 5
            _Obj.Coord_Y = _dtCoordY
            _Obj.Description = "HotelCode"
            ' SetHelpDefault finds this field by the literal "HotelCode" to attach the hotel help,
            ' so that name and this FieldName must stay the same.
            _Obj.FieldName = "HotelCode"
            ' The template uses the type codes CLAVE, SINO, FECHA, TEXTO and NUMERO. HotelCode is
            ' a CLAVE field left optional; among the visible CLAVE fields, only RateList is
            ' optional as well.
            _Obj.FieldType = "CLAVE"
            _Obj.isMandatory = False
            _Obj.TabIndex = _dtTabIndex
            _Obj.Width = 112
            _Obj.Hide = False
            _Obj.Length = 500
            _Obj.Read_Only = False
            _Obj.DefaultValue = ""
            _Obj.SectionType = "E"
            _Obj.ActualizaChecka = True
            _Col.Add(_Obj)
            _dtCoordY += _dtCoordYInc
            _dtTabIndex += _dtTabIndexInc
            _Obj = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            _Obj.Coord_X = 5
            _Obj.Coord_Y = _dtCoordY
            _Obj.Description = "RestrictedDisplayIndicator"
            _Obj.FieldName = "RestrictedDisplayIndicator"
            _Obj.FieldType = "SINO"
            ' RestrictedDisplayIndicator is a SINO field. ResponseInterfase sends 1 only when the
            ' stored value equals the text "True", and 0 otherwise.
            _Obj.isMandatory = True
            _Obj.TabIndex = _dtTabIndex
            _Obj.Width = 112
            _Obj.Hide = False
            _Obj.Length = 500
            _Obj.Read_Only = False
            _Obj.DefaultValue = ""
            _Obj.SectionType = "E"
            _Obj.ActualizaChecka = True
            _Col.Add(_Obj)
            _dtCoordY += _dtCoordYInc
            _dtTabIndex += _dtTabIndexInc
            _Obj = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            _Obj.Coord_X = 5
            _Obj.Coord_Y = _dtCoordY
            _Obj.Description = "RatePlanCode"
            _Obj.FieldName = "RatePlanCode"
            _Obj.FieldType = "CLAVE"
            _Obj.isMandatory = True
            _Obj.TabIndex = _dtTabIndex
            _Obj.Width = 112
            _Obj.Hide = False
            _Obj.Length = 500
            _Obj.Read_Only = False
            _Obj.DefaultValue = ""
            _Obj.SectionType = "E"
            _Obj.ActualizaChecka = True
            ' RatePlanCode is the only field marked Unique. GetEntityObject and RatePlanExists use
            ' it together with HotelCode as the lookup key.
            _Obj.Unique = True
            _Col.Add(_Obj)
            _dtCoordY += _dtCoordYInc
            _dtTabIndex += _dtTabIndexInc
            _Obj = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            _Obj.Coord_X = 5
            _Obj.Coord_Y = _dtCoordY
            _Obj.Description = "RatePlanCategory"
            _Obj.FieldName = "RatePlanCategory"
            ' SetHelpDefault attaches the RatePlanCategory help to this field by its name.
            _Obj.FieldType = "CLAVE"
            _Obj.isMandatory = True
            _Obj.TabIndex = _dtTabIndex
            _Obj.Width = 112
            _Obj.Hide = False
            _Obj.Length = 500
            _Obj.Read_Only = False
            _Obj.DefaultValue = ""
            _Obj.SectionType = "E"
            _Obj.ActualizaChecka = True
            _Col.Add(_Obj)
            _dtCoordY += _dtCoordYInc
            _dtTabIndex += _dtTabIndexInc
            _Obj = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            _Obj.Coord_X = 5
            _Obj.Coord_Y = _dtCoordY
            _Obj.Description = "Start"
            _Obj.FieldName = "Start"
            ' Start and Endd bound the plan. SendRatePlan rejects a plan whose Start is after its
            ' Endd, and any rate that lies outside these two dates.
            _Obj.FieldType = "FECHA"
            _Obj.isMandatory = True
            _Obj.TabIndex = _dtTabIndex
            _Obj.Width = 112
            _Obj.Hide = False
            _Obj.Length = 500
            _Obj.Read_Only = False
            _Obj.DefaultValue = ""
            _Obj.SectionType = "E"
            _Obj.ActualizaChecka = True
            _Col.Add(_Obj)
            _dtCoordY += _dtCoordYInc
            _dtTabIndex += _dtTabIndexInc
            _Obj = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            _Obj.Coord_X = 5
            _Obj.Coord_Y = _dtCoordY
            _Obj.Description = "Endd"
            ' Endd is the name the code uses for the end date everywhere: in the help columns, in
            ' the validation and as the source of the message's @End token.
            _Obj.FieldName = "Endd"
            _Obj.FieldType = "FECHA"
            _Obj.isMandatory = True
            _Obj.TabIndex = _dtTabIndex
            _Obj.Width = 112
            _Obj.Hide = False
            _Obj.Length = 500
            _Obj.Read_Only = False
            _Obj.DefaultValue = ""
            _Obj.SectionType = "E"
            _Obj.ActualizaChecka = True
            _Col.Add(_Obj)
            _dtCoordY += _dtCoordYInc
            _dtTabIndex += _dtTabIndexInc
            _Obj = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            _Obj.Coord_X = 5
            _Obj.Coord_Y = _dtCoordY
            _Obj.Description = "CurrencyCode"
            _Obj.FieldName = "CurrencyCode"
            ' SetHelpDefault links this field to the currency help.
            _Obj.FieldType = "CLAVE"
            _Obj.isMandatory = True
            _Obj.TabIndex = _dtTabIndex
            _Obj.Width = 112
            _Obj.Hide = False
            _Obj.Length = 500
            _Obj.Read_Only = False
            _Obj.DefaultValue = ""
            _Obj.SectionType = "E"
            _Obj.ActualizaChecka = True
            _Col.Add(_Obj)
            _dtCoordY += _dtCoordYInc
            _dtTabIndex += _dtTabIndexInc
            _Obj = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            _Obj.Coord_X = 5
            _Obj.Coord_Y = _dtCoordY
            _Obj.Description = "RatePlanStatusType"
            _Obj.FieldName = "RatePlanStatusType"
            ' When a plan has no rates, the value "Deactivated" changes what ResponseInterfase
            ' does: the message is still posted, with an empty rate list, instead of being
            ' skipped.
            _Obj.FieldType = "CLAVE"
            _Obj.isMandatory = True
            _Obj.TabIndex = _dtTabIndex
            _Obj.Width = 112
            _Obj.Hide = False
            _Obj.Length = 500
            _Obj.Read_Only = False
            _Obj.DefaultValue = ""
            _Obj.SectionType = "E"
            _Obj.ActualizaChecka = True
            _Col.Add(_Obj)
            _dtCoordY += _dtCoordYInc
            _dtTabIndex += _dtTabIndexInc
            _Obj = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            _Obj.Coord_X = 5
            _Obj.Coord_Y = _dtCoordY
            _Obj.Description = "MarketCode"
            _Obj.FieldName = "MarketCode"
            ' MarketCode and RatePlanQualifier are free text, copied into the message after XML
            ' escaping.
            _Obj.FieldType = "TEXTO"
            _Obj.isMandatory = True
            _Obj.TabIndex = _dtTabIndex
            _Obj.Width = 112
            _Obj.Hide = False
            _Obj.Length = 500
            _Obj.Read_Only = False
            _Obj.DefaultValue = ""
            _Obj.SectionType = "E"
            _Obj.ActualizaChecka = True
            _Col.Add(_Obj)
            _dtCoordY += _dtCoordYInc
            _dtTabIndex += _dtTabIndexInc
            _Obj = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            _Obj.Coord_X = 5
            _Obj.Coord_Y = _dtCoordY
            _Obj.Description = "IsCommissionable"
            _Obj.FieldName = "IsCommissionable"
            ' IsCommissionable also decides the amount sent. When it is not "True", the message
            ' carries 0 in place of Amount.
            _Obj.FieldType = "SINO"
            _Obj.isMandatory = True
            _Obj.TabIndex = _dtTabIndex
            _Obj.Width = 112
            _Obj.Hide = False
            _Obj.Length = 500
            _Obj.Read_Only = False
            _Obj.DefaultValue = ""
            _Obj.SectionType = "E"
            _Obj.ActualizaChecka = True
            _Col.Add(_Obj)
            _dtCoordY += _dtCoordYInc
            _dtTabIndex += _dtTabIndexInc
            _Obj = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            _Obj.Coord_X = 5
            _Obj.Coord_Y = _dtCoordY
            _Obj.Description = "RatePlanQualifier"
            _Obj.FieldName = "RatePlanQualifier"
            _Obj.FieldType = "TEXTO"
            _Obj.isMandatory = True
            _Obj.TabIndex = _dtTabIndex
            _Obj.Width = 112
            _Obj.Hide = False
            _Obj.Length = 500
            _Obj.Read_Only = False
            _Obj.DefaultValue = ""
            _Obj.SectionType = "E"
            _Obj.ActualizaChecka = True
            _Col.Add(_Obj)
            _dtCoordY += _dtCoordYInc
            _dtTabIndex += _dtTabIndexInc
            _Obj = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            _Obj.Coord_X = 5
            _Obj.Coord_Y = _dtCoordY
            _Obj.Description = "Amount"
            _Obj.FieldName = "Amount"
            ' Amount is stored as text and escaped into the message as written; this class does no
            ' numeric check on it.
            _Obj.FieldType = "TEXTO"
            _Obj.isMandatory = True
            _Obj.TabIndex = _dtTabIndex
            _Obj.Width = 112
            _Obj.Hide = False
            _Obj.Length = 500
            _Obj.Read_Only = False
            _Obj.DefaultValue = ""
            _Obj.SectionType = "E"
            _Obj.ActualizaChecka = True
            _Col.Add(_Obj)
            _dtCoordY += _dtCoordYInc
            _dtTabIndex += _dtTabIndexInc
            _Obj = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            _Obj.Coord_X = 5
            _Obj.Coord_Y = _dtCoordY
            _Obj.Description = "IsPercent"
            _Obj.FieldName = "IsPercent"
            ' IsPercent chooses the @AP value in the message: "Percent" when it is "True",
            ' otherwise "Amount".
            _Obj.FieldType = "SINO"
            _Obj.isMandatory = True
            _Obj.TabIndex = _dtTabIndex
            _Obj.Width = 112
            _Obj.Hide = False
            _Obj.Length = 500
            _Obj.Read_Only = False
            _Obj.DefaultValue = ""
            _Obj.SectionType = "E"
            _Obj.ActualizaChecka = True
            _Col.Add(_Obj)
            _dtCoordY += _dtCoordYInc
            _dtTabIndex += _dtTabIndexInc
            _Obj = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            _Obj.Coord_X = 5
            _Obj.Coord_Y = _dtCoordY
            _Obj.Description = "DescriptionSText"
            _Obj.FieldName = "DescriptionSText"
            ' DescriptionSText and DescriptionLText supply the short and long description texts.
            ' In the message they follow the fixed labels "Short description" and "Long
            ' description".
            _Obj.FieldType = "TEXTO"
            _Obj.isMandatory = True
            _Obj.TabIndex = _dtTabIndex
            _Obj.Width = 112
            _Obj.Hide = False
            _Obj.Length = 500
            _Obj.Read_Only = False
            _Obj.DefaultValue = ""
            _Obj.SectionType = "E"
            _Obj.ActualizaChecka = True
            _Col.Add(_Obj)
            _dtCoordY += _dtCoordYInc
            _dtTabIndex += _dtTabIndexInc
            _Obj = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            _Obj.Coord_X = 5
            _Obj.Coord_Y = _dtCoordY
            _Obj.Description = "DescriptionLText"
            _Obj.FieldName = "DescriptionLText"
            _Obj.FieldType = "TEXTO"
            _Obj.isMandatory = True
            _Obj.TabIndex = _dtTabIndex
            _Obj.Width = 112
            _Obj.Hide = False
            _Obj.Length = 500
            _Obj.Read_Only = False
            _Obj.DefaultValue = ""
            _Obj.SectionType = "E"
            _Obj.ActualizaChecka = True
            _Col.Add(_Obj)
            _dtCoordY += _dtCoordYInc
            _dtTabIndex += _dtTabIndexInc
            _Obj = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            _Obj.Coord_X = 5
            _Obj.Coord_Y = _dtCoordY
            _Obj.Description = "RateList"
            _Obj.FieldName = "RateList"
            ' RateList links the plan to its rates: ResponseInterfase and SendRatePlan both pass
            ' it to CLS_RateTCBAL.GetRates.
            _Obj.FieldType = "CLAVE"
            _Obj.isMandatory = False
            _Obj.TabIndex = _dtTabIndex
            _Obj.Width = 112
            _Obj.Hide = False
            _Obj.Length = 500
            _Obj.Read_Only = False
            _Obj.DefaultValue = ""
            _Obj.SectionType = "E"
            _Obj.ActualizaChecka = True
            _Col.Add(_Obj)
            _dtCoordY += _dtCoordYInc
            _dtTabIndex += _dtTabIndexInc

            'Campo Estatus
            _Obj = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            _Obj.Coord_X = 5
            _Obj.Coord_Y = _dtCoordY
            _Obj.Description = "Estatus"
            _Obj.FieldName = "Estatus"
            ' Estatus is the status this class writes: 1 after SendRatePlan validates a plan, 0
            ' once ResponseInterfase gets a reply, and 2 when that reply contains "Error". It
            ' stays visible and editable on the screen.
            _Obj.FieldType = "NUMERO"
            _Obj.isMandatory = False
            _Obj.TabIndex = _dtTabIndex
            _Obj.Width = 112
            _Obj.Hide = False
            _Obj.Length = 500
            _Obj.Read_Only = False
            _Obj.DefaultValue = ""
            _Obj.SectionType = "E"
            _Obj.ActualizaChecka = True
            _Col.Add(_Obj)

            _dtCoordY += _dtCoordYInc
            _dtTabIndex += _dtTabIndexInc

            'Campo MessageId
            _Obj = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            _Obj.Coord_X = 5
            _Obj.Coord_Y = _dtCoordY
            _Obj.Description = "MessageId"
            _Obj.FieldName = "MessageId"
            ' Every field from MessageId to the end of the list is hidden.
            _Obj.FieldType = "TEXTO"
            _Obj.isMandatory = False
            _Obj.TabIndex = _dtTabIndex
            _Obj.Width = 112
            _Obj.Hide = True
            _Obj.Length = 500
            _Obj.Read_Only = False
            _Obj.DefaultValue = ""
            _Obj.SectionType = "E"
            _Obj.ActualizaChecka = True
            _Col.Add(_Obj)

            _dtCoordY += _dtCoordYInc
            _dtTabIndex += _dtTabIndexInc

            'Campo Versión
            _Obj = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            _Obj.Coord_X = 5
            _Obj.Coord_Y = _dtCoordY
            _Obj.Description = "Version"
            _Obj.FieldName = "Version"
            _Obj.FieldType = "TEXTO"
            _Obj.isMandatory = False
            _Obj.TabIndex = _dtTabIndex
            _Obj.Width = 112
            _Obj.Hide = True
            _Obj.Length = 500
            _Obj.Read_Only = False
            _Obj.DefaultValue = ""
            _Obj.SectionType = "E"
            _Obj.ActualizaChecka = True
            _Col.Add(_Obj)

            _dtCoordY += _dtCoordYInc
            _dtTabIndex += _dtTabIndexInc

            'Campo MessageContentCode
            _Obj = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            _Obj.Coord_X = 5
            _Obj.Coord_Y = _dtCoordY
            _Obj.Description = "MessageContentCode"
            _Obj.FieldName = "MessageContentCode"
            _Obj.FieldType = "TEXTO"
            ' MessageContentCode is the only read-only field. Its default is the text of 8, which
            ' ResponseInterfase escapes into the @MessageContentCode token.
            _Obj.isMandatory = True
            _Obj.TabIndex = _dtTabIndex
            _Obj.Width = 112
            _Obj.Hide = True
            _Obj.Length = 500
            _Obj.Read_Only = True
            _Obj.DefaultValue = Convert.ToString(8)
            _Obj.SectionType = "E"
            _Obj.ActualizaChecka = True
            ' HelpId is cleared explicitly on this field only.
            _Obj.HelpId = Nothing
            _Col.Add(_Obj)

            _dtCoordY += _dtCoordYInc
            _dtTabIndex += _dtTabIndexInc

            'Campo RatePlanNotifType
            _Obj = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            _Obj.Coord_X = 5
            _Obj.Coord_Y = _dtCoordY
            _Obj.Description = "RatePlanNotifType"
            _Obj.FieldName = "RatePlanNotifType"
            ' RatePlanNotifType affects both the message and the rate query. "Overlay" and "New"
            ' fetch rates by RateList alone; any other value uses the Remove and Delta flags. The
            ' trigger from SetTriggers is described as setting it to new on each inserted row.
            _Obj.FieldType = "CLAVE"
            _Obj.isMandatory = False
            _Obj.TabIndex = _dtTabIndex
            _Obj.Width = 112
            _Obj.Hide = True
            _Obj.Length = 500
            _Obj.Read_Only = False
            _Obj.DefaultValue = ""
            _Obj.SectionType = "E"
            _Obj.ActualizaChecka = True
            _Col.Add(_Obj)

            _dtCoordY += _dtCoordYInc
            _dtTabIndex += _dtTabIndexInc

            'Campo DescriptionS
            _Obj = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            _Obj.Coord_X = 5
            _Obj.Coord_Y = _dtCoordY
            _Obj.Description = "DescriptionS"
            _Obj.FieldName = "DescriptionS"
            _Obj.FieldType = "TEXTO"
            _Obj.isMandatory = False
            _Obj.TabIndex = _dtTabIndex
            _Obj.Width = 112
            _Obj.Hide = True
            _Obj.Length = 500
            _Obj.Read_Only = False
            ' DescriptionS, DescriptionL, CveAge and CveCia default to "." so they hold a
            ' non-empty value even though they are hidden. DescriptionL, CveAge and CveCia are
            ' also mandatory.
            _Obj.DefaultValue = "."
            _Obj.SectionType = "E"
            _Obj.ActualizaChecka = True
            _Col.Add(_Obj)

            _dtCoordY += _dtCoordYInc
            _dtTabIndex += _dtTabIndexInc

            'Campo DescriptionL
            _Obj = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            _Obj.Coord_X = 5
            _Obj.Coord_Y = _dtCoordY
            _Obj.Description = "DescriptionL"
            _Obj.FieldName = "DescriptionL"
            _Obj.FieldType = "TEXTO"
            _Obj.isMandatory = True
            _Obj.TabIndex = _dtTabIndex
            _Obj.Width = 112
            _Obj.Hide = True
            _Obj.Length = 500
            _Obj.Read_Only = False
            _Obj.DefaultValue = "."
            _Obj.SectionType = "E"
            _Obj.ActualizaChecka = True
            _Col.Add(_Obj)

            _dtCoordY += _dtCoordYInc
            _dtTabIndex += _dtTabIndexInc

            'Campo Sync
            _Obj = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            _Obj.Coord_X = 5
            _Obj.Coord_Y = _dtCoordY
            _Obj.Description = "Sync"
            _Obj.FieldName = "Sync"
            _Obj.FieldType = "NUMERO"
            ' With Sync at 0, the default, each rate is sent with its full dates. Any other value
            ' clips rates to the SyncStart to SyncEndd window in ResponseInterfase, which sets
            ' Sync back to 0 after sending.
            _Obj.isMandatory = True
            _Obj.TabIndex = _dtTabIndex
            _Obj.Width = 112
            _Obj.Hide = True
            _Obj.Length = 500
            _Obj.Read_Only = False
            _Obj.DefaultValue = "0"
            _Obj.SectionType = "E"
            _Obj.ActualizaChecka = True
            _Col.Add(_Obj)

            _dtCoordY += _dtCoordYInc
            _dtTabIndex += _dtTabIndexInc

            'Campo SyncStart
            _Obj = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            _Obj.Coord_X = 5
            _Obj.Coord_Y = _dtCoordY
            _Obj.Description = "SyncStart"
            _Obj.FieldName = "SyncStart"
            ' SyncStart and SyncEndd are mandatory even though hidden. Their values matter only
            ' when Sync is not 0.
            _Obj.FieldType = "FECHA"
            _Obj.isMandatory = True
            _Obj.TabIndex = _dtTabIndex
            _Obj.Width = 112
            _Obj.Hide = True
            _Obj.Length = 500
            _Obj.Read_Only = False
            _Obj.DefaultValue = ""
            _Obj.SectionType = "E"
            _Obj.ActualizaChecka = True
            _Col.Add(_Obj)

            _dtCoordY += _dtCoordYInc
            _dtTabIndex += _dtTabIndexInc

            'Campo SyncEndd
            _Obj = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            _Obj.Coord_X = 5
            _Obj.Coord_Y = _dtCoordY
            _Obj.Description = "SyncEndd"
            _Obj.FieldName = "SyncEndd"
            _Obj.FieldType = "FECHA"
            _Obj.isMandatory = True
            _Obj.TabIndex = _dtTabIndex
            _Obj.Width = 112
            _Obj.Hide = True
            _Obj.Length = 500
            _Obj.Read_Only = False
            _Obj.DefaultValue = ""
            _Obj.SectionType = "E"
            _Obj.ActualizaChecka = True
            _Col.Add(_Obj)

            _dtCoordY += _dtCoordYInc
            _dtTabIndex += _dtTabIndexInc

            'Campo CveAge
            _Obj = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            _Obj.Coord_X = 5
            _Obj.Coord_Y = _dtCoordY
            _Obj.Description = "CveAge"
            _Obj.FieldName = "CveAge"
            _Obj.FieldType = "TEXTO"
            _Obj.isMandatory = True
            _Obj.TabIndex = _dtTabIndex
            _Obj.Width = 112
            _Obj.Hide = True
            _Obj.Length = 500
            _Obj.Read_Only = False
            _Obj.DefaultValue = "."
            _Obj.SectionType = "E"
            _Obj.ActualizaChecka = True
            _Col.Add(_Obj)

            _dtCoordY += _dtCoordYInc
            _dtTabIndex += _dtTabIndexInc

            'Campo CveCia
            _Obj = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            _Obj.Coord_X = 5
            _Obj.Coord_Y = _dtCoordY
            _Obj.Description = "CveCia"
            _Obj.FieldName = "CveCia"
            _Obj.FieldType = "TEXTO"
            _Obj.isMandatory = True
            _Obj.TabIndex = _dtTabIndex
            _Obj.Width = 112
            _Obj.Hide = True
            _Obj.Length = 500
            _Obj.Read_Only = False
            _Obj.DefaultValue = "."
            _Obj.SectionType = "E"
            _Obj.ActualizaChecka = True
            _Col.Add(_Obj)

            ' Fields appear in _Col in the order they were added, which matches the rising Y and
            ' TabIndex values.
            Return _Col

        End Function

        ''' <summary>
        ''' Describes the book for the platform: header table RatePlanENC, detail table RatePlanDET,
        ''' owned by the module AssemblyName, with the template from GetTemplateFieldCollection at
        ''' TemplateVersion. Any failure is rethrown with this method's name as a prefix and the
        ''' original kept as InnerException, so the Return below runs only after a successful build.
        ''' </summary>
        Public Function GetBookStructure(AssemblyName As String) As CoreFoundation.eBOOK.BusinessLayer.CLS_BookStructure
            Dim _Res As CoreFoundation.eBOOK.BusinessLayer.CLS_BookStructure = Nothing
            Try
                'Bookname y subset para el objeto de Integración
                Dim _BookInfo As New CoreFoundation.eBook.EntityObjects.CLS_BookInfo
                _BookInfo.Description = BookName
                _BookInfo.HeaderTableName = "RatePlanENC"
                _BookInfo.DetailTableName = "RatePlanDET"
                _BookInfo.Name = BookName
                ' IsForModule and ModuleName tie the book to the assembly name the caller passes.
                _BookInfo.IsForModule = True
                _BookInfo.ModuleName = AssemblyName

                'Estructura del template, original
                Dim _Template As New CoreFoundation.eBook.BusinessLayer.CLS_Template
                _Template.Description = BookName
                _Template.Fields = GetTemplateFieldCollection()
                _Template.Version = TemplateVersion
                ' The constructor gets the assembly name twice, once directly and once inside
                ' _BookInfo, plus a fixed Spanish description.
                _Res = New CoreFoundation.eBOOK.BusinessLayer.CLS_BookStructure(AssemblyName, _BookInfo, "Book para el registro de Rate Plans", _Template)
            Catch ex As Exception
                Throw New Exception(String.Format("CLS_RatePlanTCBAL.GetBookStructure: {0}", ex.Message), ex)
            End Try

            Return _Res
        End Function

        ''' <summary>
        ''' Devuelve un objeto de tipo CLS_RatePlan con los datos obtenidos 
        ''' de la llave primaria.
        ''' </summary>
        ''' <param name="Id">Identificador de la tabla Rate Plan</param>
        ''' <returns>Objeto de tipo CLS_RatePlanINFO</returns>
        Public Function GetEntityObject(Id As Integer) As CLS_RatePlanTCINFO
            ' Reads by primary key through a DAL instance created for this call. On failure, the
            ' message with the method name as a prefix is written to the console and thrown as a
            ' new exception; only the message text is kept, with no inner exception attached.
            Try
                Dim _EntityObjectDAL As New CLS_RatePlanTCDAL
                Return _EntityObjectDAL.GetEntityObject(Id)
            Catch ex As Exception
                Dim _Err As String = String.Format("CLS_RatePlanTCBAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(_Err)
                Throw New Exception(_Err)
            End Try
        End Function

        ''' <summary>
        ''' Looks up by hotel and rate plan code in place of Id, with the same console logging and
        ''' rethrow as the Id version.
        ''' </summary>
        Public Function GetEntityObject(HotelCode As String, RatePlanCode As String) As CLS_RatePlanTCINFO
            Try
                Dim _EntityObjectDAL As New CLS_RatePlanTCDAL
                Return _EntityObjectDAL.GetEntityObject(HotelCode, RatePlanCode)
            Catch ex As Exception
                Dim _Err As String = String.Format("CLS_RatePlanTCBAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(_Err)
                Throw New Exception(_Err)
            End Try
        End Function

        ''' <summary>
        ''' The answer comes from CLS_RatePlanTCDAL.RatePlanExists for the same HotelCode and
        ''' RatePlanCode pair used by the lookup above.
        ''' </summary>
        Public Function RatePlanExists(HotelCode As String, RatePlanCode As String) As Boolean
            Try
                Dim _EntityObjectDAL As New CLS_RatePlanTCDAL
                Return _EntityObjectDAL.RatePlanExists(HotelCode, RatePlanCode)
            Catch ex As Exception
                Dim _Err As String = String.Format("CLS_RatePlanTCBAL.RatePlanExists: {0}", ex.Message)
                Console.WriteLine(_Err)
                Throw New Exception(_Err)
            End Try
        End Function

        ''' <summary>
        ''' Returns the list that CLS_RatePlanTCDAL.GetRatePlanPendiente gives for one hotel. Errors
        ''' are logged and rethrown like the lookups above.
        ''' </summary>
        Public Function GetRatePlanPendiente(HotelCode As String) As List(Of CLS_RatePlanTCINFO)
            Try
                Dim _EntityObjectDAL As New CLS_RatePlanTCDAL
                Return _EntityObjectDAL.GetRatePlanPendiente(HotelCode)
            Catch ex As Exception
                Dim _Err As String = String.Format("CLS_RatePlanTCBAL.GetRatePlanPendiente: {0}", ex.Message)
                Console.WriteLine(_Err)
                Throw New Exception(_Err)
            End Try
        End Function

        ''' <summary>
        ''' Builds the rate plan message from resource templates, posts it, and returns the raw
        ''' response body. The plan is saved with Estatus 0 once the channel has answered, and saved
        ''' again with 2 when the response reports an error.
        ''' </summary>
        Public Function ResponseInterfase(obj As CLS_RatePlanTCINFO, ServiceWindows As Boolean) As String
            ' grabar XML de salida. 

            'Utilizamos la versión consecuente, ya que tenemos problemas con las versiones inferiores problemas de conectividad
            Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
            ' SecurityProtocol above is a static setting, so it applies to every later connection
            ' in the process, not just this request. The request is created from the HTNGEndpoint
            ' setting here, but nothing is sent until GetRequestStream further down.
            Dim request As Net.WebRequest = Net.WebRequest.Create(My.Settings.HTNGEndpoint)

            Dim _ObjCLS_Hotel As New CLS_HotelTCBAL
            Dim objCLS_HotelTCInfo As New CLS_HotelTCInfo
            objCLS_HotelTCInfo.HotelCode = obj.HotelCode
            ' The hotel record is found by the plan's HotelCode and supplies the UserName and
            ' Password written into the message.
            objCLS_HotelTCInfo = _ObjCLS_Hotel.GetEntityObject(objCLS_HotelTCInfo)

            ' Copy of the incoming status, taken before obj.Estatus is reset to 0 after the reply.
            ' The final error check reads this copy, not obj.
            Dim Estatus As Double = obj.Estatus
            Dim _ObjMSGID As New CLS_MsgIdTCBAL


            Dim mensaje As String = String.Empty

            ' Each call saves a new CLS_MsgIdTCINFO with Id 0 and Origen "RatePlan". The Id
            ' returned by that save becomes both @MessageID and @EchoToken. The number is taken
            ' even when the method later returns early with no rates, so not every stored Id gets
            ' posted.
            Dim MessageId As Integer = _ObjMSGID.Save(New CLS_MsgIdTCINFO With {.Id = 0, .Origen = BookName})

            ' My.Resources.RatePlan is the message skeleton. Each Replace below swaps one @ token
            ' for data; a token the skeleton does not contain leaves the text unchanged.
            mensaje = My.Resources.RatePlan
            mensaje = mensaje.Replace("@MessageID", MessageId.ToString)
            ' Text from the records is escaped, so markup characters such as & or < stay data.
            mensaje = mensaje.Replace("@Username", Security.SecurityElement.Escape(objCLS_HotelTCInfo.UserName))
            mensaje = mensaje.Replace("@Password", Security.SecurityElement.Escape(objCLS_HotelTCInfo.Password))
            mensaje = mensaje.Replace("@HotelCode", Security.SecurityElement.Escape(obj.HotelCode))
            mensaje = mensaje.Replace("@EchoToken", MessageId.ToString)
            ' The format has six placeholders, so the seventh argument (milliseconds) never
            ' appears. The result has a four-digit year and two-digit month, day, hour (0-23),
            ' minute and second, all from one reading of Now.
            Dim Stamp As Date = Now
            mensaje = mensaje.Replace("@TimeStamp", String.Format("{0}-{1}-{2}T{3}:{4}:{5}", Stamp.Year.ToString("0000"), Stamp.Month.ToString("00"), Stamp.Day.ToString("00"), Stamp.Hour.ToString("00"), Stamp.Minute.ToString("00"), Stamp.Second.ToString("00"), Stamp.Millisecond.ToString))
            ' The message version is always the literal 1, whatever the template's Version field
            ' holds.
            mensaje = mensaje.Replace("@Version", "1")
            mensaje = mensaje.Replace("@MessageContentCode", Security.SecurityElement.Escape(obj.MessageContentCode))
            ' FechaCreacion uses the same Stamp and format as @TimeStamp, so both carry identical
            ' text.
            mensaje = mensaje.Replace("@FechaCreacion", String.Format("{0}-{1}-{2}T{3}:{4}:{5}", Stamp.Year.ToString("0000"), Stamp.Month.ToString("00"), Stamp.Day.ToString("00"), Stamp.Hour.ToString("00"), Stamp.Minute.ToString("00"), Stamp.Second.ToString("00"), Stamp.Millisecond.ToString))
            ' A plan whose stored Estatus is 2 is sent as an Overlay whatever its own
            ' RatePlanNotifType. The rate query further down still uses the stored type.
            If obj.Estatus = 2 Then
                mensaje = mensaje.Replace("@RatePlanNotifType", "Overlay")
            Else
                mensaje = mensaje.Replace("@RatePlanNotifType", Security.SecurityElement.Escape(obj.RatePlanNotifType))
            End If

            ' IIf returns Object; both branches here are constant strings. The result is "1" only
            ' when the stored text equals "True", and "0" for anything else, including an empty
            ' value.
            mensaje = mensaje.Replace("@RestrictedDisplayIndicator", IIf(obj.RestrictedDisplayIndicator = "True", "1", "0"))
            mensaje = mensaje.Replace("@RatePlanCode", Security.SecurityElement.Escape(obj.RatePlanCode))
            mensaje = mensaje.Replace("@RatePlanCategory", Security.SecurityElement.Escape(obj.RatePlanCategory))
            ' Dates use the fixed pattern yyyy-MM-dd with zero padding, so month 1 day 3 renders
            ' as 01-03 after the four-digit year.
            mensaje = mensaje.Replace("@Start", obj.Start.ToString("yyyy-MM-dd"))
            ' The @End token takes the plan's Endd.
            mensaje = mensaje.Replace("@End", obj.Endd.ToString("yyyy-MM-dd"))
            mensaje = mensaje.Replace("@CurrencyCode", Security.SecurityElement.Escape(obj.CurrencyCode))
            mensaje = mensaje.Replace("@RatePlanStatusType", Security.SecurityElement.Escape(obj.RatePlanStatusType))
            mensaje = mensaje.Replace("@MarketCode", Security.SecurityElement.Escape(obj.MarketCode))
            mensaje = mensaje.Replace("@IsCommissionable", IIf(obj.IsCommissionable = "True", "1", "0"))
            mensaje = mensaje.Replace("@RatePlanQualifier", Security.SecurityElement.Escape(obj.RatePlanQualifier))
            mensaje = mensaje.Replace("@AP", IIf(obj.IsPercent = "True", "Percent", "Amount"))
            ' The amount is sent only for commissionable plans; otherwise the token gets 0. IIf
            ' evaluates both arguments, so Escape(obj.Amount) still runs in the second case and
            ' its result is dropped.
            mensaje = mensaje.Replace("@Amount", IIf(obj.IsCommissionable = "True", Security.SecurityElement.Escape(obj.Amount), "0"))
            ' The short and long description labels are fixed English text; only the texts that
            ' follow them come from the record.
            mensaje = mensaje.Replace("@DescriptionSS", "Short description")
            mensaje = mensaje.Replace("@DescriptionSText", Security.SecurityElement.Escape(obj.DescriptionSText))
            mensaje = mensaje.Replace("@DescriptionLL", "Long description")
            mensaje = mensaje.Replace("@DescriptionLText", Security.SecurityElement.Escape(obj.DescriptionLText))

            ' Rate collects the XML fragment of every rate that passes the date filter. It stays
            ' empty when none do.
            Dim Rate As String = String.Empty
            Dim _ObjCLS_Rate As New CLS_RateTCBAL
            Dim _ObjCLS_RateCollection As Collections.Generic.List(Of CLS_RateTCINFO)
            ' Overlay and New select rates by RateList only. Other types use the overload with two
            ' flags: the first is True only for Remove, the second only for Delta, and both are
            ' False for any other type.
            If obj.RatePlanNotifType = "Overlay" Or obj.RatePlanNotifType = "New" Then
                _ObjCLS_RateCollection = _ObjCLS_Rate.GetRates(obj.RateList)
            Else
                _ObjCLS_RateCollection = _ObjCLS_Rate.GetRates(obj.RateList, obj.RatePlanNotifType = "Remove", obj.RatePlanNotifType = "Delta")
            End If
            ' An empty rate list skips the loop and goes to the branch below, which can return
            ' without posting.
            If _ObjCLS_RateCollection.Count > 0 Then
                For Each objrate As CLS_RateTCINFO In _ObjCLS_RateCollection
                    Dim _Rate As String = String.Empty
                    Dim _AgregarRate As Boolean = False
                    ' Each rate starts from a fresh copy of the Rate resource, so tokens replaced
                    ' for one rate never carry over into the next.
                    _Rate = My.Resources.Rate
                    _Rate = _Rate.Replace("@InvTypeCode", Security.SecurityElement.Escape(objrate.InvTypeCode))
                    'validaciones para determinar Inicio y Fin del Rate
                    Dim FiltroStart As String
                    Dim FiltroEndd As String
                    ' With Sync at 0, every rate is included with its own Start and Endd.
                    If obj.Sync = 0 Then
                        _Rate = _Rate.Replace("@Start", objrate.Start.ToString("yyyy-MM-dd"))
                        _Rate = _Rate.Replace("@End", objrate.Endd.ToString("yyyy-MM-dd"))
                        _AgregarRate = True
                    Else
                        ' FiltroStart is "" only when SyncStart is after the rate's Endd; it is
                        ' "F1" when SyncStart falls inside the rate and "F3" when SyncStart is
                        ' before the rate's Start. FiltroEndd mirrors this: "" when SyncEndd is
                        ' before the rate's Start, "F2" inside, and "F4" after the rate's Endd.
                        FiltroStart = If(obj.SyncStart >= objrate.Start, If(obj.SyncStart <= objrate.Endd, "F1", ""), "F3")
                        FiltroEndd = If(obj.SyncEndd <= objrate.Endd, If(obj.SyncEndd >= objrate.Start, "F2", ""), "F4")
                        'Fecha de Inicio de la sincronización esta dentro del Rango de Actualización
                        If FiltroStart <> "" And FiltroEndd <> "" Then
                            ' Together the two filters keep a rate only when the sync window
                            ' overlaps it, and send only the overlap. For a rate covering days 1
                            ' to 30 and a window of days 10 to 40, the filters give F1 and F4, so
                            ' the rate is sent from day 10 to day 30. A window of days 35 to 40
                            ' leaves FiltroStart empty and the rate is skipped.
                            _Rate = _Rate.Replace("@Start", If(FiltroStart = "F1", obj.SyncStart.ToString("yyyy-MM-dd"), objrate.Start.ToString("yyyy-MM-dd")))
                            _Rate = _Rate.Replace("@End", If(FiltroEndd = "F2", obj.SyncEndd.ToString("yyyy-MM-dd"), objrate.Endd.ToString("yyyy-MM-dd")))
                            _AgregarRate = True
                        End If
                    End If
                    ' Each weekday flag is written as 1 or 0 from the rate's Boolean field.
                    _Rate = _Rate.Replace("@Weds", IIf(objrate.Weds, "1", "0"))
                    _Rate = _Rate.Replace("@Tue", IIf(objrate.Tue, "1", "0"))
                    _Rate = _Rate.Replace("@Thur", IIf(objrate.Thur, "1", "0"))
                    _Rate = _Rate.Replace("@Sun", IIf(objrate.Sun, "1", "0"))
                    _Rate = _Rate.Replace("@Sat", IIf(objrate.Sat, "1", "0"))
                    _Rate = _Rate.Replace("@Mon", IIf(objrate.Mon, "1", "0"))
                    _Rate = _Rate.Replace("@Fri", IIf(objrate.Fri, "1", "0"))

                    ' This is the rate's own CurrencyCode, separate from the plan's CurrencyCode
                    ' in the outer message.
                    _Rate = _Rate.Replace("@CurrencyCode", Security.SecurityElement.Escape(objrate.CurrencyCode))
                    _Rate = _Rate.Replace("@UnitMultiplier", Security.SecurityElement.Escape(objrate.UnitMultiplier))
                    _Rate = _Rate.Replace("@RateTimeUnit", Security.SecurityElement.Escape(objrate.RateTimeUnit))
                    Dim BaseByGuestAmt As String = String.Empty
                    Dim _BaseByGuestAmt As String = String.Empty

                    ' This first load is overwritten for each base inside the loop. The block
                    ' reaches the message only through BaseByGuestAmt, which stays empty when the
                    ' rate has no bases.
                    _BaseByGuestAmt = My.Resources.RateBase
                    ' Rate bases are read by the rate's Id, one query per rate.
                    Dim lstrateBase As List(Of CLS_RateBaseTCINFO) = New CLS_RateBaseTCBAL().GetRateBases(objrate.Id)
                    If lstrateBase.Count > 0 Then
                        For Each objRateBase As CLS_RateBaseTCINFO In lstrateBase
                            _BaseByGuestAmt = My.Resources.RateBase
                            _BaseByGuestAmt = _BaseByGuestAmt.Replace("@AgeQualifyingCode", Security.SecurityElement.Escape(objRateBase.AgeQualifyingCode))
                            _BaseByGuestAmt = _BaseByGuestAmt.Replace("@NumberOfGuests", Security.SecurityElement.Escape(objRateBase.NumberOfGuests))
                            _BaseByGuestAmt = _BaseByGuestAmt.Replace("@AmountBeforeTax", Security.SecurityElement.Escape(objRateBase.AmountBeforeTax))
                            ' Each base becomes one RateBase fragment followed by CRLF. Two bases
                            ' give two fragments, in the order GetRateBases returns them.
                            BaseByGuestAmt = BaseByGuestAmt & _BaseByGuestAmt & vbCrLf
                        Next
                    End If
                    Dim AdditionalGuestAmount As String = String.Empty
                    Dim _AdditionalGuestAmount As String = String.Empty

                    ' Additional guest amounts follow the same pattern with the RateAdic resource,
                    ' also queried by the rate's Id.
                    Dim lstrateAdic As Collections.Generic.List(Of CLS_RateAdicTCINFO) = New CLS_RateAdicTCBAL().GetRateAdicionales(objrate.Id)
                    If lstrateAdic.Count > 0 Then
                        For Each objRateAdicional As CLS_RateAdicTCINFO In lstrateAdic
                            _AdditionalGuestAmount = My.Resources.RateAdic
                            _AdditionalGuestAmount = _AdditionalGuestAmount.Replace("@Amount", Security.SecurityElement.Escape(objRateAdicional.Amount))
                            _AdditionalGuestAmount = _AdditionalGuestAmount.Replace("@AgeQualifyingCode", Security.SecurityElement.Escape(objRateAdicional.AgeQualifyingCode))
                            AdditionalGuestAmount = AdditionalGuestAmount & _AdditionalGuestAmount & vbCrLf
                        Next
                    End If

                    ' Both child blocks are inserted whether or not the rate passes the filter;
                    ' only the check below decides if the finished fragment is kept.
                    _Rate = _Rate.Replace("@BaseByGuestAmt", BaseByGuestAmt)
                    _Rate = _Rate.Replace("@AdditionalGuestAmount", AdditionalGuestAmount)
                    'Se agrega Rate cuando se cumple su actualización en el periodo de Sincronización
                    If _AgregarRate Then
                        Rate = Rate & _Rate
                    End If
                Next
            Else
                ' With no rates, a plan that is not "Deactivated" is saved back with Estatus 0 and
                ' Sync 0, and the method returns an empty string without posting anything. A
                ' deactivated plan goes on to be sent with no rate list.
                If obj.RatePlanStatusType <> "Deactivated" Then
                    obj.Estatus = 0
                    obj.Sync = 0
                    Save(obj)
                    Return ""
                Else
                    Rate = ""
                End If
            End If
            ' The <Rates> wrapper is added only around a non-empty list. When rates exist but all
            ' fall outside the sync window, Rate is empty and the message is still posted, with
            ' @Rates replaced by nothing.
            If Rate = "" Then
            Else
                Rate = "<Rates>" & Rate & "</Rates>"
            End If

            mensaje = mensaje.Replace("@Rates", Rate)
            ' The body is encoded as UTF-8, the declared charset, so accented text in descriptions
            ' or codes goes out as written.
            Dim byteArray As Byte() = Text.Encoding.UTF8.GetBytes(mensaje)

            ' SaveXML gets the exact bytes that will be posted, under the book name. It is called
            ' before the request, so it runs even when the post later fails.
            Call SaveXML(BookName, byteArray)

            request.Method = "POST"
            ' ContentLength is the byte count, not the character count. A description containing é
            ' adds two bytes in UTF-8, so mensaje.Length would fall short by one for each such
            ' character.
            request.ContentLength = byteArray.Length
            request.ContentType = "text/xml; charset=UTF-8"
            ' Timeout is in milliseconds: 15000 gives the endpoint 15 seconds.
            request.Timeout = 15000
            ' The SOAPAction header is sent with the fixed text shown.
            request.Headers.Add("SOAPAction", "URI-of-action")

            ' The body must be fully written, and the stream closed by Using, before GetResponse
            ' is called.
            Using dataStream As IO.Stream = request.GetRequestStream()
                dataStream.Write(byteArray, 0, byteArray.Length)
            End Using
            Dim strStatus As String
            ' GetResponse throws a WebException for HTTP error statuses and timeouts, so the lines
            ' after it run only for a successful HTTP answer. Whether that answer reports a
            ' business error is decided by the text test below.
            Using myResponse As Net.WebResponse = request.GetResponse()
                ' The cast to HttpWebResponse needs an http or https endpoint; any other scheme
                ' fails here with an invalid cast.
                Dim myDataStream As IO.Stream = CType(myResponse, Net.HttpWebResponse).GetResponseStream()
                Dim myStreamReader As New IO.StreamReader(myDataStream)
                ' StreamReader decodes as UTF-8 by default, detecting a byte-order mark if there
                ' is one, and reads the whole body into memory.
                strStatus = myStreamReader.ReadToEnd()
                myStreamReader.Close()
            End Using
            ' Estatus and Sync are reset and saved once the channel has answered. If the request
            ' throws, the record stays pending; Sync 0 means a later send uses the full rate dates.
            obj.Estatus = 0
            obj.Sync = 0
            Save(obj)

            ' The raw response and the ServiceWindows flag are passed on after the plan has been
            ' saved. If SetNewMensaje throws, the error check below does not run.
            Call SetNewMensaje(strStatus, ServiceWindows)

            ' This is a plain, case-sensitive substring test on the response body. Only a body
            ' containing "Error" sets Estatus 2, and only when the plan did not arrive with 2. An
            ' exception from the request leaves the status as it was.
            If strStatus.Contains("Error") And Estatus <> 2 Then
                obj.Estatus = 2
                Save(obj)
            End If

            ' The caller gets the raw body whether or not it contained "Error".
            Return strStatus
        End Function

        ''' <summary>
        ''' Inserts when Id is 0 and returns the new Id from the DAL; otherwise it updates and
        ''' returns the existing Id. This method does not write the returned Id into
        ''' EntityObject.Id.
        ''' </summary>
        Public Function Save(EntityObject As CLS_RatePlanTCINFO) As Integer
            'Variables locales
            Dim _Id As Integer = 0

            'Código OR
            Try
                'Revisamos que la información este OK
                If Not EntityObject Is Nothing Then

                    'Guardamos de manera diferente en base a si tiene Id o no
                    If EntityObject.Id = 0 Then
                        'Insertamos el nuevo registro
                        _Id = m_EntityObjectDAL.Insert(EntityObject)
                    Else
                        'Actualizamos el nuevo registro
                        m_EntityObjectDAL.Update(EntityObject)
                        _Id = EntityObject.Id
                    End If
                    Return _Id
                Else
                    ' A Nothing argument is refused with this exception, which the Catch below
                    ' then rewraps with the method prefix.
                    Throw New Exception("No recibí el parámetro correcto para guardar los datos.")
                End If
            Catch ex As Exception
                ' Every failure, including the Nothing case, is written to the console and thrown
                ' as one new exception with a prefixed message; the original exception is not
                ' attached.
                Dim _Err As String = String.Format("CLS_RatePlanTCDAL.Save: {0}", ex.Message)
                Console.WriteLine(_Err)
                Throw New Exception(_Err)
            End Try
        End Function

        ''' <summary>
        ''' Returns the subset named SubSetName, creating it with four process buttons the first
        ''' time. An existing subset is returned unchanged, so changes to the buttons below take
        ''' effect only where the subset does not exist yet. When neither the subset nor the book
        ''' exists, the result is Nothing.
        ''' </summary>
        Public Function GetOrCreateDefaultSubset() As CoreFoundation.eBook.EntityObjects.InternalBooks.CLS_SubsetInfo
            'Variables de retorno
            Dim _Res As CoreFoundation.eBook.EntityObjects.InternalBooks.CLS_SubsetInfo = Nothing

            'Traemos las configuraciones de cada uno de los subsets
            Dim _BAL As New CoreFoundation.eBook.BusinessLayer.InternalBooks.CLS_SubSet
            Dim _Subset As CoreFoundation.eBook.EntityObjects.InternalBooks.CLS_SubsetInfo = _BAL.GetSubSetConfiguration(SubSetName)

            'Revisamos si ya existe el subset
            If Not _Subset Is Nothing Then
                _Res = _Subset
            Else
                'Primero obtenemos directamente el Id del libro
                Dim _BookId As Integer = New CoreFoundation.eBOOK.BusinessLayer.CLS_Book().GetId(BookName)

                ' A book Id of 0 or less means there is no book: nothing is created and Nothing is
                ' returned.
                If _BookId > 0 Then
                    'Llenamos la entidad
                    _Subset = New CoreFoundation.eBook.EntityObjects.InternalBooks.CLS_SubsetInfo
                    _Subset.AllowEdit = True
                    _Subset.AllowNew = True
                    _Subset.AllowEditOnGrid = True
                    _Subset.Code = SubSetName
                    _Subset.DisplayEmailButton = False
                    _Subset.DisplayExcelButton = True
                    _Subset.DisplayPreviewButton = True
                    _Subset.MultiSelect = True
                    _Subset.SourceId = _BookId
                    _Subset.SourceType = CoreFoundation.eBook.EntityObjects.InternalBooks.CLS_SubsetInfo.eSubSetSourceType.Book
                    _Subset.Title = BookName

                    'Guardamos el subset
                    _Subset.Id = _BAL.Save(_Subset)
                    ' The subset is saved first because each button stores the subset's Id in
                    ' IdConfiguracion.
                    Dim _BALButton As New CoreFoundation.eBook.BusinessLayer.InternalBooks.CLS_Button

                    'Boton para el proceso Overlay
                    Dim _ButtonOverlay As New CoreFoundation.eBOOK.EntityObjects.InternalBooks.CLS_ButtonInfo
                    _ButtonOverlay.ProgramName = CoreFoundation.eBOOK.EntityObjects.InternalBooks.CLS_ButtonInfo.eProgramName.Custom.ToString()
                    _ButtonOverlay.Prompt = "Overlay"
                    _ButtonOverlay.ProgramSectionName = CoreFoundation.eBOOK.EntityObjects.InternalBooks.CLS_ButtonInfo.eSectionProgramName.Bd.ToString()
                    _ButtonOverlay.Description = "Envia con Overlay RatePlan Seleccionados"
                    _ButtonOverlay.MinetraOptionType = CoreFoundation.Welravia.EntityObjects.CLS_OptionTypeInfo.eMinetraElement.Proceso
                    _ButtonOverlay.ProcessType = CoreFoundation.eBOOK.EntityObjects.InternalBooks.CLS_ButtonInfo.eType.Process
                    ' OptionTypeId comes from the procedure coded Procedure_Process_Overlay, the
                    ' same code SetProcessDefault builds for Overlay. SetProcessDefault therefore
                    ' has to have run before this lookup can find it.
                    _ButtonOverlay.OptionTypeId = New CoreFoundation.eBook.BusinessLayer.InternalBooks.CLS_ProceduresDbBAL().GetEntityObjects("Procedure_Process_Overlay").Id
                    ' FILTER_RESP01=NUM_DOC is the parameter string shared by the Overlay, Delta
                    ' and Remove buttons, whose procedures take the single @FOLIOS parameter.
                    _ButtonOverlay.MinetraParameters = "FILTER_RESP01=NUM_DOC"
                    _ButtonOverlay.IdConfiguracion = _Subset.Id
                    _BALButton.Save(_ButtonOverlay)

                    'Boton para el proceso de Delta
                    Dim _ButtonDelta As New CoreFoundation.eBOOK.EntityObjects.InternalBooks.CLS_ButtonInfo
                    _ButtonDelta.ProgramName = CoreFoundation.eBOOK.EntityObjects.InternalBooks.CLS_ButtonInfo.eProgramName.Custom.ToString()
                    _ButtonDelta.Prompt = "Delta"
                    _ButtonDelta.ProgramSectionName = CoreFoundation.eBOOK.EntityObjects.InternalBooks.CLS_ButtonInfo.eSectionProgramName.Bd.ToString()
                    _ButtonDelta.Description = "Envia con Delta RatePlan Seleccionados"
                    _ButtonDelta.MinetraOptionType = CoreFoundation.Welravia.EntityObjects.CLS_OptionTypeInfo.eMinetraElement.Proceso
                    _ButtonDelta.ProcessType = CoreFoundation.eBOOK.EntityObjects.InternalBooks.CLS_ButtonInfo.eType.Process
                    ' Delta is linked to Procedure_Process_Delta, built by the same loop in
                    ' SetProcessDefault.
                    _ButtonDelta.OptionTypeId = New CoreFoundation.eBook.BusinessLayer.InternalBooks.CLS_ProceduresDbBAL().GetEntityObjects("Procedure_Process_Delta").Id
                    _ButtonDelta.MinetraParameters = "FILTER_RESP01=NUM_DOC"
                    _ButtonDelta.IdConfiguracion = _Subset.Id
                    _BALButton.Save(_ButtonDelta)

                    'Boton para el proceso de Remove
                    Dim _ButtonRemove As New CoreFoundation.eBOOK.EntityObjects.InternalBooks.CLS_ButtonInfo
                    _ButtonRemove.ProgramName = CoreFoundation.eBOOK.EntityObjects.InternalBooks.CLS_ButtonInfo.eProgramName.Custom.ToString()
                    _ButtonRemove.Prompt = "Remove"
                    _ButtonRemove.ProgramSectionName = CoreFoundation.eBOOK.EntityObjects.InternalBooks.CLS_ButtonInfo.eSectionProgramName.Bd.ToString()
                    _ButtonRemove.Description = "Envia con Remove RatePlan Seleccionados"
                    _ButtonRemove.MinetraOptionType = CoreFoundation.Welravia.EntityObjects.CLS_OptionTypeInfo.eMinetraElement.Proceso
                    _ButtonRemove.ProcessType = CoreFoundation.eBOOK.EntityObjects.InternalBooks.CLS_ButtonInfo.eType.Process
                    ' Remove is linked to Procedure_Process_Remove, the third procedure from that
                    ' loop.
                    _ButtonRemove.OptionTypeId = New CoreFoundation.eBook.BusinessLayer.InternalBooks.CLS_ProceduresDbBAL().GetEntityObjects("Procedure_Process_Remove").Id
                    _ButtonRemove.MinetraParameters = "FILTER_RESP01=NUM_DOC"
                    _ButtonRemove.IdConfiguracion = _Subset.Id
                    _BALButton.Save(_ButtonRemove)

                    'Boton para el proceso de Sincronziación de Rate Plan
                    Dim _ButtonSync As New CoreFoundation.eBOOK.EntityObjects.InternalBooks.CLS_ButtonInfo
                    _ButtonSync.ProgramName = CoreFoundation.eBOOK.EntityObjects.InternalBooks.CLS_ButtonInfo.eProgramName.Custom.ToString()
                    _ButtonSync.Prompt = "Sincronizar"
                    _ButtonSync.ProgramSectionName = CoreFoundation.eBOOK.EntityObjects.InternalBooks.CLS_ButtonInfo.eSectionProgramName.Bd.ToString()
                    _ButtonSync.Description = "Sincronizar RatePlan"
                    _ButtonSync.MinetraOptionType = CoreFoundation.Welravia.EntityObjects.CLS_OptionTypeInfo.eMinetraElement.Proceso
                    _ButtonSync.ProcessType = CoreFoundation.eBOOK.EntityObjects.InternalBooks.CLS_ButtonInfo.eType.Process
                    ' The Sync button has no MinetraParameters. Its procedure takes the @FI and
                    ' @FF dates set up in SetProcessDefault.
                    _ButtonSync.OptionTypeId = New CoreFoundation.eBook.BusinessLayer.InternalBooks.CLS_ProceduresDbBAL().GetEntityObjects("Procedure_Process_Sync").Id
                    _ButtonSync.IdConfiguracion = _Subset.Id
                    _BALButton.Save(_ButtonSync)

                    'Preparamos la respuesta
                    _Res = _Subset
                End If
            End If

            'Preparamos el retorno de la información
            Return _Res
        End Function

        ''' <summary>
        ''' Finds or creates the lookup help described as AYUDA-RatePlan and returns its Id. An
        ''' existing help is returned from the first match. A new one lists RatePlanCode, Start and
        ''' Endd from the header table and gets the code AF4- plus the book Id, so book 12 gives
        ''' AF4-12. When the book is missing, no Return runs and the function gives Integer's
        ''' default, 0.
        ''' </summary>
        Public Function GetHelpId() As Integer
            Try
                'Revisamos que exista la cabecera del libro
                Dim _Book As CoreFoundation.eBOOK.EntityObjects.CLS_BookInfo = New CoreFoundation.eBOOK.BusinessLayer.CLS_Book().GetBook(BookName)

                If Not _Book Is Nothing AndAlso _Book.Id > 0 Then
                    Dim _Helps As New CoreFoundation.eBOOK.EntityObjects.CLS_TabEstInfo
                    Dim _HelpBAL As New CoreFoundation.eBook.BusinessLayer.CLS_HELP

                    'Revismos si existe 
                    _Helps.Description = String.Format("AYUDA-{0}", BookName)
                    ' FindBy searches with only Description filled in, so the description text is
                    ' the search key.
                    Dim _col As List(Of CoreFoundation.eBOOK.EntityObjects.CLS_TabEstInfo) = _HelpBAL.FindBy(_Helps)

                    If Not _col Is Nothing AndAlso _col.Count > 0 Then
                        Return _col(0).Id
                    Else
                        _Helps.Field1 = "RatePlanCode"
                        _Helps.Field2 = "Start"
                        _Helps.Field3 = "Endd"
                        _Helps.Header1 = "RatePlanCode"
                        _Helps.Header2 = "Start"
                        _Helps.Header3 = "Endd"
                        _Helps.TableName = _Book.HeaderTableName
                        _Helps.Code = "AF4-" & _Book.Id.ToString
                        _Helps.Status = CoreFoundation.eBook.EntityObjects.CLS_TabEstInfo.eStatus.Enabled
                        Return _HelpBAL.Save(_Helps)
                    End If
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Points the lookup help of six header fields at helps from other BAL classes: HotelCode
        ''' to the hotel help, and RatePlanNotifType, RatePlanCategory, CurrencyCode,
        ''' RatePlanStatusType and RateList to their own classes' helps. Each field is found by
        ''' name, section E and this book's TemplateId. Only the first match is updated, and a field
        ''' that is not found is skipped.
        ''' </summary>
        Public Sub SetHelpDefault()
            Dim _Book As CoreFoundation.eBOOK.EntityObjects.CLS_BookInfo = New CoreFoundation.eBOOK.BusinessLayer.CLS_Book().GetBook(BookName)
            Try

                Dim BAL As New CLS_HotelTCBAL
                ' Only this lookup also filters on ActualizaChecka True; the other five match on
                ' name, section and template alone.
                Dim _templateField As CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection = CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields.FindBy(New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields With {.FieldName = "HotelCode", .SectionType = "E", .ActualizaChecka = True, .TemplateId = _Book.TemplateId})
                If Not _templateField Is Nothing AndAlso _templateField.Count > 0 Then
                    With _templateField(0)
                        ' The field takes the Id returned by the hotel BAL's GetHelpId and is
                        ' saved at once.
                        .HelpId = BAL.GetHelpId
                        .Save()
                    End With
                End If

                Dim BAL_RatePlanNotifType As New CLS_RatePlanNotifTypeTCBAL
                Dim _templateField_RatePlanNotifType As CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection = CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields.FindBy(New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields With {.FieldName = "RatePlanNotifType", .SectionType = "E", .TemplateId = _Book.TemplateId})
                If Not _templateField_RatePlanNotifType Is Nothing AndAlso _templateField_RatePlanNotifType.Count > 0 Then
                    With _templateField_RatePlanNotifType(0)
                        .HelpId = BAL_RatePlanNotifType.GetHelpId
                        .Save()
                    End With
                End If

                Dim BAL_RatePlanCategory As New CLS_RatePlanCategoryTCBAL
                Dim _templateField_RatePlanCategory As CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection = CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields.FindBy(New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields With {.FieldName = "RatePlanCategory", .SectionType = "E", .TemplateId = _Book.TemplateId})
                If Not _templateField_RatePlanCategory Is Nothing AndAlso _templateField_RatePlanCategory.Count > 0 Then
                    With _templateField_RatePlanCategory(0)
                        .HelpId = BAL_RatePlanCategory.GetHelpId
                        .Save()
                    End With
                End If

                Dim BAL_Currency As New CLS_CurrencyCodeTCBAL
                Dim _templateField_Currency As CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection = CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields.FindBy(New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields With {.FieldName = "CurrencyCode", .SectionType = "E", .TemplateId = _Book.TemplateId})
                If Not _templateField_Currency Is Nothing AndAlso _templateField_Currency.Count > 0 Then
                    With _templateField_Currency(0)
                        .HelpId = BAL_Currency.GetHelpId
                        .Save()
                    End With
                End If

                Dim BAL_RatePlanStatusType As New CLS_RatePlanStatusTypeTCBAL
                Dim _templateField_RatePlanStatusType As CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection = CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields.FindBy(New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields With {.FieldName = "RatePlanStatusType", .SectionType = "E", .TemplateId = _Book.TemplateId})
                If Not _templateField_RatePlanStatusType Is Nothing AndAlso _templateField_RatePlanStatusType.Count > 0 Then
                    With _templateField_RatePlanStatusType(0)
                        .HelpId = BAL_RatePlanStatusType.GetHelpId
                        .Save()
                    End With
                End If

                Dim BAL_RateList As New CLS_RateListTCBAL
                Dim _templateField_RateList As CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection = CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields.FindBy(New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields With {.FieldName = "RateList", .SectionType = "E", .TemplateId = _Book.TemplateId})
                If Not _templateField_RateList Is Nothing AndAlso _templateField_RateList.Count > 0 Then
                    With _templateField_RateList(0)
                        .HelpId = BAL_RateList.GetHelpId
                        .Save()
                    End With
                End If

            Catch ex As Exception
                Throw ex
            End Try

        End Sub

        Public Sub SetProcessDefault()
            Try
                Dim StoredProcedureS(2) As String
                ' The array literal replaces the three-slot array declared above. The loop runs
                ' once for each name, in this order.
                StoredProcedureS = {"Overlay", "Delta", "Remove"}
                For Each ProcedureName As String In StoredProcedureS
                    Dim _ProcedureBAL As New CoreFoundation.eBook.BusinessLayer.InternalBooks.CLS_ProceduresDbBAL
                    Dim _ProcedureInfo As New CoreFoundation.eBook.EntityObjects.InternalBooks.CLS_ProceduresDbInfo
                    Dim _ProgramParametersBAL As New CoreFoundation.eBook.BusinessLayer.InternalBooks.CLS_ProgramParametersBAL
                    Dim _ProgramParametersInfo As New CoreFoundation.eBook.EntityObjects.InternalBooks.CLS_ProgramParametersInfo

                    'Guardamos el procedimiento
                    With _ProcedureInfo
                        .Name = String.Format("Process_{0}", ProcedureName)
                        .Description = .Name
                        .Code = String.Format("Procedure_{0}", .Name)
                        ' A failed lookup is treated as not found: Id 0 makes Save insert a new
                        ' procedure.
                        Try
                            .Id = _ProcedureBAL.GetEntityObjects(.Code).Id
                        Catch ex As Exception
                            .Id = 0
                        End Try

                        'Leemos el procedimiento de los resources
                        .StoredProcedure = My.Resources.ProcessRatePlanOverlay.Replace("@NotifType", ProcedureName)

                    End With

                    'Guardamos el procedimiento
                    Dim _ProcedureId As Integer = _ProcedureBAL.Save(_ProcedureInfo)

                    ' If Save does not return a positive Id, the parameter and the database
                    ' procedure are skipped for this name and the loop moves on.
                    If _ProcedureId > 0 Then
                        'Agregamos los parámetros del Process
                        With _ProgramParametersInfo
                            .ProcedureId = _ProcedureId
                            .Name = "@FOLIOS"
                            Try
                                ' Parameters are matched by name within the procedure, so each
                                ' procedure keeps one @FOLIOS row across reruns.
                                .Id = _ProgramParametersBAL.GetEntityObjects(.Name, .ProcedureId).Id
                            Catch ex As Exception
                                .Id = 0
                            End Try
                            .Description = "Folios"
                            .Comparator = "="
                            .Type = "ENTRADA"
                            .FieldType = "TEXTO"
                        End With
                        ' The parameter is saved before UpdateBaseStoredProcedure, which gets the
                        ' procedure reloaded by Id after both saves.
                        _ProgramParametersBAL.Save(_ProgramParametersInfo)

                        'Creamos la procedimientos en la BD
                        _ProcedureBAL.UpdateBaseStoredProcedure(_ProcedureBAL.GetEntityObjects(_ProcedureId))
                    End If

                Next
                'Guardamos el procedimiento Sync
                Dim _ProcedureBALSync As New CoreFoundation.eBook.BusinessLayer.InternalBooks.CLS_ProceduresDbBAL
                Dim _ProcedureInfoSync As New CoreFoundation.eBook.EntityObjects.InternalBooks.CLS_ProceduresDbInfo
                Dim _ProgramParametersBALSync As New CoreFoundation.eBook.BusinessLayer.InternalBooks.CLS_ProgramParametersBAL
                Dim _ProgramParametersInfoFI As New CoreFoundation.eBook.EntityObjects.InternalBooks.CLS_ProgramParametersInfo
                Dim _ProgramParametersInfoFF As New CoreFoundation.eBook.EntityObjects.InternalBooks.CLS_ProgramParametersInfo

                'Guardamos el procedimiento
                With _ProcedureInfoSync
                    ' Sync is handled outside the loop because it uses a different resource and
                    ' takes two parameters instead of one.
                    .Name = String.Format("Process_{0}", "Sync")
                    .Description = .Name
                    .Code = String.Format("Procedure_{0}", .Name)
                    Try
                        .Id = _ProcedureBALSync.GetEntityObjects(.Code).Id
                    Catch ex As Exception
                        .Id = 0
                    End Try

                    'Leemos el procedimiento de los resources
                    .StoredProcedure = My.Resources.ProcessSyncRatePlan

                End With

                'Guardamos el procedimiento
                Dim _ProcedureIdSync As Integer = _ProcedureBALSync.Save(_ProcedureInfoSync)

                If _ProcedureIdSync > 0 Then
                    'Agregamos los parámetros del Process
                    With _ProgramParametersInfoFI
                        .ProcedureId = _ProcedureIdSync
                        .Name = "@FI"
                        Try
                            .Id = _ProgramParametersBALSync.GetEntityObjects(.Name, .ProcedureId).Id
                        Catch ex As Exception
                            .Id = 0
                        End Try
                        .Description = "Fecha Inicial"
                        .Comparator = "="
                        .Type = "ENTRADA"
                        .FieldType = "FECHA"
                    End With
                    ' @FI and @FF are both date inputs compared with =, described as the initial
                    ' and final dates.
                    _ProgramParametersBALSync.Save(_ProgramParametersInfoFI)

                    'Agregamos los parámetros del Process
                    With _ProgramParametersInfoFF
                        .ProcedureId = _ProcedureIdSync
                        .Name = "@FF"
                        Try
                            .Id = _ProgramParametersBALSync.GetEntityObjects(.Name, .ProcedureId).Id
                        Catch ex As Exception
                            .Id = 0
                        End Try
                        .Description = "Fecha Final"
                        .Comparator = "="
                        .Type = "ENTRADA"
                        .FieldType = "FECHA"
                    End With
                    _ProgramParametersBALSync.Save(_ProgramParametersInfoFF)

                    'Creamos la procedimientos en la BD
                    _ProcedureBALSync.UpdateBaseStoredProcedure(_ProcedureBALSync.GetEntityObjects(_ProcedureIdSync))

                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Registers a trigger named NewRatePlan with code Trigger_NewRatePlan on this book, using
        ''' the script from the TriggerNewInsert resource, and then creates it in the database. As
        ''' with the procedures, a trigger already found by code keeps its Id and is updated.
        ''' </summary>
        Public Sub SetTriggers()
            Try
                Dim _BookId As Integer = New CoreFoundation.eBOOK.BusinessLayer.CLS_Book().GetId("Rate")

                Dim _TriggerBal As New CoreFoundation.eBook.BusinessLayer.InternalBooks.CLS_TriggersSQL_BAL
                Dim _TriggerInfo As New CoreFoundation.eBook.EntityObjects.InternalBooks.CLS_TriggersSQL_Info
                Dim _ProcedureBal As New CoreFoundation.eBook.BusinessLayer.InternalBooks.CLS_ProgramParametersBAL
                Dim _TriggerId As Integer

                'Guardamos el trigger
                With _TriggerInfo
                    .Name = "NewRatePlan"
                    .Code = String.Format("Trigger_{0}", .Name)
                    Try
                        .Id = _TriggerBal.GetEntityObjectsByCode(.Code).Id
                    Catch ex As Exception
                        .Id = 0
                    End Try
                    .Description = "Actualiza Campo NotifType a new  cada que se agrege un registro"
                    .TriggerScript = My.Resources.TriggerNewInsert
                    .BookNameTrigger = BookName
                    ' Only the insert flag is set, so updates and deletes of rate plans do not
                    ' fire this trigger.
                    .IsTriggerInserted = 1
                    .IsTriggerUpdated = 0
                    .IsTriggerDeleted = 0


                End With

                'Guardamos el trigger
                _TriggerId = _TriggerBal.Save(_TriggerInfo)

                If _TriggerId > 0 Then
                    'Creamos el trigger en la BD

                    _TriggerInfo = _TriggerBal.GetEntityObjects(_TriggerId)

                    ' The trigger is reloaded by Id first, so the database trigger is built from
                    ' the stored record rather than from the object filled above.
                    _TriggerBal.UpdateSQLBDD_Trigger(_TriggerInfo)

                End If


            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Validates one plan, given its Id as text. When every check passes it sets Estatus 1 and
        ''' saves; otherwise it shows all problems in one message box and saves nothing. The checks:
        ''' Start not after Endd, at least one rate, each rate within the plan dates, each rate with
        ''' at least one base, NumberOfGuests of 1 or 2 with no repeats, and no repeated
        ''' AgeQualifyingCode among additional amounts.
        ''' </summary>
        Public Sub SendRatePlan(Folio As String)
            Dim errores As String = String.Empty
            ' CInt throws for text that is not a number, and GetEntityObject rethrows lookup
            ' errors, so bad input ends the call before any check runs.
            Dim _objratePlan As CLS_RatePlanTCINFO = GetEntityObject(CInt(Folio))
            'valida Datos generales del RatePlan
            If _objratePlan.Start > _objratePlan.Endd Then
                errores &= "Fecha de inicio de RatePlan mayor a fecha fin" & Environment.NewLine
            End If
            Dim _ObjCLS_Rate As New CLS_RateTCBAL
            Dim _ObjCLS_RateCollection As Collections.Generic.List(Of CLS_RateTCINFO)
            ' Rates are looked up by RateList, as the send does, with both flags False.
            _ObjCLS_RateCollection = _ObjCLS_Rate.GetRates(_objratePlan.RateList, False, False)
            If _ObjCLS_RateCollection.Count > 0 Then
                For Each objrate As CLS_RateTCINFO In _ObjCLS_RateCollection
                    ' A rate may touch the plan's bounds: an equal start or end date passes.
                    If objrate.Start < _objratePlan.Start Then
                        errores &= "Rate con fecha inicio menor al RatePlan" & Environment.NewLine
                    End If
                    If objrate.Endd > _objratePlan.Endd Then
                        errores &= "Rate con fecha fin mayor al RatePlan" & Environment.NewLine
                    End If

                    Dim lstrateBase As List(Of CLS_RateBaseTCINFO) = New CLS_RateBaseTCBAL().GetRateBases(objrate.Id)
                    If lstrateBase.Count > 0 Then
                        For Each objRateBase As CLS_RateBaseTCINFO In lstrateBase
                            ' The repeat test counts every base with the same trimmed
                            ' NumberOfGuests, so each member of a repeated group adds the message:
                            ' bases 1, 1 and 2 add it twice.
                            If (From L As CLS_RateBaseTCINFO In lstrateBase Where L.NumberOfGuests.Trim = objRateBase.NumberOfGuests.Trim).Count > 1 Then
                                errores &= "RateBase con NumberOfGuests repetido" & Environment.NewLine
                            End If
                            'Se valida Ocupacion
                            If objRateBase.NumberOfGuests.Trim <> "1" And objRateBase.NumberOfGuests.Trim <> "2" Then
                                errores &= "NumberOfGuests solo puede ser 1 o 2" & Environment.NewLine
                            End If
                        Next
                    Else
                        errores &= "Rate no cuenta con RateBase" & Environment.NewLine
                    End If

                    Dim lstrateAdic As Collections.Generic.List(Of CLS_RateAdicTCINFO) = New CLS_RateAdicTCBAL().GetRateAdicionales(objrate.Id)
                    If lstrateAdic.Count > 0 Then
                        For Each objRateAdicional As CLS_RateAdicTCINFO In lstrateAdic
                            ' Additional amounts are counted the same way: three entries with one
                            ' AgeQualifyingCode add the message three times. A rate with no
                            ' additional amounts is accepted.
                            If (From L As CLS_RateAdicTCINFO In lstrateAdic Where L.AgeQualifyingCode.Trim = objRateAdicional.AgeQualifyingCode.Trim).Count > 1 Then
                                errores &= "RateAdicional con AgeQualifyingCode repetido" & Environment.NewLine
                            End If
                        Next
                    End If

                Next
            Else
                errores &= "El RatePlan no cuenta con Rates" & Environment.NewLine
            End If

            ' Messages collect across all rates, so one box lists every failure, each on its own
            ' line.
            If errores = String.Empty Then
                _objratePlan.Estatus = 1
                Save(_objratePlan)
            Else

                ' Nothing is saved on this path, so the plan keeps its previous Estatus.
                MsgBox(errores)

            End If


        End Sub

#End Region

    End Class

End Namespace
