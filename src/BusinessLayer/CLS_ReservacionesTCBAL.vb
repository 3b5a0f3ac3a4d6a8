' Turns reservation records into the shapes that other parts of the system consume, and exposes
' the book metadata and data-access calls for those records. A constructor first fills the
' process-wide configuration and service user when they are missing. The instance then keeps one
' data-access object for Save and SetEstatus, while the lookup methods create a fresh one per
' call. CadenaReservaServer1 flattens a reservation into a Chr(17)-separated name=value string,
' and SetReservaBackEnd copies the same data into a CLS_DB_DATOS_Info record. Both change the
' passed reservation's Estatus and Comments in place. The two ResponseInterfase methods fill an
' XML resource template and save it, and the back-end variant also posts it.
Imports FrontCore.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore.DataLayer
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore.EntityObjects


Namespace BusinessLayer
''' <summary>
''' Holds no per-reservation state. Its only instance field is the data-access object, so one
''' instance can format, save and answer many reservations in turn.
''' </summary>
Public Class CLS_ReservacionesTCBAL

#Region "Constantes de encriptacion"

    ''' <summary>
    ''' Action values for EncryptString: 1 adds key codes to the text codes and 2 subtracts them.
    ''' Any other Action value skips both loops, and the function returns Nothing.
    ''' </summary>
    Const ENCRYPT As Integer = 1
    Const DECRYPT As Integer = 2

#End Region

#Region "Propiedades de clase para el book"

    ''' <summary>
    ''' Used as the book's name and description in GetBookStructure, as the template description and
    ''' subset title, and as the name CLS_Book.GetId looks up in GetOrCreateDefaultSubset. A changed
    ''' value is therefore looked up under the new name.
    ''' </summary>
    Public Const BookName As String = "Reservaciones"
    ''' <summary>
    ''' Both the code a new subset is saved with and the key GetSubSetConfiguration searches, so the
    ''' subset created on the first call is found again on later calls.
    ''' </summary>
    Public Const SubSetName As String = "SubSet-Reservaciones"


#Region "Declaraciones para el Negocio de la Entidad (Clases, etc.)"

    ''' <summary>
    ''' Created in each constructor and used only by Save (Insert and Update) and SetEstatus. The
    ''' lookup methods build their own CLS_ReservacionesTCDAL per call instead.
    ''' </summary>
    Private m_EntityObjectDAL As CLS_ReservacionesTCDAL

#End Region

    ''' <summary>
    ''' Stamped on the template that GetBookStructure builds.
    ''' </summary>
    Public Const TemplateVersion As String = "4.4.1.7"

#End Region

#Region "Metodos Constructores"

    ''' <summary>
    ''' Prepares process-wide state rather than instance state: the global CONFIG and gUsuario it
    ''' sets are shared by every instance and every other user of those globals.
    ''' </summary>
    Public Sub New()
        m_EntityObjectDAL = New CLS_ReservacionesTCDAL
        ' OrElse short-circuits, so when CONFIG is Nothing the Trim on SystemConnectionString is
        ' never reached. A config whose system connection string is blank is rebuilt as well.
        If (LORVAVEX.PROCNASA.GLOBAL.CONFIG Is Nothing OrElse LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString.Trim = "") Then
            LORVAVEX.PROCNASA.GLOBAL.CONFIG = New LORVAVEX.PROCNASA.BusinessLayer.CLS_Config99("Lorvavex")
            With LORVAVEX.PROCNASA.GLOBAL.CONFIG
                ' The three copies come after Read, so they take whatever values Read leaves in
                ' those properties. Placed before Read, they would copy the values the properties
                ' held beforehand.
                .Read()
                .CONN_STRING_SIST = .EstuderConnectionString
                .CONN_STRING_PASS = .PassConnectionString
                .CONN_STRING_BOOK = .SystemConnectionString
                .CLAVE_SISTEMA = "Interfase_eRevMax"
            End With
        End If
        ' The service user is loaded only when no global user exists or its login is blank. An
        ' existing logged-in user is left untouched.
        If (LORVAVEX.PROCNASA.GLOBAL.gUsuario Is Nothing OrElse LORVAVEX.PROCNASA.GLOBAL.gUsuario.Login.Trim = "") Then
            ' When the settings credentials are not found, nothing is assigned and gUsuario keeps
            ' its Nothing or blank value. No exception is raised here.
            If (LORVAVEX.PROCNASA.Classes.CLS_USUARIO.ExistUsuario_(My.Settings.ServiceLogin, My.Settings.ServicePassword)) Then
                LORVAVEX.PROCNASA.GLOBAL.gUsuario = LORVAVEX.PROCNASA.Classes.CLS_USUARIO.GetUsuaurioByLogin_(My.Settings.ServiceLogin)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Same two steps as the parameterless constructor; the only difference is that the path goes
    ''' to CLS_Config99. The check looks at the global CONFIG, so the path is used only when no
    ''' usable configuration exists yet. Once any instance has loaded one with a non-blank system
    ''' connection string, later instances ignore this argument.
    ''' </summary>
    Public Sub New(_PathLorvavexSys As String)
        m_EntityObjectDAL = New CLS_ReservacionesTCDAL
        If (LORVAVEX.PROCNASA.GLOBAL.CONFIG Is Nothing OrElse LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString.Trim = "") Then
            LORVAVEX.PROCNASA.GLOBAL.CONFIG = New LORVAVEX.PROCNASA.BusinessLayer.CLS_Config99("Lorvavex", _PathLorvavexSys)
            With LORVAVEX.PROCNASA.GLOBAL.CONFIG
                .Read()
                .CONN_STRING_SIST = .EstuderConnectionString
                .CONN_STRING_PASS = .PassConnectionString
                .CONN_STRING_BOOK = .SystemConnectionString
                .CLAVE_SISTEMA = "Interfase_eRevMax"
            End With
        End If
        If (LORVAVEX.PROCNASA.GLOBAL.gUsuario Is Nothing OrElse LORVAVEX.PROCNASA.GLOBAL.gUsuario.Login.Trim = "") Then
            If (LORVAVEX.PROCNASA.Classes.CLS_USUARIO.ExistUsuario_(My.Settings.ServiceLogin, My.Settings.ServicePassword)) Then
                LORVAVEX.PROCNASA.GLOBAL.gUsuario = LORVAVEX.PROCNASA.Classes.CLS_USUARIO.GetUsuaurioByLogin_(My.Settings.ServiceLogin)
            End If

        End If
    End Sub

#End Region

#Region "Metodos para el book"

    ''' <summary>
    ''' Builds the ordered field list for the record book template, one block per field. Each block
    ''' first adds 20 to the Y coordinate and 5 to the order, so field n lands at Y = 5 + 20n with
    ''' TabIndex = 5n. UniqueID gets Y 25 and TabIndex 5, and the 59th and last field, EchoToken,
    ''' gets Y 1185 and TabIndex 295. Every field shares X 5, width 112 and section "E".
    ''' </summary>
    Public Function GetTemplateFieldCollection() As CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection

        Dim fieldCollection As New CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection
        Dim templateField As New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
        ' The starting values are never used as they stand, since every block increments before
        ' assigning. Inserting a block in the middle shifts the Y and TabIndex of every later
        ' field by one step.
        Dim templateFieldY As Double = 5
        Dim templateFieldYIncrement As Double = 20
        Dim templateFieldOrden As Double = 0.0
        Dim templateFieldIncrement As Double = 5.0

        'Id
        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
        ' BaseField = 1 is set on only two fields: UniqueID here and EchoToken at the end. Every
        ' other field leaves BaseField at the class's own default.
        templateField.BaseField = 1 'Llave primaria
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "UniqueID"
        templateField.FieldName = "UniqueID"
        ' TEXTO with Length 500 is the pattern for every field except Estatus and IdPMS (NUMERO,
        ' length 50) and Comments (length 4000).
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E" 'ENC
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "MarketCode"
        templateField.FieldName = "MarketCode"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "SourceOfBusiness"
        templateField.FieldName = "SourceOfBusiness"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "RatePlanCode"
        templateField.FieldName = "RatePlanCode"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "RoomTypeCode"
        templateField.FieldName = "RoomTypeCode"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "NumberOfUnits"
        templateField.FieldName = "NumberOfUnits"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "RatePlanCategory"
        templateField.FieldName = "RatePlanCategory"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)


        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "EffectiveDate"
        templateField.FieldName = "EffectiveDate"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "ExpireDate"
        templateField.FieldName = "ExpireDate"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "RateTimeUnit"
        templateField.FieldName = "RateTimeUnit"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "UnitMultiplier"
        templateField.FieldName = "UnitMultiplier"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "AmountBeforeTax"
        templateField.FieldName = "AmountBeforeTax"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "AmountAfterTax"
        templateField.FieldName = "AmountAfterTax"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "CurrencyCode"
        templateField.FieldName = "CurrencyCode"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "Amount"
        templateField.FieldName = "Amount"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "IsPerRoom"
        templateField.FieldName = "IsPerRoom"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "AgeQualifyingCode"
        templateField.FieldName = "AgeQualifyingCode"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "Count"
        templateField.FieldName = "Count"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "AgeQualifyingCode2"
        templateField.FieldName = "AgeQualifyingCode2"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "Count2"
        templateField.FieldName = "Count2"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "Start"
        templateField.FieldName = "Start"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "Endd"
        templateField.FieldName = "Endd"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "GuaranteeCode"
        templateField.FieldName = "GuaranteeCode"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "GuaranteeType"
        templateField.FieldName = "GuaranteeType"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "CardType"
        templateField.FieldName = "CardType"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "CardCode"
        templateField.FieldName = "CardCode"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "CardNumber"
        templateField.FieldName = "CardNumber"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "CardExpireDate"
        templateField.FieldName = "CardExpireDate"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "CardHolderName"
        templateField.FieldName = "CardHolderName"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "HotelCode"
        templateField.FieldName = "HotelCode"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "RPH"
        templateField.FieldName = "RPH"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "ResGuestRPH"
        templateField.FieldName = "ResGuestRPH"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "PrimaryIndicator"
        templateField.FieldName = "PrimaryIndicator"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "NamePrefix"
        templateField.FieldName = "NamePrefix"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "GivenName"
        templateField.FieldName = "GivenName"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "Surname"
        templateField.FieldName = "Surname"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "PhoneLocationType"
        templateField.FieldName = "PhoneLocationType"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "PhoneTechType"
        templateField.FieldName = "PhoneTechType"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "PhoneNumber"
        templateField.FieldName = "PhoneNumber"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "FormattedInd"
        templateField.FieldName = "FormattedInd"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "Email"
        templateField.FieldName = "Email"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "AddressLine"
        templateField.FieldName = "AddressLine"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "CityName"
        templateField.FieldName = "CityName"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "PostalCode"
        templateField.FieldName = "PostalCode"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "StateCode"
        templateField.FieldName = "StateCode"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "StateProv"
        templateField.FieldName = "StateProv"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "ContryCode"
        templateField.FieldName = "ContryCode"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "CountryName"
        templateField.FieldName = "CountryName"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "ResID_Value"
        templateField.FieldName = "ResID_Value"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "ResID_Type"
        templateField.FieldName = "ResID_Type"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "ResID_Source"
        templateField.FieldName = "ResID_Source"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "Estatus"
        templateField.FieldName = "Estatus"
        ' Estatus is one of the two numeric fields and one of the two that set a Letter. Its
        ' length is 50 instead of 500.
        templateField.FieldType = "NUMERO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 50
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        ' Letters are A here and B on IdPMS; no other field sets Letter.
        templateField.Letter = "A"
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "IdPMS"
        templateField.FieldName = "IdPMS"
        templateField.FieldType = "NUMERO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 50
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        templateField.Letter = "B"
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "MessageId"
        templateField.FieldName = "MessageId"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "Version"
        templateField.FieldName = "Version"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "Comments"
        templateField.FieldName = "Comments"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        ' Comments is the only field allowed more than 500 characters.
        templateField.Length = 4000
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "SpecialRq"
        templateField.FieldName = "SpecialRq"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields 'General
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "MembershipID"
        templateField.FieldName = "MembershipID"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E"
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        templateFieldY += templateFieldYIncrement
        templateFieldOrden += templateFieldIncrement
        templateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
        templateField.BaseField = 1 'Llave primaria
        templateField.Coord_X = 5
        templateField.Coord_Y = templateFieldY
        templateField.Description = "EchoToken"
        templateField.FieldName = "EchoToken"
        templateField.FieldType = "TEXTO"
        templateField.isMandatory = False
        templateField.TabIndex = templateFieldOrden
        templateField.Width = 112
        templateField.Hide = False
        templateField.Length = 500
        templateField.Read_Only = False
        templateField.DefaultValue = ""
        templateField.SectionType = "E" 'ENC
        templateField.ActualizaChecka = True
        fieldCollection.Add(templateField)

        ' The collection is built anew on each call, so a caller can change it without affecting
        ' later calls.
        Return fieldCollection

    End Function


    ''' <summary>
    ''' Assembles the book description, the template and the module name into a CLS_BookStructure.
    ''' The header and detail table names are fixed strings. AssemblyName goes both into the book
    ''' info as ModuleName and into the structure's constructor. Any failure is rethrown with the
    ''' method name in the message, and the original exception is kept as InnerException.
    ''' </summary>
    Public Function GetBookStructure(AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure

        Dim bookStructure As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure = Nothing
        Try
            'Libro
            Dim headerBook As New CoreFoundation.eBook.EntityObjects.CLS_BookInfo With {
                .Description = BookName,
                .HeaderTableName = "ReservacionesENC",
                .DetailTableName = "ReservacionesDET",
                .Name = BookName,
                .IsForModule = True,
                .ModuleName = AssemblyName
            }
            ' GetTemplateFieldCollection runs here, so the template always carries a fresh field
            ' list and the current TemplateVersion.
            Dim template As New CoreFoundation.eBook.BusinessLayer.CLS_Template With {
                .Description = BookName,
                .Fields = GetTemplateFieldCollection,
                .Version = TemplateVersion
            }
            bookStructure = New CoreFoundation.eBook.BusinessLayer.CLS_BookStructure(AssemblyName, headerBook, "Book parael registro de reservaciones", template)
        Catch ex As Exception
            Throw New Exception(String.Format("CLS_ReservacionesTCBAL.GetBookStructure: {0}", ex.Message), ex)
        End Try
        ' Reached only when the constructor returned normally, because the Catch always throws.
        ' The Nothing initial value is therefore never returned.
        Return bookStructure
    End Function


#End Region

#Region "Encriptar datos"

    ''' <summary>
    ''' Shifts each character code of Text by the code of a key character, cycling through UserKey,
    ''' and returns the shifted characters as a string. Both inputs are first copied into 1-based
    ''' arrays of Asc codes, and index 0 stays unused. The key codes are stored as strings and
    ''' turned back into numbers in the sums. The result grows in Temptext, which starts as Nothing,
    ''' so an empty Text returns Nothing.
    ''' </summary>
    Public Function EncryptString(ByVal UserKey As String, ByVal Text As String, ByVal Action As Single) As String


        Dim j, t, k, Tasc As Integer
        Dim TUserKey() As String
        Dim Ttext() As Integer
        Dim Temptext As String

        ' An empty UserKey gives t = 0. The key loop is then skipped and the array holds only
        ' index 0, so the first character of a non-empty Text throws once k becomes 1.
        t = Len(UserKey)
        ReDim TUserKey(t)

        For j = 1 To t
            TUserKey(j) = Asc(Mid(UserKey, j, 1))
        Next j

        ReDim Ttext(Len(Text))
        For j = 1 To Len(Text)
            Ttext(j) = Asc(Mid(Text, j, 1))
        Next j

        If Action = ENCRYPT Then
            For j = 1 To Len(Text)
                ' k starts at 0 and resets to 1 whenever k + 1 reaches t. With a three-character
                ' key the positions used run 1, 2, 1, 2, and with a one-character key they stay at
                ' 1. Encrypting and decrypting step through the same sequence, so they line up.
                k = IIf(k + 1 >= t, 1, (k + 1))
                Tasc = Ttext(j) + TUserKey(k)
                ' Sums above 255 wrap by subtracting 255. Code 200 with key code 100 gives 300,
                ' stored as 45. Decrypting gives 45 - 100 = -55, and adding 255 back yields 200.
                If Tasc > 255 Then Tasc = Tasc - 255
                Temptext = Temptext + Chr(Tasc)
            Next j
        ElseIf Action = DECRYPT Then
            For j = 1 To Len(Text)
                k = IIf(k + 1 >= t, 1, (k + 1))
                Tasc = Ttext(j) - TUserKey(k)
                ' Negative differences get 255 added, undoing the wrap applied when encrypting.
                If Tasc < 0 Then Tasc = Tasc + 255
                Temptext = Temptext + Chr(Tasc)
            Next j
        End If

        ' Assigning to the function name sets the value returned when End Function is reached.
        EncryptString = Temptext

    End Function

    ''' <summary>
    ''' Fetches one reservation by numeric Id through a new data-access object. Failures are printed
    ''' to the console and rethrown as a plain Exception that carries only the prefixed message, so
    ''' the original exception type and stack are not passed on.
    ''' </summary>
    Public Function GetEntityObject(ByVal Id As Integer) As CLS_ReservacionesTCINFO
        Try
            Return New CLS_ReservacionesTCDAL().GetEntityObject(Id)
        Catch ex As Exception
            Dim strError As String = String.Format("CLS_ReservacionesTCBAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(strError)
            Throw New Exception(strError)
        End Try
    End Function

    ''' <summary>
    ''' Same lookup pattern, keyed by the UniqueId text. A String argument binds to this overload,
    ''' and an Integer argument binds to the one above.
    ''' </summary>
    Public Function GetEntityObject(ByVal UniqueId As String) As CLS_ReservacionesTCINFO
        Try
            Return New CLS_ReservacionesTCDAL().GetEntityObject(UniqueId)
        Catch ex As Exception
            Dim strError As String = String.Format("CLS_ReservacionesTCBAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(strError)
            Throw New Exception(strError)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern again for an argument whose static type is Object, returning a list rather than
    ''' one record.
    ''' </summary>
    Public Function GetEntityObject(ByVal data As Object) As List(Of CLS_ReservacionesTCINFO)
        Try
            Return New CLS_ReservacionesTCDAL().GetEntityObject(data)
        Catch ex As Exception
            Dim strError As String = String.Format("CLS_ReservacionesTCBAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(strError)
            Throw New Exception(strError)
        End Try
    End Function

    ''' <summary>
    ''' Returns the list the data layer reports as pending for a hotel code, with the same
    ''' console-and-rethrow error handling.
    ''' </summary>
    Public Function GetReservasPendientes(ByVal HotelCode As String) As List(Of CLS_ReservacionesTCINFO)
        Try
            Return New CLS_ReservacionesTCDAL().GetReservasPendientes(HotelCode)
        Catch ex As Exception
            Dim strError As String = String.Format("CLS_ReservacionesTCBAL.GetReservasPendientes: {0}", ex.Message)
            Console.WriteLine(strError)
            Throw New Exception(strError)
        End Try
    End Function

#Region "Calc cadena para server1 (Bl-pedido)"


    ''' <summary>
    ''' Flattens one reservation into a single string of name=value pairs. Each pair is followed by
    ''' Chr(17) except the final horaresda pair. Before writing, it promotes the status, computes a
    ''' per-night rate, takes a company name from the profile, marks member promotions and maps the
    ''' source-of-business code to two tariff codes. It writes Estatus and Comments back onto the
    ''' passed object. Most text fields are upper-cased, cut to a length and passed through
    ''' EliminarEspeciales.
    ''' </summary>
    Function CadenaReservaServer1(ByVal EntityObject As LORVAVEX.MINETRA.Satelites.eRevMaxCore.EntityObjects.CLS_ReservacionesTCINFO) As String

        Dim Cadena As String = ""

        Dim RatePlanBAL As New eRevMaxCore.BusinessLayer.CLS_RatePlanTCBAL
        Dim RpTCInfo As New eRevMaxCore.EntityObjects.CLS_RatePlanTCINFO
        ' The rate plan is looked up by hotel and rate plan code. Its CveCia fills cveestda6 near
        ' the end, so a lookup returning Nothing throws there, after most of the string is built.
        RpTCInfo = RatePlanBAL.GetEntityObject(EntityObject.HotelCode, EntityObject.RatePlanCode)

        With EntityObject
            Dim Estatus As String = ""
            ' A status-1 reservation that already has a back-end number is treated as status 2.
            ' IdPMS 5 with Estatus 1 becomes 2, IdPMS 0 keeps 1, and 3 stays 3. The change is
            ' stored on the caller's object.
            .Estatus = If(.IdPMS > 0 And .Estatus = 1.0, 2, .Estatus)

            ' Statuses 1 and 2 both write R, and 3 writes C. Any other value leaves statusda
            ' empty.
            Select Case .Estatus
                Case 1
                    Estatus = "R"
                Case 2
                    Estatus = "R"
                Case 3
                    Estatus = "C"
            End Select

            ' DateDiff by day counts date boundaries, that is, nights. A same-day stay counts as
            ' one night, so the division below always has a divisor.
            Dim diasEstancia As Double = DateDiff(DateInterval.Day, DateTime.Parse(.Start), DateTime.Parse(.Endd))
            If diasEstancia = 0 Then diasEstancia = 1
            ' Per-night rate: AmountAfterTax, or AmountBeforeTax when AmountAfterTax is empty,
            ' plus the enhancement total for ResID_Value, all divided by the nights.
            ' AmountAfterTax "300" with 60 in enhancements over 3 nights gives 120. CDbl parses
            ' with the current culture, and an empty AmountBeforeTax in the fallback throws.
            Dim Tarifa As Double = (CDbl(If(String.IsNullOrEmpty(.AmountAfterTax), .AmountBeforeTax, .AmountAfterTax)) + GetEnhancementsTotal(.ResID_Value)) / diasEstancia


            Dim profileBal As New CLS_ProfilesTCBAL
            Dim CIProfile As New CLS_ProfilesTCINFO
            Dim Formp As String = ""
            ' Only a found profile (Id above 0) of type "4" fills Formp with its company name. In
            ' every other case Formpada is written empty.
            CIProfile = profileBal.GetProfile(.ResID_Value)
            If Not IsNothing(CIProfile) AndAlso CIProfile.Id > 0 Then
                Select Case CIProfile.ProfileType
                    Case "4" 'Compañias 
                        Formp = CIProfile.CompanyName
                End Select
            End If

            ' InStr is 1-based and returns 0 when the text is absent or Comments is Nothing. The
            ' prefix is written back to the object, so a second call on the same reservation finds
            ' the marker again and adds VIP- twice. The prefixed text also feeds observda4 below.
            If InStr(.Comments, "Promo Name:MIEMBROS") > 0 Then
                .Comments = String.Format("VIP-{0}", .Comments)
            End If

            Dim TARIFA_COD As String = ""
            Dim Club_TARIFA_COD As String = ""
            ' Only three source-of-business codes map to tariff codes. Any other code leaves
            ' TARIFA_COD and Club_TARIFA_COD empty, so cveestda4 and cveestda2 carry just their
            ' letters D and B.
            Select Case .SourceOfBusiness
                Case "133000"
                    TARIFA_COD = "5.07"
                    Club_TARIFA_COD = "E001"
                Case "140700"
                    TARIFA_COD = "1.16"
                    Club_TARIFA_COD = "B004"
                Case "152000"
                    TARIFA_COD = "1.2"
                    Club_TARIFA_COD = "REHO"
            End Select

            ' Chr(17) ends every pair. This first segment holds two fixed pairs inside one literal
            ' before its separator.
            Cadena = String.Format("{0}CAMP2007=00000000-0 NOMPRV78= GRUPAL={1}", Cadena, Chr(17))
            ' The name is written as SURNAME//GIVENNAME with an empty middle part, so Surname
            ' "Doe" and GivenName "Jane" give DOE//JANE. Surname, GivenName and CityName are
            ' upper-cased without a null check, so a Nothing value throws.
            Cadena = String.Format("{0}nombreda={1}/{2}/{3}{4}", Cadena, EliminarEspeciales(.Surname.ToUpper), "", EliminarEspeciales(.GivenName.ToUpper), Chr(17))
            Cadena = String.Format("{0}statusda={1}{2}", Cadena, Estatus, Chr(17))
            Cadena = String.Format("{0}numregda={1}{2}", Cadena, .ResID_Value, Chr(17))
            Cadena = String.Format("{0}ciudadda={1}{2}", Cadena, EliminarEspeciales(.CityName.ToUpper), Chr(17))

            ' After the promotion above, status 1 remains only when IdPMS is not positive.
            ' numresda is therefore 0 for new reservations and the back-end number otherwise.
            Cadena = String.Format("{0}numresda={1}{2}", Cadena, If(.Estatus = 1, "0", .IdPMS.ToString), Chr(17))
            ' Hyphens are removed, so a year-month-day value becomes eight digits. The nights
            ' count above parses these same strings with DateTime.Parse, which throws on text it
            ' cannot read.
            Cadena = String.Format("{0}fhaentda={1}{2}", Cadena, .Start.Replace("-", ""), Chr(17))
            Cadena = String.Format("{0}fhasalda={1}{2}", Cadena, .Endd.Replace("-", ""), Chr(17))

            Cadena = String.Format("{0}numhabda={1}{2}", Cadena, "0", Chr(17))

            ' Enhancements here are looked up by UniqueID, while the rate above adds enhancements
            ' by ResID_Value. GetEnhancements already caps this text at 100 characters.
            Cadena = String.Format("{0}Observda={1}{2}", Cadena, EliminarEspeciales(GetEnhancements(.UniqueID), "¡¢£¤¥¦§¨©ª«¬®¯°±²³´µ¶·¸¹º»¼½¾¿ÀÂÃÄÅÆÇÈÊËÌÎÏÐÑÒÔÕÖ×ØÙÛÜÝÞßàâãäåæçèêëìîïðñòôõö÷øùûüýþÿŒœŠšŸƒ†‡•…‰€™", "?"), Chr(17))

            Cadena = String.Format("{0}Observda2=#Res TC:{1}{2}", Cadena, .ResID_Value, Chr(17))

            ' The address is cut to 100 characters before upper-casing and filtering. AddressLine
            ' must not be Nothing, since its Length is read first.
            Cadena = String.Format("{0}dirda={1}{2}", Cadena, EliminarEspeciales(If(.AddressLine.Length > 100, .AddressLine.Substring(0, 100).ToUpper(), .AddressLine.ToUpper), "¡¢£¤¥¦§¨©ª«¬®¯°±²³´µ¶·¸¹º»¼½¾¿ÀÂÃÄÅÆÇÈÊËÌÎÏÐÑÒÔÕÖ×ØÙÛÜÝÞßàâãäåæçèêëìîïðñòôõö÷øùûüýþÿŒœŠšŸƒ†‡•…‰€™", "?"), Chr(17))

            ' telda carries a readable summary of the market, rate plan, room type and source
            ' codes. The guest's phone goes into Telefoda further down.
            Cadena = String.Format("{0}telda={1}{2}", Cadena, String.Format("Market Code: {0} Rate Plan: {1} Room Type: {2} Source Of Buisnes: {3} ", .MarketCode, .RatePlanCode, .RoomTypeCode, .SourceOfBusiness), Chr(17))


            Cadena = String.Format("{0}Paisda={1}{2}", Cadena, EliminarEspeciales(.CountryName.ToUpper, "¡¢£¤¥¦§¨©ª«¬®¯°±²³´µ¶·¸¹º»¼½¾¿ÀÂÃÄÅÆÇÈÊËÌÎÏÐÑÒÔÕÖ×ØÙÛÜÝÞßàâãäåæçèêëìîïðñòôõö÷øùûüýþÿŒœŠšŸƒ†‡•…‰€™", "?"), Chr(17))

            Cadena = String.Format("{0}Nomciada={1}{2}", Cadena, " ", Chr(17))

            Cadena = String.Format("{0}Formpada={1}{2}", Cadena, Formp, Chr(17))

            ' Tarifa.ToString uses the current culture, so the decimal separator follows the
            ' thread's culture settings.
            Cadena = String.Format("{0}Tarifada={1}{2}", Cadena, Tarifa.ToString, Chr(17))
            Cadena = String.Format("{0}numcuada={1}{2}", Cadena, .NumberOfUnits, Chr(17))
            ' fharesda, fechresda and fharegda all carry today's date as yyyyMMdd, built from
            ' Now's parts with zero padding.
            Cadena = String.Format("{0}fharesda={1}{2}", Cadena, String.Format("{0}{1}{2}", Now.Year.ToString("0000"), Now.Month.ToString("00"), Now.Day.ToString("00")), Chr(17))
            Cadena = String.Format("{0}fechresda={1}{2}", Cadena, String.Format("{0}{1}{2}", Now.Year.ToString("0000"), Now.Month.ToString("00"), Now.Day.ToString("00")), Chr(17))
            Cadena = String.Format("{0}paseda={1}{2}", Cadena, "LORVAVEX", Chr(17))
            ' The room type is looked up by its code alone, and its ClaveFront follows the letter
            ' A. A lookup returning Nothing throws here.
            Cadena = String.Format("{0}cveestda1=A{1}{2}", Cadena, (New CLS_InvTypeCodeTCBAL).GetEntityObjectByClave(.RoomTypeCode).ClaveFront, Chr(17))
            Cadena = String.Format("{0}cveestda2=B{1}{2}", Cadena, Club_TARIFA_COD, Chr(17))
            Cadena = String.Format("{0}cveestda3=C{1}{2}", Cadena, "", Chr(17))
            Cadena = String.Format("{0}cveestda4=D{1}{2}", Cadena, TARIFA_COD, Chr(17))
            Cadena = String.Format("{0}cveestda5=E{1}{2}", Cadena, "", Chr(17))
            Cadena = String.Format("{0}cveestda6=F{1}{2}", Cadena, RpTCInfo.CveCia, Chr(17)) 'Nasas00 del plan de tarifas
            Cadena = String.Format("{0}cveestda7=G{1}{2}", Cadena, "", Chr(17))
            Cadena = String.Format("{0}cveestda8=H{1}{2}", Cadena, "", Chr(17))
            Cadena = String.Format("{0}cveestda9=I{1}{2}", Cadena, "", Chr(17))
            ' creditoda N, TIPTARDA F and garantiada S are fixed for every reservation.
            ' SetReservaBackEnd, by contrast, derives garantia from GuaranteeCode.
            Cadena = String.Format("{0}creditoda={1}{2}", Cadena, "N", Chr(17))
            Cadena = String.Format("{0}NumPerda={1}{2}", Cadena, .Count, Chr(17))
            Cadena = String.Format("{0}numninda={1}{2}", Cadena, .Count2, Chr(17))
            Cadena = String.Format("{0}fharegda={1}{2}", Cadena, String.Format("{0}{1}{2}", Now.Year.ToString("0000"), Now.Month.ToString("00"), Now.Day.ToString("00")), Chr(17))
            Cadena = String.Format("{0}email_da={1}{2}", Cadena, .Email, Chr(17))
            Cadena = String.Format("{0}iniresda={1}{2}", Cadena, "LORVAVEX", Chr(17))
            Cadena = String.Format("{0}origenda={1}{2}", Cadena, .SourceOfBusiness, Chr(17))
            Cadena = String.Format("{0}TIPTARDA={1}{2}", Cadena, "F", Chr(17))
            Cadena = String.Format("{0}garantiada={1}{2}", Cadena, "S", Chr(17))
            ' Time of writing, as 24-hour HH:mm.
            Cadena = String.Format("{0}horamovda={1}{2}", Cadena, String.Format("{0}:{1}", Now.Hour.ToString("00"), Now.Minute.ToString("00")), Chr(17))
            Cadena = String.Format("{0}numvipda={1}{2}", Cadena, .MembershipID, Chr(17)) 'Nro de membresia
            Dim observda4 As String = .Comments
            ' IndexOf is case-sensitive, so only the exact marker spellings match. A found marker
            ' is removed and put back at the front, so the 100-character cut below cannot drop it.
            ' "Paid with Virtual credit card ref 9" becomes "Virtual credit card Paid with  ref
            ' 9". The first marker checked wins when both appear. Comments must not be Nothing
            ' here.
            If .Comments.IndexOf("Expedia Virtual Card") >= 0 Then
                observda4 = String.Format("Expedia Virtual Card {0}", .Comments.Replace("Expedia Virtual Card", ""))
            ElseIf .Comments.IndexOf("Virtual credit card") >= 0 Then
                observda4 = String.Format("Virtual credit card {0}", .Comments.Replace("Virtual credit card", ""))
            End If
            ' The text is cut to 100 characters first and then filtered. The filter swaps
            ' characters one for one, so the length stays at most 100.
            Cadena = String.Format("{0}observda4={1}{2}", Cadena, EliminarEspeciales(If(observda4.Length > 100, observda4.Substring(0, 100), observda4), "¡¢£¤¥¦§¨©ª«¬®¯°±²³´µ¶·¸¹º»¼½¾¿ÀÂÃÄÅÆÇÈÊËÌÎÏÐÑÒÔÕÖ×ØÙÛÜÝÞßàâãäåæçèêëìîïðñòôõö÷øùûüýþÿŒœŠšŸƒ†‡•…‰€™", "?"), Chr(17))
            ' SpecialRq gets the same cut and filter and must not be Nothing.
            Cadena = String.Format("{0}observda5={1}{2}", Cadena, EliminarEspeciales(If(.SpecialRq.Length > 100, .SpecialRq.Substring(0, 100), .SpecialRq), "¡¢£¤¥¦§¨©ª«¬®¯°±²³´µ¶·¸¹º»¼½¾¿ÀÂÃÄÅÆÇÈÊËÌÎÏÐÑÒÔÕÖ×ØÙÛÜÝÞßàâãäåæçèêëìîïðñòôõö÷øùûüýþÿŒœŠšŸƒ†‡•…‰€™", "?"), Chr(17))
            Cadena = String.Format("{0}codposda={1}{2}", Cadena, .PostalCode, Chr(17))
            Cadena = String.Format("{0}estadoda={1}{2}", Cadena, EliminarEspeciales(.StateProv, "¡¢£¤¥¦§¨©ª«¬®¯°±²³´µ¶·¸¹º»¼½¾¿ÀÂÃÄÅÆÇÈÊËÌÎÏÐÑÒÔÕÖ×ØÙÛÜÝÞßàâãäåæçèêëìîïðñòôõö÷øùûüýþÿŒœŠšŸƒ†‡•…‰€™", "?"), Chr(17))
            ' Only the exact text USD gives 1. Any other code, including lower-case usd, gives 0.
            Cadena = String.Format("{0}tpocam1da={1}{2}", Cadena, If(.CurrencyCode = "USD", "1", "0"), Chr(17))
            Cadena = String.Format("{0}Telefoda={1}{2}", Cadena, .PhoneNumber, Chr(17))
            'Tarjeta de credito 


            If .CardNumber.Trim = "" Then
                Cadena = String.Format("{0}TARJ_NUM={1}{2}", Cadena, "", Chr(17))
                Cadena = String.Format("{0}TARJ_FHA={1}{2}", Cadena, "", Chr(17))
                Cadena = String.Format("{0}TARJ_COD={1}{2}", Cadena, "", Chr(17))
            Else

                ' Card numbers are parsed as Long and written in dashed groups: 1234567812345678
                ' gives 1234-5678-1234-5678, and 15 digits end in a group of three. The #
                ' placeholders drop leading zeros. A trimmed length other than 15 or 16 writes no
                ' TARJ_NUM pair at all.
                If .CardNumber.Trim.Length = 16 Then
                    Cadena = String.Format("{0}TARJ_NUM={1}{2}", Cadena, String.Format("{0:####-####-####-####}", Long.Parse(.CardNumber)), Chr(17))
                ElseIf .CardNumber.Trim.Length = 15 Then
                    Cadena = String.Format("{0}TARJ_NUM={1}{2}", Cadena, String.Format("{0:####-####-####-###}", Long.Parse(.CardNumber)), Chr(17))
                End If
                ' The expiry is read as its first two and next two characters, so ABCD becomes
                ' AB/CD. A value shorter than four characters throws.
                Cadena = String.Format("{0}TARJ_FHA={1}{2}", Cadena, String.Format("{0}/{1}", .CardExpireDate.Substring(0, 2), .CardExpireDate.Substring(2, 2)), Chr(17))
                Cadena = String.Format("{0}TARJ_COD={1}{2}", Cadena, String.Format("{0}", .CardCode), Chr(17))
            End If
            ' The last pair takes an empty value and no trailing Chr(17).
            Cadena = String.Format("{0}horaresda={1}{2}", Cadena, "", "")

        End With


        Return Cadena
    End Function

    ''' <summary>
    ''' Adds the Asc code of every character: "AB" gives 65 + 66 = 131, and an empty string gives 0.
    ''' A Nothing argument, or a sum beyond Integer range, raises an exception that is rethrown with
    ''' the method name.
    ''' </summary>
    Public Function CheckSum(Cadena As String) As Integer
        Dim suma As Integer = 0
        Try
            For i As Integer = 0 To Cadena.Length - 1
                suma += Asc(Cadena.Substring(i, 1))
            Next
            Return suma
        Catch ex As Exception
            Throw New Exception(String.Format("CLS_ReservacionesTCBAL.CheckSum: {0}", ex.Message))
        End Try

    End Function


#End Region

#End Region

#Region "Manejo Interfases"

    ''' <summary>
    ''' Builds the XML reply for one reservation from the New_Reservation resource, saves it through
    ''' SaveXML and returns "Ok". Nothing is sent from here. The hotel is loaded by code for its
    ''' credentials, and the status picks the response type. Room type and rate plan are checked
    ''' against stored data, and each one that is missing adds a warning element.
    ''' </summary>
    Public Function ResponseInterfase(ByVal obj As CLS_ReservacionesTCINFO) As String
        Dim hotelBAL As New CLS_HotelTCBAL
        Dim hotelInfo As New CLS_HotelTCInfo
        Try

            hotelInfo.HotelCode = obj.HotelCode
            ' The lookup result replaces the object that held only the hotel code. Its UserName
            ' and Password fill the credential placeholders.
            hotelInfo = hotelBAL.GetEntityObject(hotelInfo)

            ' SecurityProtocol is a process-wide static, so this setting applies to every later
            ' connection in the process, not only this one.
            System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.SystemDefault
            Dim request As System.Net.WebRequest = System.Net.WebRequest.Create(My.Settings.HTNGEndpoint)
            'Write string
            Dim xml As String = String.Empty


            'Leer Xml
            xml = My.Resources.New_Reservation


            'Encabezado
            ' Text from the records is escaped, so markup characters such as & or < stay data.
            xml = xml.Replace("@MessageID", Security.SecurityElement.Escape(obj.MessageId))
            xml = xml.Replace("@Username", Security.SecurityElement.Escape(hotelInfo.UserName))
            xml = xml.Replace("@Password", Security.SecurityElement.Escape(hotelInfo.Password))
            xml = xml.Replace("@UniqueID", Security.SecurityElement.Escape(obj.UniqueID))
            ' IdPMS is numeric, so it goes in without escaping.
            xml = xml.Replace("@PmsID", obj.IdPMS) '--TravelClick Value Response AA
            xml = xml.Replace("@EchoToken", Security.SecurityElement.Escape(obj.EchoToken)) 'obligatorio en la respuesta se debe mandar exactamente totalmente IGUAL al que mandan


            'Partes dinamicas encabezado
            Dim Stamp As Date = Now
            ' The timestamp is local time in the form yyyy-MM-ddTHH:mm:ss, built from Now's parts.
            xml = xml.Replace("@TimeStamp", String.Format("{0}-{1}-{2}T{3}:{4}:{5}", Stamp.Year.ToString("0000"), Stamp.Month.ToString("00"), Stamp.Day.ToString("00"), Stamp.Hour.ToString("00"), Stamp.Minute.ToString("00"), Stamp.Second.ToString("00"), Stamp.Millisecond.ToString()))

            ' Status 1 answers Committed and 2 answers Modified, both with ResID type 14; 3
            ' answers Cancelled with 15. Any other value leaves both placeholders in the text.
            ' Estatus is used as stored, because the promotion done by the flattening methods is
            ' not applied here.
            Select Case obj.Estatus
                Case 1
                    xml = xml.Replace("@ResResponseType", "Committed")
                    xml = xml.Replace("@ResID_Type", "14") '14
                Case 2
                    xml = xml.Replace("@ResResponseType", "Modified")
                    xml = xml.Replace("@ResID_Type", "14") '14
                Case 3
                    xml = xml.Replace("@ResResponseType", "Cancelled")
                    xml = xml.Replace("@ResID_Type", "15")
            End Select


            'Revisa tipos de habitaciones invalidos, si no existe el tipo de habitacion, significa que es inválido para TC

            Dim Warnings As String = String.Empty
            Dim InvTypeCodeBAL As New CLS_InvTypeCodeTCBAL
            ' Each missing item appends one warning built from the ErrorWarning resource with type
            ' 11: code 402 for the room type and 436 for the rate plan. Both can appear, room type
            ' first.
            If Not InvTypeCodeBAL.InvTypeCodeExists(obj.HotelCode, obj.RoomTypeCode) Then 'Si no existe me da un warning
                Dim Warning As String = String.Empty
                Warning = My.Resources.ErrorWarning
                Warning = Warning.Replace("@ErWa", "Warning")
                Warning = Warning.Replace("@Type", "11")
                Warning = Warning.Replace("@Code", "402")
                Warning = Warning.Replace("@Text", "Invalid room type")
                Warnings &= Warning
            End If

            Dim RatePlanBAL As New CLS_RatePlanTCBAL
            If Not RatePlanBAL.RatePlanExists(obj.HotelCode, obj.RatePlanCode) Then 'Si no existe me da un warning
                Dim Warning As String = String.Empty
                Warning = My.Resources.ErrorWarning
                Warning = Warning.Replace("@ErWa", "Warning")
                Warning = Warning.Replace("@Type", "11")
                Warning = Warning.Replace("@Code", "436")
                Warning = Warning.Replace("@Text", "Rate does not exist")
                Warnings &= Warning
            End If
            ' The Warnings wrapper is added only when at least one warning exists. Otherwise the
            ' placeholder is removed, so no empty element remains.
            If Warnings <> String.Empty Then
                Warnings = "<Warnings>" & Warnings & "</Warnings>"
                xml = xml.Replace("@Warnings", Warnings)
            Else
                xml = xml.Replace("@Warnings", "")
            End If

            ' The file is written as UTF-8, the encoding its XML declaration names.
            Dim xmlbyte() As Byte = System.Text.Encoding.UTF8.GetBytes(xml)

            'Guardamos El Xml
            Call SaveXML("Resrva", xmlbyte)
            ' "Ok" is returned only after SaveXML returns. Any failure above is printed and
            ' rethrown with a prefixed message.
            Return "Ok"
        Catch ex As Exception

            Dim strError As String = String.Format("CLS_ReservacionesTCDAL.ResponseInterfase: {0}", ex.Message)
            Console.WriteLine(strError)
            Throw New Exception(strError)
        End Try

    End Function

    ''' <summary>
    ''' Builds the same XML as ResponseInterfase, but the room-type and rate-plan checks and the
    ''' hotel arrive as arguments, and the message is then posted. The XML is saved before sending,
    ''' so a saved copy exists even when the post fails. The response body goes to SetNewMensaje
    ''' with the ServiceWindows flag and is then returned. Any failure is rethrown with the method
    ''' name but without the inner exception.
    ''' </summary>
    Public Function ResponseInterfaseBackEnd(isExistInvType As Boolean, isExistRatePlan As Boolean, HotelInfo As CLS_HotelTCInfo, obj As CLS_ReservacionesTCINFO, ServiceWindows As Boolean) As String
        Try
            System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.SystemDefault
            Dim request As System.Net.WebRequest = System.Net.WebRequest.Create(My.Settings.HTNGEndpoint)
            'Write string
            Dim xml As String = String.Empty
            'Leer Xml
            xml = My.Resources.New_Reservation
            'Encabezado
            ' Text from the records is escaped, so markup characters such as & or < stay data.
            xml = xml.Replace("@MessageID", Security.SecurityElement.Escape(obj.MessageId))
            xml = xml.Replace("@Username", Security.SecurityElement.Escape(HotelInfo.UserName))
            xml = xml.Replace("@Password", Security.SecurityElement.Escape(HotelInfo.Password))
            xml = xml.Replace("@UniqueID", Security.SecurityElement.Escape(obj.UniqueID))
            xml = xml.Replace("@PmsID", obj.IdPMS) '--TravelClick Value Response AA
            xml = xml.Replace("@EchoToken", Security.SecurityElement.Escape(obj.EchoToken)) 'obligatorio en la respuesta se debe mandar exactamente totalmente IGUAL al que mandan
            'Partes dinamicas encabezado
            Dim Stamp As Date = Now
            xml = xml.Replace("@TimeStamp", String.Format("{0}-{1}-{2}T{3}:{4}:{5}", Stamp.Year.ToString("0000"), Stamp.Month.ToString("00"), Stamp.Day.ToString("00"), Stamp.Hour.ToString("00"), Stamp.Minute.ToString("00"), Stamp.Second.ToString("00"), Stamp.Millisecond.ToString()))
            Select Case obj.Estatus
                Case 1
                    xml = xml.Replace("@ResResponseType", "Committed")
                    xml = xml.Replace("@ResID_Type", "14") '14
                Case 2
                    xml = xml.Replace("@ResResponseType", "Modified")
                    xml = xml.Replace("@ResID_Type", "14") '14
                Case 3
                    xml = xml.Replace("@ResResponseType", "Cancelled")
                    xml = xml.Replace("@ResID_Type", "15")
            End Select
            'Revisa tipos de habitaciones invalidos, si no existe el tipo de habitacion, significa que es inválido para TC
            Dim Warnings As String = String.Empty
            ' Same warnings as in ResponseInterfase: code 402 when the room type is missing and
            ' 436 when the rate plan is missing, both type 11.
            If Not isExistInvType Then 'Si no existe me da un warning
                Dim Warning As String = String.Empty
                Warning = My.Resources.ErrorWarning
                Warning = Warning.Replace("@ErWa", "Warning")
                Warning = Warning.Replace("@Type", "11")
                Warning = Warning.Replace("@Code", "402")
                Warning = Warning.Replace("@Text", "Invalid room type")
                Warnings &= Warning
            End If
            If Not isExistRatePlan Then 'Si no existe me da un warning
                Dim Warning As String = String.Empty
                Warning = My.Resources.ErrorWarning
                Warning = Warning.Replace("@ErWa", "Warning")
                Warning = Warning.Replace("@Type", "11")
                Warning = Warning.Replace("@Code", "436")
                Warning = Warning.Replace("@Text", "Rate does not exist")
                Warnings &= Warning
            End If
            If Warnings <> String.Empty Then
                Warnings = "<Warnings>" & Warnings & "</Warnings>"
                xml = xml.Replace("@Warnings", Warnings)
            Else
                xml = xml.Replace("@Warnings", "")
            End If
            Dim xmlbyte() As Byte = System.Text.Encoding.UTF8.GetBytes(xml)
            'Guardamos El Xml
            SaveXML("Resrva", xmlbyte)


            ' Sends a POST with a text/xml UTF-8 body, a fixed SOAPAction header and a 15-second
            ' limit. The timeout covers both GetRequestStream and GetResponse.
            request.Method = "POST"
            ' This is the byte count of the UTF-8 payload. It must be set before GetRequestStream is
            ' called.
            request.ContentLength = xmlbyte.Length
            request.ContentType = "text/xml; charset=UTF-8"
            request.Timeout = 15000
            request.Headers.Add("SOAPAction", "URI-of-action")

            ' Closing the stream through Using completes the body before GetResponse is called.
            Using requestStream As System.IO.Stream = request.GetRequestStream()
                requestStream.Write(xmlbyte, 0, xmlbyte.Length)
            End Using
            ' For an HTTP error status GetResponse throws WebException. Such bodies never reach
            ' SetNewMensaje and surface as the wrapped exception instead.
            Using myWebResponse As System.Net.WebResponse = request.GetResponse()
                Dim myWebStream As System.IO.Stream = myWebResponse.GetResponseStream()
                ' The reader decodes as UTF-8 unless a byte-order mark says otherwise, whatever
                ' charset the response header names.
                Dim MyStreamReader As New System.IO.StreamReader(myWebStream)
                Dim ResponseString As String = MyStreamReader.ReadToEnd()
                MyStreamReader.Close()

                ' SetNewMensaje receives the raw body before it is returned, so its work happens
                ' even when the caller ignores the return value.
                Call SetNewMensaje(ResponseString, ServiceWindows)

                Return ResponseString
            End Using

        Catch ex As Exception
            Throw New Exception(String.Format("CLS_ReservacionesTCDAL.ResponseInterfaseBackEnd: {0}", ex.Message))
        End Try

    End Function

#End Region

#Region "Metodos Corporativos"

    ''' <summary>
    ''' Inserts or updates by ResID_Value. The data layer is asked for the reservation with that
    ''' value, and an Id of 0 means none exists. A new row takes the Id that Insert returns. An
    ''' existing row gets the stored Id copied onto the passed object before Update, and that Id is
    ''' returned. A Nothing argument throws, and the Catch wraps that message again with the method
    ''' prefix.
    ''' </summary>
    Public Function Save(ByVal EntityObject As CLS_ReservacionesTCINFO) As Integer
        Dim Id As Integer = 0
        Try
            If Not EntityObject Is Nothing Then

                With EntityObject

                    ' The lookup must return an object, with Id 0 when nothing matches. A Nothing
                    ' result makes reading EntRes.Id throw.
                    Dim EntRes As CLS_ReservacionesTCINFO = New CLS_ReservacionesTCDAL().GetEntityObjectByResID(EntityObject.ResID_Value)
                    If EntRes.Id = 0 Then
                        Id = m_EntityObjectDAL.Insert(EntityObject)
                    Else
                        ' The Id comes from a second lookup by the same ResID_Value, so Update
                        ' targets the stored row even when the caller's object carried a different
                        ' or zero Id.
                        EntityObject.Id = (New CLS_ReservacionesTCDAL().GetEntityObjectByResID(EntityObject.ResID_Value)).Id
                        m_EntityObjectDAL.Update(EntityObject)
                        Id = .Id
                    End If

                    Return Id
                End With
            Else
                Throw New Exception("No recibí el parámetro correcto para guardar los datos.")
            End If
        Catch ex As Exception
            Dim strError As String = String.Format("CLS_ReservacionesTCDAL.Save: {0}", ex.Message)
            Console.WriteLine(strError)
            Throw New Exception(strError)
        End Try
    End Function


    ''' <summary>
    ''' Returns the subset saved under SubSetName, creating it on first use. Creation needs the book
    ''' named BookName to be registered already. When CLS_Book.GetId returns 0 or less, nothing is
    ''' saved and Nothing is returned, so callers must handle that. A new subset allows editing and
    ''' new rows, shows the Excel and preview buttons but not the e-mail button, and points at the
    ''' book by its Id.
    ''' </summary>
    Public Function GetOrCreateDefaultSubset() As CoreFoundation.eBook.EntityObjects.InternalBooks.CLS_SubsetInfo
        Dim defaultSubset As CoreFoundation.eBook.EntityObjects.InternalBooks.CLS_SubsetInfo = Nothing
        Dim subSetBAL As New CoreFoundation.eBook.BusinessLayer.InternalBooks.CLS_SubSet
        Dim subsetInfo As CoreFoundation.eBook.EntityObjects.InternalBooks.CLS_SubsetInfo = subSetBAL.GetSubSetConfiguration(SubSetName)
        If subsetInfo IsNot Nothing Then
            defaultSubset = subsetInfo
        Else
            Dim bookId As Integer = New CoreFoundation.eBOOK.BusinessLayer.CLS_Book().GetId(BookName)
            If bookId > 0 Then
                subsetInfo = New CoreFoundation.eBook.EntityObjects.InternalBooks.CLS_SubsetInfo
                subsetInfo.AllowEdit = True
                subsetInfo.AllowNew = True
                subsetInfo.Code = SubSetName
                subsetInfo.DisplayEmailButton = False
                subsetInfo.DisplayExcelButton = True
                subsetInfo.DisplayPreviewButton = True
                subsetInfo.SourceId = bookId
                subsetInfo.SourceType = CoreFoundation.eBook.EntityObjects.InternalBooks.CLS_SubsetInfo.eSubSetSourceType.Book
                subsetInfo.Title = BookName
                ' The Id that Save returns is kept on the returned object, so callers can use it
                ' without reloading.
                subsetInfo.Id = subSetBAL.Save(subsetInfo)
                defaultSubset = subsetInfo
            End If
        End If
        Return defaultSubset
    End Function


    ''' <summary>
    ''' Lists every profile of the reservation as prefix:UniqueID-CompanyName joined by commas, with
    ''' the prefix chosen by type; unknown types get NI:. A type "4" profile with UniqueID 77 and
    ''' company ACME gives CI:77-ACME. The result is cut to 30 characters. Failures while looping
    ''' return an empty string, but GetProfiles runs before the Try, so its errors propagate.
    ''' </summary>
    Public Function GetProfile(UniqueId As String) As String
        Dim ProfileBAL As New CLS_ProfilesTCBAL
        Dim Profiles As List(Of CLS_ProfilesTCINFO) = ProfileBAL.GetProfiles(UniqueId)
        Dim Formp As String = ""
        Try
            For Each profile As CLS_ProfilesTCINFO In Profiles
                Dim preFix As String = ""
                Select Case profile.Type
                    Case "1"
                        preFix = "CL:"
                    Case "4"
                        preFix = "CI:"
                    Case "5"
                        preFix = "TA:"
                    Case "7"
                        preFix = "WH:"
                    Case "9"
                        preFix = "GP:"
                    Case Else
                        preFix = "NI:"
                End Select
                ' A comma goes in only between entries, decided by whether Formp is still empty.
                Formp &= If(Formp = "", "", ",") & preFix & profile.UniqueID & "-" & profile.CompanyName
            Next
            ' Taking the smaller of the length and 30 keeps short lists whole and never reads past
            ' the end.
            Return Formp.Substring(0, If(Formp.Length > 30, 30, Formp.Length))
        Catch ex As Exception
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Joins each enhancement as Text-AmountAfterTax with ", " and caps the result at 100
    ''' characters: "Spa" at 50 and "Breakfast" at 20 give Spa-50, Breakfast-20. Loop errors return
    ''' "", while errors from fetching the list, which happens before the Try, propagate.
    ''' </summary>
    Public Function GetEnhancements(UniqueId As String) As String
        Dim EnhancementsBAL As New CLS_EnhancementsTCBAL
        Dim Enhancements As List(Of CLS_EnhancementsTCINFO) = EnhancementsBAL.GetEnhancements(UniqueId)
        Dim Observda As String = ""
        Try
            For Each Enhancement As CLS_EnhancementsTCINFO In Enhancements
                Observda &= If(Observda = "", "", ", ") & Enhancement.Text & "-" & Enhancement.AmountAfterTax
            Next
            Return Observda.Substring(0, If(Observda.Length > 100, 100, Observda.Length))
        Catch ex As Exception
            Return ""
        End Try

    End Function
    ''' <summary>
    ''' Sums AmountAfterTax over the enhancements, so 50 and 20 give 70. Any failure in the loop
    ''' returns 0.0 rather than the partial sum. The fetch itself sits outside the Try.
    ''' </summary>
    Public Function GetEnhancementsTotal(UniqueId As String) As Double
        Dim EnhancementsBAL As New CLS_EnhancementsTCBAL
        Dim Enhancements As List(Of CLS_EnhancementsTCINFO) = EnhancementsBAL.GetEnhancements(UniqueId)
        Dim total As Double = 0.0

        Try
            For Each Enhancement As CLS_EnhancementsTCINFO In Enhancements
                total += Enhancement.AmountAfterTax
            Next
            Return total
        Catch ex As Exception
            Return 0.0
        End Try
    End Function
    ''' <summary>
    ''' Passes the new status straight to the instance's data-access object. Errors are printed and
    ''' rethrown with a prefix.
    ''' </summary>
    Public Function SetEstatus(ByVal Id As Integer, ByVal Estatus As Integer) As Integer
        Try
            m_EntityObjectDAL.SetEstatus(Id, Estatus)
        Catch ex As Exception
            Dim strError As String = String.Format("CLS_ReservacionesTCDAL.SetEstatus: {0}", ex.Message)
            Console.WriteLine(strError)
            Throw New Exception(strError)
        End Try
    End Function

#End Region

#Region "Actualizacion Backend"


    ''' <summary>
    ''' Replaces every character listed in Filtro with NewChar, walking Filtro one character at a
    ''' time with 1-based Mid. With the default filter, "PEÑA" becomes "PE?A". Nothing or an empty s
    ''' gives "", so fields like StateProv can be passed without a check. Most callers upper-case
    ''' first, so the filter's lower-case letters matter only for text that is not upper-cased, such
    ''' as comments and StateProv.
    ''' </summary>
    Private Function EliminarEspeciales(s As String,
                                    Optional ByVal Filtro As String = "¡¢£¤¥¦§¨©ª«¬®¯°±²³´µ¶·¸¹º»¼½¾¿ÀÂÃÄÅÆÇÈÊËÌÎÏÐÑÒÔÕÖ×ØÙÛÜÝÞßàâãäåæçèêëìîïðñòôõö÷øùûüýþÿŒœŠšŸƒ†‡•…‰€™",
                                    Optional NewChar As String = "?") As String

        If String.IsNullOrEmpty(s) Then
            Return ""
        Else
            Dim strlen As Integer = Len(Filtro)
            For j As Integer = 1 To strlen
                ' String.Replace substitutes every occurrence at once, so each filter character
                ' takes one pass. A NewChar longer than one character would lengthen the result.
                s = s.Replace(Mid(Filtro, j, 1), NewChar)
            Next

            Return s
        End If

    End Function

    ''' <summary>
    ''' Fetches a single reservation by ResID_Value, the same key Save uses to choose between insert
    ''' and update. Errors are printed and rethrown with a prefixed message.
    ''' </summary>
    Public Function GetEntityObjectByResID(ResID_Value As String) As CLS_ReservacionesTCINFO
        Try
            Return New CLS_ReservacionesTCDAL().GetEntityObjectByResID(ResID_Value)
        Catch ex As Exception
            Dim strError As String = String.Format("CLS_ReservacionesTCBAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(strError)
            Throw New Exception(strError)
        End Try
    End Function

    ''' <summary>
    ''' Computes the same sum as GetEnhancementsTotal and passes its argument to GetEnhancements
    ''' unchanged. CadenaReservaServer1 also feeds GetEnhancementsTotal a ResID_Value.
    ''' </summary>
    Public Function GetEnhancementsTotalByResID(ResID_Value As String) As Double
        Dim EnhancementsBAL As New CLS_EnhancementsTCBAL
        Dim Enhancements As List(Of CLS_EnhancementsTCINFO) = EnhancementsBAL.GetEnhancements(ResID_Value)
        Dim total As Double = 0.0

        Try
            For Each Enhancement As CLS_EnhancementsTCINFO In Enhancements
                total += Enhancement.AmountAfterTax
            Next
            Return total
        Catch ex As Exception
            Return 0.0
        End Try
    End Function


    'Nueva rutina
    Public Function SetReservaBackEnd(ByVal InvTypeCodeInfo As CLS_InvTypeCodeTCINFO, ByVal ProfileF4Info As cls_ProfilesF4TCInfo, ByVal RateplanInfo As CLS_RatePlanTCINFO, ByVal EntityObject As CLS_ReservacionesTCINFO, Registro_Info As FrontCore.EntityObjects.CLS_DB_DATOS_Info) As CLS_DB_DATOS_Info

        ' Copies the reservation into Registro_Info field by field and returns the same object.
        ' Any exception is rethrown with the method name.
        Try
            Dim RatePlanBAL As New eRevMaxCore.BusinessLayer.CLS_RatePlanTCBAL
            With EntityObject
                Dim Estatus As String = ""
                ' Same promotion as in CadenaReservaServer1: Estatus 1 with a positive IdPMS
                ' becomes 2 on the caller's object.
                .Estatus = If(.IdPMS > 0 And .Estatus = 1.0, 2, .Estatus)

                Select Case .Estatus
                    Case 1
                        Estatus = "R"
                    Case 2
                        Estatus = "R"
                    Case 3
                        Estatus = "C"
                End Select

                Dim diasEstancia As Double = DateDiff(DateInterval.Day, DateTime.Parse(.Start), DateTime.Parse(.Endd))
                If diasEstancia = 0 Then diasEstancia = 1
                Dim Tarifa As Double = (If(String.IsNullOrEmpty(.AmountAfterTax), 0.0, Convert.ToDouble(.AmountAfterTax))) / diasEstancia
                If Tarifa = 0 Then
                    Tarifa = (If(String.IsNullOrEmpty(.AmountBeforeTax), 0.0, Convert.ToDouble(.AmountBeforeTax))) / diasEstancia
                    Tarifa *= 1.19
                End If

                Dim formp As String = ""
                ' Only a found F4 profile of type "4" supplies formp. Otherwise cveestda2 falls
                ' back to the rate plan's CveAge.
                If Not IsNothing(ProfileF4Info) AndAlso ProfileF4Info.Id > 0 Then
                    Select Case ProfileF4Info.Type
                        Case "4" 'Compañias 
                            formp = ProfileF4Info.F4
                    End Select
                End If

                ' As in the string version, the VIP- prefix is written back to Comments before
                ' observda4 is derived from it.
                If InStr(.Comments, "Promo Name:MIEMBROS") > 0 Then
                    .Comments = String.Format("VIP-{0}", .Comments)
                End If

                ' The given name is upper-cased and cut to 25 characters, and the surname to 20.
                ' Each is empty when missing.
                Registro_Info.nombr_da = If(String.IsNullOrEmpty(EntityObject.GivenName), "", If(EntityObject.GivenName.Length > 25, EntityObject.GivenName.ToUpper().Substring(0, 25), EntityObject.GivenName.ToUpper()))
                Registro_Info.appat_da = If(String.IsNullOrEmpty(EntityObject.Surname), "", If(EntityObject.Surname.Length > 20, EntityObject.Surname.ToUpper().Substring(0, 20), EntityObject.Surname.ToUpper()))
                ' nombreda is built from the already cut parts. Because the filter swaps
                ' characters one for one, it is at most 20 + 2 + 25 = 47 characters; Doe and Jane
                ' give DOE//JANE.
                Registro_Info.nombreda = String.Format("{0}/{1}/{2}", EliminarEspeciales(Registro_Info.appat_da, "¡¢£¤¥¦§¨©ª«¬®¯°±²³´µ¶·¸¹º»¼½¾¿ÀÂÃÄÅÆÇÈÊËÌÎÏÐÑÒÔÕÖ×ØÙÛÜÝÞßàâãäåæçèêëìîïðñòôõö÷øùûüýþÿŒœŠšŸƒ†‡•…‰€™", "?"), "", EliminarEspeciales(Registro_Info.nombr_da, "¡¢£¤¥¦§¨©ª«¬®¯°±²³´µ¶·¸¹º»¼½¾¿ÀÂÃÄÅÆÇÈÊËÌÎÏÐÑÒÔÕÖ×ØÙÛÜÝÞßàâãäåæçèêëìîïðñòôõö÷øùûüýþÿŒœŠšŸƒ†‡•…‰€™", "?"))
                Registro_Info.statusda = Estatus
                ' numregda is set only for a numeric ResID_Value and otherwise keeps whatever
                ' Registro_Info held. numregstrda always gets the text, or "0" when it is empty.
                If IsNumeric(.ResID_Value) Then
                    Registro_Info.numregda = If(String.IsNullOrEmpty(.ResID_Value), 0, Convert.ToDecimal(.ResID_Value))
                End If
                Registro_Info.numregstrda = If(String.IsNullOrEmpty(.ResID_Value), "0", .ResID_Value)
                Registro_Info.ciudadda = If(String.IsNullOrEmpty(.CityName), "", EliminarEspeciales(.CityName.ToUpper, "¡¢£¤¥¦§¨©ª«¬®¯°±²³´µ¶·¸¹º»¼½¾¿ÀÂÃÄÅÆÇÈÊËÌÎÏÐÑÒÔÕÖ×ØÙÛÜÝÞßàâãäåæçèêëìîïðñòôõö÷øùûüýþÿŒœŠšŸƒ†‡•…‰€™", "?"))
                ' A positive numresda already on Registro_Info is kept. Otherwise it becomes 0 for
                ' status 1 and IdPMS for other statuses.
                Registro_Info.numresda = If(Registro_Info.numresda > 0, Registro_Info.numresda, If(.Estatus = 1, "0", .IdPMS.ToString))
                ' Dates are copied with their hyphens, unlike the string version, which strips
                ' them. Today's dates below are also written as yyyy-MM-dd.
                Registro_Info.fhaentda = If(String.IsNullOrEmpty(.Start), "", .Start)
                Registro_Info.fhasalda = If(String.IsNullOrEmpty(.Endd), "", .Endd)
                Registro_Info.numhabda = 0
                Registro_Info.observda2 = String.Format("#Res TC:{0}", .ResID_Value)
                Registro_Info.dirda = If(String.IsNullOrEmpty(.AddressLine), "", EliminarEspeciales(If(.AddressLine.Length > 100, .AddressLine.Substring(0, 100).ToUpper(), .AddressLine.ToUpper), "¡¢£¤¥¦§¨©ª«¬®¯°±²³´µ¶·¸¹º»¼½¾¿ÀÂÃÄÅÆÇÈÊËÌÎÏÐÑÒÔÕÖ×ØÙÛÜÝÞßàâãäåæçèêëìîïðñòôõö÷øùûüýþÿŒœŠšŸƒ†‡•…‰€™", "?"))
                Registro_Info.telda = String.Format("Market Code: {0} Rate Plan: {1} Room Type: {2} Source Of Buisnes: {3} ", .MarketCode, .RatePlanCode, .RoomTypeCode, .SourceOfBusiness)
                Registro_Info.paisda = If(String.IsNullOrEmpty(.CountryName), "", EliminarEspeciales(.CountryName.ToUpper, "¡¢£¤¥¦§¨©ª«¬®¯°±²³´µ¶·¸¹º»¼½¾¿ÀÂÃÄÅÆÇÈÊËÌÎÏÐÑÒÔÕÖ×ØÙÛÜÝÞßàâãäåæçèêëìîïðñòôõö÷øùûüýþÿŒœŠšŸƒ†‡•…‰€™", "?"))
                Registro_Info.nomciada = String.Empty
                Registro_Info.tarifada = Tarifa
                ' An empty NumberOfUnits becomes 0. Non-numeric text throws and is rethrown with
                ' the method name.
                Registro_Info.numcuada = CDec(If(String.IsNullOrEmpty(.NumberOfUnits), "0", .NumberOfUnits))
                Registro_Info.fharesda = String.Format("{0}-{1}-{2}", Now.Year.ToString("0000"), Now.Month.ToString("00"), Now.Day.ToString("00"))
                Registro_Info.fechresda = String.Format("{0}-{1}-{2}", Now.Year.ToString("0000"), Now.Month.ToString("00"), Now.Day.ToString("00"))
                Registro_Info.paseda = "LORVAVEX"
                ' InvTypeCodeInfo and RateplanInfo are used without null checks, so the caller
                ' must pass found records.
                Registro_Info.cveestda1 = String.Format("A{0}", InvTypeCodeInfo.ClaveFront)
                Registro_Info.cveestda2 = String.Format("B{0}", If(String.IsNullOrEmpty(formp), RateplanInfo.CveAge, formp))
                Registro_Info.cveestda3 = String.Format("C{0}", String.Empty)
                ' cveestda4 is the fixed value D1.4 for every reservation. The source-of-business
                ' mapping from CadenaReservaServer1 does not apply here.
                Registro_Info.cveestda4 = "D1.4"
                Registro_Info.cveestda5 = String.Format("E{0}", String.Empty)
                Registro_Info.cveestda6 = String.Format("F{0}", RateplanInfo.CveCia)
                Registro_Info.cveestda7 = String.Format("G{0}", String.Empty)
                Registro_Info.cveestda8 = String.Format("H{0}", String.Empty)
                ' Only hotel code 707 gets the room type's Clave after the letter I. Every other
                ' hotel gets just I.
                If EntityObject.HotelCode = 707 Then
                    Registro_Info.cveestda9 = String.Format("I{0}", InvTypeCodeInfo.Clave)
                Else
                    Registro_Info.cveestda9 = String.Format("I{0}", String.Empty)
                End If
                Registro_Info.creditoda = "N"
                ' Count is converted without an empty check, so an empty or non-numeric Count
                ' throws and the error is rethrown. Count2 and MembershipID fall back to 0 when
                ' empty.
                Registro_Info.numperda = CDec(.Count)
                Registro_Info.numninda = If(String.IsNullOrEmpty(.Count2), 0, CDec(.Count2))
                Registro_Info.fharegda = String.Format("{0}-{1}-{2}", Now.Year.ToString("0000"), Now.Month.ToString("00"), Now.Day.ToString("00"))
                Registro_Info.email_da = .Email
                Registro_Info.iniresda = "LORVAVEX"
                Registro_Info.origenda = .SourceOfBusiness
                Registro_Info.tiptarda = "F"
                ' garantiada is N only for the exact GuaranteeCode "None". Any other value,
                ' including empty, gives S.
                Registro_Info.garantiada = If(.GuaranteeCode = "None", "N", "S")
                Registro_Info.horamovda = String.Format("{0}:{1}", Now.Hour.ToString("00"), Now.Minute.ToString("00"))
                ' An empty MembershipID becomes 0. Any other text must convert to Decimal, or the
                ' method throws.
                Registro_Info.numvipda = If(String.IsNullOrEmpty(.MembershipID), 0, CDec(.MembershipID)) 'Nro de membresia

                Dim observda4 As String = .Comments
                ' Unlike the string version, Comments is checked first, so Nothing leaves
                ' observda4 empty instead of throwing.
                If Not String.IsNullOrEmpty(.Comments) Then
                    If .Comments.IndexOf("Expedia Virtual Card") >= 0 Then
                        observda4 = String.Format("Expedia Virtual Card {0}", .Comments.Replace("Expedia Virtual Card", ""))
                    ElseIf .Comments.IndexOf("Virtual credit card") >= 0 Then
                        observda4 = String.Format("Virtual credit card {0}", .Comments.Replace("Virtual credit card", ""))
                    End If
                End If


                Registro_Info.observda4 = If(String.IsNullOrEmpty(observda4), "", EliminarEspeciales(If(observda4.Length > 100, observda4.Substring(0, 100), observda4), "¡¢£¤¥¦§¨©ª«¬®¯°±²³´µ¶·¸¹º»¼½¾¿ÀÂÃÄÅÆÇÈÊËÌÎÏÐÑÒÔÕÖ×ØÙÛÜÝÞßàâãäåæçèêëìîïðñòôõö÷øùûüýþÿŒœŠšŸƒ†‡•…‰€™", "?"))
                Registro_Info.observda5 = If(String.IsNullOrEmpty(.SpecialRq), "", EliminarEspeciales(If(.SpecialRq.Length > 100, .SpecialRq.Substring(0, 100), .SpecialRq), "¡¢£¤¥¦§¨©ª«¬®¯°±²³´µ¶·¸¹º»¼½¾¿ÀÂÃÄÅÆÇÈÊËÌÎÏÐÑÒÔÕÖ×ØÙÛÜÝÞßàâãäåæçèêëìîïðñòôõö÷øùûüýþÿŒœŠšŸƒ†‡•…‰€™", "?"))
                Registro_Info.codposda = .PostalCode
                ' No check is needed here, since EliminarEspeciales returns "" for Nothing.
                Registro_Info.estadoda = EliminarEspeciales(.StateProv, "¡¢£¤¥¦§¨©ª«¬®¯°±²³´µ¶·¸¹º»¼½¾¿ÀÂÃÄÅÆÇÈÊËÌÎÏÐÑÒÔÕÖ×ØÙÛÜÝÞßàâãäåæçèêëìîïðñòôõö÷øùûüýþÿŒœŠšŸƒ†‡•…‰€™", "?")
                Registro_Info.tpocam1da = If(.CurrencyCode = "USD", "1", "0")
                Registro_Info.telefoda = .PhoneNumber
                'Tarjeta de credito
                If Not String.IsNullOrEmpty(.CardNumber) AndAlso .CardNumber.Trim <> "" Then
                    If .CardNumber.Trim.Length = 16 Then
                        Registro_Info.tarj_num = String.Format("{0:####-####-####-####}", Long.Parse(.CardNumber))
                    ElseIf .CardNumber.Trim.Length = 15 Then
                        Registro_Info.tarj_num = String.Format("{0:####-####-####-###}", Long.Parse(.CardNumber))
                    End If
                    ' The expiry is read as its first two and next two characters, so ABCD becomes
                    ' AB/CD. A value shorter than four characters throws.
                    Registro_Info.tarj_fha = String.Format("{0}/{1}", .CardExpireDate.Substring(0, 2), .CardExpireDate.Substring(2, 2))
                    Registro_Info.tarj_cod = String.Format("{0}", .CardCode)

                End If
                Registro_Info.horaresda = ""

            End With
            ' Registro_Info is the caller's own object, filled in place and handed back.
            Return Registro_Info
        Catch ex As Exception
            Throw New Exception(String.Format("CLS_ReservacionesTCBAL.SetReservaBackEnd: {0}", ex.Message))
        End Try

    End Function


#End Region

End Class
End Namespace
