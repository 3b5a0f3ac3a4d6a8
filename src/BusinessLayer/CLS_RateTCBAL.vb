' Defines a rate book in the book framework. It describes the book's header fields and its header
' and detail tables, reads and saves rate records through a data-layer class, and sets up the
' book's subset, integrator, fill-in tabs, lookup helps and an update trigger. The constructor
' first fills the process-wide configuration and service user when they are missing, and every
' later call relies on those globals. GetBookStructure takes its field list from
' GetTemplateFieldCollection, and GetOrCreateDefaultIntegrador calls GetOrCreateDefaultSubset to
' link the two. The subset and integrator setup look the book up by BookName and return Nothing
' unless a book with that name already has an Id above zero.
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.PROCNASA.CLASSES
Imports LORVAVEX.PROCNASA.BUSINESSLAYER

Namespace BusinessLayer
    ''' <summary>
    ''' Business-layer entry point for the rate book. It combines template definition, record access
    ''' through CLS_RateTCDAL, and one-time provisioning routines that search first and create only
    ''' when nothing is found.
    ''' </summary>
    Public Class CLS_RateTCBAL
        ''' <summary>
        ''' Key used for GetId and GetBook lookups, and also written as the book name, template
        ''' description, subset title and trigger target. Changing it separates this class from any
        ''' book already registered under the old name.
        ''' </summary>
        Public Const BookName As String = "Rate"
        ''' <summary>
        ''' Code used both to look up and to create the book's subset, so a subset saved under this
        ''' code is found again on later calls.
        ''' </summary>
        Public Const SubSetName As String = "SubSet-Rate"
        ''' <summary>
        ''' Shared data-layer instance used only by Save. The read methods create a new
        ''' CLS_RateTCDAL on each call instead.
        ''' </summary>
        Private m_EntityObjectDAL As New DataLayer.CLS_RateTCDAL
        '
        Public Const m_DefaultIntegradorCode As String = "eIntegradorRate"
        Public Const m_DefaultScheduleCode As String = "eAgendaCRM"
        '
        Public Const TemplateVersion As String = "4.4.2.2"

        ''' <summary>
        ''' Makes sure the global configuration and the global service user exist before any other
        ''' member runs. Both are shared process-wide, so the first instance created sets them for
        ''' all later code.
        ''' </summary>
        Public Sub New()
            ' OrElse stops Trim from running on a Nothing config. A config whose system connection
            ' string is blank or whitespace is rebuilt as well.
            If PROCNASA.GLOBAL.CONFIG Is Nothing OrElse PROCNASA.GLOBAL.CONFIG.SystemConnectionString.Trim = "" Then
                PROCNASA.GLOBAL.CONFIG = New PROCNASA.BusinessLayer.CLS_Config99("Lorvavex", "C:\inetpub\wwwroot\TravelSoap\erevmax\bin")
                With PROCNASA.GLOBAL.CONFIG
                    ' Read is called before the copies below, which map the config's Estuder, Pass
                    ' and System connection strings onto the CONN_STRING_SIST, CONN_STRING_PASS
                    ' and CONN_STRING_BOOK fields.
                    .Read()
                    .CONN_STRING_SIST = .EstuderConnectionString
                    .CONN_STRING_PASS = .PassConnectionString
                    .CONN_STRING_BOOK = .SystemConnectionString
                    .CLAVE_SISTEMA = "Interfase_eRevMax"
                End With
            End If
            ' The user is loaded only when none is set or its login is blank. If ExistUsuario_
            ' returns False for the settings credentials, gUsuario stays as it was, which can be
            ' Nothing.
            If PROCNASA.GLOBAL.gUsuario Is Nothing OrElse PROCNASA.GLOBAL.gUsuario.Login.Trim = "" Then
                If PROCNASA.Classes.CLS_USUARIO.ExistUsuario_(My.Settings.ServiceLogin, My.Settings.ServicePassword) Then
                    PROCNASA.GLOBAL.gUsuario = PROCNASA.Classes.CLS_USUARIO.GetUsuaurioByLogin_(My.Settings.ServiceLogin)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Builds the ordered list of header fields for the rate template. Every field is in
        ''' section E, is 112 wide, has a length of 500 and has ActualizaChecka set. Only the two
        ''' key fields are hidden. The order of the Add calls is the order of the collection.
        ''' </summary>
        Public Function GetTemplateFieldCollection() As CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection
            Dim TemplateFields As New CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection
            Dim newTemplateField As New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            ' CoordY holds the running Coord_Y and CoordYInc the row step of 20, and TabIndex grows by 5
            ' per field. For example, RatePlanCode lands at Y=25 with tab 5, and InvTypeCode at
            ' Y=45 with tab 10.
            Dim CoordY As Double = 5
            Dim CoordYInc As Double = 20
            Dim DefaultTabIndex As Double = 0
            Dim addTabIndex As Double = 5
            '---------------------------------------------------------
            'Campos de Encabezado
            '---------------------------------------------------------
            CoordY += CoordYInc
            ' RatePlanCode is the only field marked as BaseField and the only read-only one. With
            ' InvTypeCode it forms the mandatory hidden key pair of type CLAVE.
            DefaultTabIndex += addTabIndex
            newTemplateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            newTemplateField.BaseField = 1
            newTemplateField.Coord_X = 5
            newTemplateField.Coord_Y = CoordY
            newTemplateField.Description = "RateList"
            newTemplateField.FieldName = "RatePlanCode"
            newTemplateField.FieldType = "CLAVE"
            newTemplateField.isMandatory = True
            newTemplateField.TabIndex = DefaultTabIndex
            newTemplateField.Width = 112
            newTemplateField.Hide = True
            newTemplateField.Length = 500
            newTemplateField.Read_Only = True
            newTemplateField.DefaultValue = ""
            newTemplateField.SectionType = "E"
            newTemplateField.ActualizaChecka = True
            TemplateFields.Add(newTemplateField)
            '
            CoordY += CoordYInc
            DefaultTabIndex += addTabIndex
            newTemplateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            newTemplateField.Coord_X = 5
            newTemplateField.Coord_Y = CoordY
            newTemplateField.Description = "InvTypeCode"
            newTemplateField.FieldName = "InvTypeCode"
            newTemplateField.FieldType = "CLAVE"
            newTemplateField.isMandatory = True
            newTemplateField.TabIndex = DefaultTabIndex
            newTemplateField.Width = 112
            newTemplateField.Hide = True
            newTemplateField.Length = 500
            newTemplateField.Read_Only = False
            newTemplateField.DefaultValue = ""
            newTemplateField.SectionType = "E"
            newTemplateField.ActualizaChecka = True
            TemplateFields.Add(newTemplateField)
            '
            CoordY = 5
            ' CoordY was reset to 5 just above, so the visible fields restart at the top. Start is
            ' at Y=5, Endd at Y=25 and the weekday row at Y=45, the same Y values as the two
            ' hidden key fields above.
            DefaultTabIndex += addTabIndex
            newTemplateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            newTemplateField.Coord_X = 5
            newTemplateField.Coord_Y = CoordY
            newTemplateField.Description = "Start"
            newTemplateField.FieldName = "Start"
            ' Start and Endd are both mandatory FECHA fields. They and RatePlanCode, InvTypeCode,
            ' CurrencyCode and RateTimeUnit are the only mandatory fields in this list.
            newTemplateField.FieldType = "FECHA"
            newTemplateField.isMandatory = True
            newTemplateField.TabIndex = DefaultTabIndex
            newTemplateField.Width = 112
            newTemplateField.Hide = False
            newTemplateField.Length = 500
            newTemplateField.Read_Only = False
            newTemplateField.DefaultValue = ""
            newTemplateField.SectionType = "E"
            newTemplateField.ActualizaChecka = True
            TemplateFields.Add(newTemplateField)
            '
            CoordY += CoordYInc
            DefaultTabIndex += addTabIndex
            newTemplateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            newTemplateField.Coord_X = 5
            newTemplateField.Coord_Y = CoordY
            newTemplateField.Description = "Endd"
            newTemplateField.FieldName = "Endd"
            newTemplateField.FieldType = "FECHA"
            newTemplateField.isMandatory = True
            newTemplateField.TabIndex = DefaultTabIndex
            newTemplateField.Width = 112
            newTemplateField.Hide = False
            newTemplateField.Length = 500
            newTemplateField.Read_Only = False
            newTemplateField.DefaultValue = ""
            newTemplateField.SectionType = "E"
            newTemplateField.ActualizaChecka = True
            TemplateFields.Add(newTemplateField)
            '
            CoordY += CoordYInc
            DefaultTabIndex += addTabIndex
            ' The seven weekday checkboxes share one row at Y=45, and CoordY is not advanced between
            ' them. Coord_X steps down by 170, from Sun at 1025 to Mon at 5, so they are added
            ' right to left.
            newTemplateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            newTemplateField.Coord_X = 1025
            newTemplateField.Coord_Y = CoordY
            newTemplateField.Description = "Sun"
            newTemplateField.FieldName = "Sun"
            newTemplateField.FieldType = "SINO"
            newTemplateField.isMandatory = False
            newTemplateField.TabIndex = DefaultTabIndex
            newTemplateField.Width = 112
            newTemplateField.Hide = False
            newTemplateField.Length = 500
            newTemplateField.Read_Only = False
            newTemplateField.DefaultValue = ""
            newTemplateField.SectionType = "E"
            newTemplateField.ActualizaChecka = True
            TemplateFields.Add(newTemplateField)
            '
            DefaultTabIndex += addTabIndex
            newTemplateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            newTemplateField.Coord_X = 855
            newTemplateField.Coord_Y = CoordY
            newTemplateField.Description = "Sat"
            newTemplateField.FieldName = "Sat"
            newTemplateField.FieldType = "SINO"
            newTemplateField.isMandatory = False
            newTemplateField.TabIndex = DefaultTabIndex
            newTemplateField.Width = 112
            newTemplateField.Hide = False
            newTemplateField.Length = 500
            newTemplateField.Read_Only = False
            newTemplateField.DefaultValue = ""
            newTemplateField.SectionType = "E"
            newTemplateField.ActualizaChecka = True
            newTemplateField.ActualizaChecka = True
            TemplateFields.Add(newTemplateField)
            '
            DefaultTabIndex += addTabIndex
            newTemplateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            newTemplateField.Coord_X = 685
            newTemplateField.Coord_Y = CoordY
            newTemplateField.Description = "Fri"
            newTemplateField.FieldName = "Fri"
            newTemplateField.FieldType = "SINO"
            newTemplateField.isMandatory = False
            ' Fri through Mon get fixed TabIndex values, 45 down to 25, instead of the counter.
            ' The counter still grows by 5 for each of them and reaches 55 at Mon, so CurrencyCode
            ' below gets tab 60.
            newTemplateField.TabIndex = 45
            newTemplateField.Width = 112
            newTemplateField.Hide = False
            newTemplateField.Length = 500
            newTemplateField.Read_Only = False
            newTemplateField.DefaultValue = ""
            newTemplateField.SectionType = "E"
            newTemplateField.ActualizaChecka = True
            TemplateFields.Add(newTemplateField)
            '
            DefaultTabIndex += addTabIndex
            newTemplateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            newTemplateField.Coord_X = 515
            newTemplateField.Coord_Y = CoordY
            newTemplateField.Description = "Thur"
            newTemplateField.FieldName = "Thur"
            newTemplateField.FieldType = "SINO"
            newTemplateField.isMandatory = False
            newTemplateField.TabIndex = 40
            newTemplateField.Width = 112
            newTemplateField.Hide = False
            newTemplateField.Length = 500
            newTemplateField.Read_Only = False
            newTemplateField.DefaultValue = ""
            newTemplateField.SectionType = "E"
            newTemplateField.ActualizaChecka = True
            TemplateFields.Add(newTemplateField)
            '
            DefaultTabIndex += addTabIndex
            newTemplateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            newTemplateField.Coord_X = 345
            newTemplateField.Coord_Y = CoordY
            newTemplateField.Description = "Weds"
            newTemplateField.FieldName = "Weds"
            newTemplateField.FieldType = "SINO"
            newTemplateField.isMandatory = False
            newTemplateField.TabIndex = 35
            newTemplateField.Width = 112
            newTemplateField.Hide = False
            newTemplateField.Length = 500
            newTemplateField.Read_Only = False
            newTemplateField.DefaultValue = ""
            newTemplateField.SectionType = "E"
            newTemplateField.ActualizaChecka = True
            TemplateFields.Add(newTemplateField)
            '
            DefaultTabIndex += addTabIndex
            newTemplateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            newTemplateField.Coord_X = 175
            newTemplateField.Coord_Y = CoordY
            newTemplateField.Description = "Tue"
            newTemplateField.FieldName = "Tue"
            newTemplateField.FieldType = "SINO"
            newTemplateField.isMandatory = False
            newTemplateField.TabIndex = 30
            newTemplateField.Width = 112
            newTemplateField.Hide = False
            newTemplateField.Length = 500
            newTemplateField.Read_Only = False
            newTemplateField.DefaultValue = ""
            newTemplateField.SectionType = "E"
            newTemplateField.ActualizaChecka = True
            TemplateFields.Add(newTemplateField)
            '
            DefaultTabIndex += addTabIndex
            newTemplateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            newTemplateField.Coord_X = 5
            newTemplateField.Coord_Y = CoordY
            newTemplateField.Description = "Mon"
            newTemplateField.FieldName = "Mon"
            newTemplateField.FieldType = "SINO"
            newTemplateField.isMandatory = False
            newTemplateField.TabIndex = 25
            newTemplateField.Width = 112
            newTemplateField.Hide = False
            newTemplateField.Length = 500
            newTemplateField.Read_Only = False
            newTemplateField.DefaultValue = ""
            newTemplateField.SectionType = "E"
            newTemplateField.ActualizaChecka = True
            TemplateFields.Add(newTemplateField)
            '
            CoordY += CoordYInc
            DefaultTabIndex += addTabIndex
            newTemplateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            newTemplateField.Coord_X = 5
            newTemplateField.Coord_Y = CoordY
            newTemplateField.Description = "CurrencyCode"
            newTemplateField.FieldName = "CurrencyCode"
            newTemplateField.FieldType = "CLAVE"
            newTemplateField.isMandatory = True
            newTemplateField.TabIndex = DefaultTabIndex
            newTemplateField.Width = 112
            newTemplateField.Hide = False
            newTemplateField.Length = 500
            newTemplateField.Read_Only = False
            newTemplateField.DefaultValue = ""
            newTemplateField.SectionType = "E"
            newTemplateField.ActualizaChecka = True
            TemplateFields.Add(newTemplateField)
            '
            CoordY += CoordYInc
            DefaultTabIndex += addTabIndex
            newTemplateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            newTemplateField.Coord_X = 5
            newTemplateField.Coord_Y = CoordY
            newTemplateField.Description = "RateTimeUnit"
            newTemplateField.FieldName = "RateTimeUnit"
            newTemplateField.FieldType = "TEXTO"
            newTemplateField.isMandatory = True
            newTemplateField.TabIndex = DefaultTabIndex
            newTemplateField.Width = 112
            newTemplateField.Hide = False
            newTemplateField.Length = 500
            newTemplateField.Read_Only = False
            newTemplateField.DefaultValue = ""
            newTemplateField.SectionType = "E"
            newTemplateField.ActualizaChecka = True
            ' This later assignment replaces the blank DefaultValue set above, so RateTimeUnit
            ' ends with a default of Day.
            newTemplateField.DefaultValue = "Day"
            TemplateFields.Add(newTemplateField)
            '
            CoordY += CoordYInc
            DefaultTabIndex += addTabIndex
            newTemplateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            newTemplateField.Coord_X = 5
            newTemplateField.Coord_Y = CoordY
            newTemplateField.Description = "UnitMultiplier"
            newTemplateField.FieldName = "UnitMultiplier"
            newTemplateField.FieldType = "TEXTO"
            newTemplateField.isMandatory = False
            newTemplateField.TabIndex = DefaultTabIndex
            newTemplateField.Width = 112
            newTemplateField.Hide = False
            newTemplateField.Length = 500
            newTemplateField.Read_Only = False
            newTemplateField.DefaultValue = ""
            newTemplateField.SectionType = "E"
            newTemplateField.ActualizaChecka = True
            ' Same pattern as above: UnitMultiplier ends with a default of 1 and is not mandatory.
            newTemplateField.DefaultValue = "1"
            TemplateFields.Add(newTemplateField)
            '
            CoordY += CoordYInc
            DefaultTabIndex += addTabIndex
            newTemplateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            newTemplateField.Coord_X = 5
            newTemplateField.Coord_Y = CoordY
            newTemplateField.Description = "Tarifa1P"
            newTemplateField.FieldName = "Tarifa1P"
            ' The four NUMERO fields Tarifa1P, Tarifa2P, Extra and Child sit at Y 125 to 185 with
            ' tabs 75 to 90. Each one's letter default is overwritten two lines later, so each
            ' ends with a default of 0.
            newTemplateField.FieldType = "NUMERO"
            newTemplateField.isMandatory = False
            newTemplateField.TabIndex = DefaultTabIndex
            newTemplateField.Width = 112
            newTemplateField.Hide = False
            newTemplateField.Length = 500
            newTemplateField.Read_Only = False
            newTemplateField.DefaultValue = "A"
            newTemplateField.SectionType = "E"
            newTemplateField.ActualizaChecka = True
            newTemplateField.DefaultValue = "0"
            TemplateFields.Add(newTemplateField)
            '
            CoordY += CoordYInc
            DefaultTabIndex += addTabIndex
            newTemplateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            newTemplateField.Coord_X = 5
            newTemplateField.Coord_Y = CoordY
            newTemplateField.Description = "Tarifa2P"
            newTemplateField.FieldName = "Tarifa2P"
            newTemplateField.FieldType = "NUMERO"
            newTemplateField.isMandatory = False
            newTemplateField.TabIndex = DefaultTabIndex
            newTemplateField.Width = 112
            newTemplateField.Hide = False
            newTemplateField.Length = 500
            newTemplateField.Read_Only = False
            newTemplateField.DefaultValue = "B"
            newTemplateField.SectionType = "E"
            newTemplateField.ActualizaChecka = True
            newTemplateField.DefaultValue = "0"
            TemplateFields.Add(newTemplateField)
            '
            CoordY += CoordYInc
            DefaultTabIndex += addTabIndex
            newTemplateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            newTemplateField.Coord_X = 5
            newTemplateField.Coord_Y = CoordY
            newTemplateField.Description = "Extra"
            newTemplateField.FieldName = "Extra"
            newTemplateField.FieldType = "NUMERO"
            newTemplateField.isMandatory = False
            newTemplateField.TabIndex = DefaultTabIndex
            newTemplateField.Width = 112
            newTemplateField.Hide = False
            newTemplateField.Length = 500
            newTemplateField.Read_Only = False
            newTemplateField.DefaultValue = "C"
            newTemplateField.SectionType = "E"
            newTemplateField.ActualizaChecka = True
            newTemplateField.DefaultValue = "0"
            TemplateFields.Add(newTemplateField)
            '
            CoordY += CoordYInc
            DefaultTabIndex += addTabIndex
            newTemplateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            newTemplateField.Coord_X = 5
            newTemplateField.Coord_Y = CoordY
            newTemplateField.Description = "Child"
            newTemplateField.FieldName = "Child"
            newTemplateField.FieldType = "NUMERO"
            newTemplateField.isMandatory = False
            newTemplateField.TabIndex = DefaultTabIndex
            newTemplateField.Width = 112
            newTemplateField.Hide = False
            newTemplateField.Length = 500
            newTemplateField.Read_Only = False
            newTemplateField.DefaultValue = "D"
            newTemplateField.SectionType = "E"
            newTemplateField.ActualizaChecka = True
            newTemplateField.DefaultValue = "0"
            TemplateFields.Add(newTemplateField)
            '
            CoordY += CoordYInc
            DefaultTabIndex += addTabIndex
            newTemplateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            newTemplateField.Coord_X = 5
            newTemplateField.Coord_Y = CoordY
            newTemplateField.Description = "Remove"
            newTemplateField.FieldName = "Remove"
            ' Remove and Delta are the last two SINO flags. Their names match the filter
            ' parameters of the three-argument GetRates and the name of the trigger that
            ' SetTriggers registers.
            newTemplateField.FieldType = "SINO"
            newTemplateField.isMandatory = False
            newTemplateField.TabIndex = DefaultTabIndex
            newTemplateField.Width = 112
            newTemplateField.Hide = False
            newTemplateField.Length = 500
            newTemplateField.Read_Only = False
            newTemplateField.DefaultValue = ""
            newTemplateField.SectionType = "E"
            newTemplateField.ActualizaChecka = True
            TemplateFields.Add(newTemplateField)
            '
            CoordY += CoordYInc
            DefaultTabIndex += addTabIndex
            newTemplateField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            newTemplateField.Coord_X = 5
            newTemplateField.Coord_Y = CoordY
            newTemplateField.Description = "Delta"
            newTemplateField.FieldName = "Delta"
            newTemplateField.FieldType = "SINO"
            newTemplateField.isMandatory = False
            newTemplateField.TabIndex = DefaultTabIndex
            newTemplateField.Width = 112
            newTemplateField.Hide = False
            newTemplateField.Length = 500
            newTemplateField.Read_Only = False
            newTemplateField.DefaultValue = ""
            newTemplateField.SectionType = "E"
            newTemplateField.ActualizaChecka = True
            TemplateFields.Add(newTemplateField)
            '
            Return TemplateFields
        End Function
        ''' <summary>
        ''' Assembles the book's registration data. BookInfo holds the name, the header and detail
        ''' tables and the owning module, and the template holds the field list and TemplateVersion.
        ''' Both go to CLS_BookStructure together with AssemblyName and a description.
        ''' </summary>
        Public Function GetBookStructure(AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
            Dim bStru As CoreFoundation.eBOOK.BusinessLayer.CLS_BookStructure = Nothing
            Try
                Dim BookInfo As New eBOOK.EntityObjects.CLS_BookInfo
                BookInfo.Description = BookName
                ' Header and detail table names for the book; GetRates and the data layer work on
                ' records of this book.
                BookInfo.HeaderTableName = "RateENC"
                BookInfo.DetailTableName = "RateDET"
                BookInfo.Name = BookName
                BookInfo.IsForModule = True
                BookInfo.ModuleName = AssemblyName
                Dim BookTemplate As New CoreFoundation.eBOOK.BusinessLayer.CLS_Template
                BookTemplate.Description = BookName
                BookTemplate.Fields = GetTemplateFieldCollection()
                BookTemplate.Version = TemplateVersion
                bStru = New CoreFoundation.eBOOK.BusinessLayer.CLS_BookStructure(AssemblyName, BookInfo, "Book para el registro de Rates", BookTemplate)
            Catch ex As Exception
                ' Any failure is rethrown with the method name added to the message, and the
                ' original exception is kept as the inner exception. So bStru is never returned as
                ' Nothing because of an error.
                Throw New Exception(String.Format("CLS_RateTCBAL.GetBookStructure: {0}", ex.Message), ex)
            End Try
            Return bStru
        End Function
        ''' <summary>
        ''' Loads one rate record by Id through a new data-layer instance. Whatever GetEntityObject
        ''' returns for an unknown Id is passed through as it is.
        ''' </summary>
        Public Function GetEntityObject(Id As Integer) As EntityObjects.CLS_RateTCINFO
            Try
                Dim ObjectDAL As New DataLayer.CLS_RateTCDAL()
                Return ObjectDAL.GetEntityObject(Id)
            Catch ex As Exception
                Dim msgErr As String = String.Format("CLS_RateTCBAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(msgErr)
                ' The message is written to the console and rethrown as a new Exception that
                ' carries only the text. The original exception is not attached as an inner
                ' exception.
                Throw New Exception(msgErr)
            End Try
        End Function
        ''' <summary>
        ''' Returns every rate the data layer finds for the given plan code. Errors follow the same
        ''' console-and-rethrow pattern as GetEntityObject.
        ''' </summary>
        Public Function GetRates(RatePlanCode As String) As List(Of EntityObjects.CLS_RateTCINFO)
            Try
                Dim _CLS_RateTCDAL As New DataLayer.CLS_RateTCDAL()
                Return _CLS_RateTCDAL.GetRates(RatePlanCode)
            Catch ex As Exception
                Dim msgErr As String = String.Format("CLS_RateTCBAL.GetRates: {0}", ex.Message)
                Console.WriteLine(msgErr)
                Throw New Exception(msgErr)
            End Try
        End Function
        ''' <summary>
        ''' Overload that also passes the Remove and Delta flags to the data layer, matching the two
        ''' SINO fields at the end of the template.
        ''' </summary>
        Public Function GetRates(RatePlanCode As String, Remove As Boolean, Delta As Boolean) As List(Of EntityObjects.CLS_RateTCINFO)
            Try
                Dim _CLS_RateTCDAL As New DataLayer.CLS_RateTCDAL()
                Return _CLS_RateTCDAL.GetRates(RatePlanCode, Remove, Delta)
            Catch ex As Exception
                Dim msgErr As String = String.Format("CLS_RateTCBAL.GetRates: {0}", ex.Message)
                Console.WriteLine(msgErr)
                Throw New Exception(msgErr)
            End Try
        End Function
        ''' <summary>
        ''' Inserts when EntityObject.Id is 0 and updates otherwise, and returns the record's Id.
        ''' For example, Id 0 returns the value produced by Insert, while Id 42 calls Update and
        ''' returns 42.
        ''' </summary>
        Public Function Save(ByVal EntityObject As EntityObjects.CLS_RateTCINFO) As Integer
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
                    End With
                Else
                    ' This exception is raised inside the Try, so the Catch below catches it and
                    ' rethrows it with the prefix and a console line.
                    Throw New Exception("No recibí el parámetro correcto para guardar los datos.")
                End If
            Catch ex As Exception
                Dim msgErr As String = String.Format("CLS_RateTCDAL.Save: {0}", ex.Message)
                Console.WriteLine(msgErr)
                Throw New Exception(msgErr)
            End Try
            Return Id
        End Function
        ''' <summary>
        ''' Crea el sub conjunto asociado al libro de Rates
        ''' </summary>
        Public Function GetOrCreateDefaultSubset() As eBOOK.EntityObjects.InternalBooks.CLS_SubsetInfo
            Dim _SubSetInfo As eBook.EntityObjects.InternalBooks.CLS_SubsetInfo = Nothing
            Dim m_SubSet As New eBook.BusinessLayer.InternalBooks.CLS_SubSet
            ' An existing subset configuration under SubSetName is returned as it is, with no
            ' check or update of its settings.
            Dim _SsInfo As eBook.EntityObjects.InternalBooks.CLS_SubsetInfo = m_SubSet.GetSubSetConfiguration(SubSetName)
            If Not _SsInfo Is Nothing Then
                _SubSetInfo = _SsInfo
            Else
                Dim m_Book As New eBOOK.BusinessLayer.CLS_Book
                ' Without a registered book, nothing is created and the method returns Nothing.
                ' Callers such as GetOrCreateDefaultIntegrador only reach this after checking the
                ' book themselves.
                Dim BookId As Integer = m_Book.GetId(BookName)
                If BookId > 0 Then 'ya existe el libro, continuamos.
                    _SsInfo = New eBOOK.EntityObjects.InternalBooks.CLS_SubsetInfo
                    With _SsInfo
                        .AllowEdit = True
                        .AllowNew = True
                        .AllowEditOnGrid = True
                        .Code = SubSetName
                        .DisplayEmailButton = False
                        .DisplayExcelButton = True
                        .DisplayPreviewButton = True
                        .SourceId = BookId
                        .SourceType = eBOOK.EntityObjects.InternalBooks.CLS_SubsetInfo.eSubSetSourceType.Book
                        .Title = BookName
                        ' Save returns the new Id, which is stored on the same object before it is
                        ' returned, so callers can use .Id and .Title right away.
                        .Id = m_SubSet.Save(_SsInfo)
                    End With
                    _SubSetInfo = _SsInfo
                End If
            End If
            Return _SubSetInfo
        End Function
        ''' <summary>
        ''' Returns the default integrator, or creates it when it is missing and the rate book
        ''' exists. On creation it also links the book's subset and adds fill-in tabs for the
        ''' RateBase and RateAdic books when those books exist. Returns Nothing if the rate book has
        ''' no Id.
        ''' </summary>
        Public Function GetOrCreateDefaultIntegrador() As eBOOK.EntityObjects.InternalBooks.CLS_IntegradorConfigInfo
            Dim m_IntegradorConfigInfo As eBook.EntityObjects.InternalBooks.CLS_IntegradorConfigInfo = Nothing
            Dim m_Integrador As New eBook.BusinessLayer.InternalBooks.CLS_IntegradorConfigBAL
            Dim ChkIntegrador As eBook.EntityObjects.InternalBooks.CLS_IntegradorConfigInfo = m_Integrador.GetEntityObject(m_DefaultIntegradorCode)
            ' A record found with Id 0 counts as missing; it is kept and reused at the line that
            ' assigns a new object only when ChkIntegrador is Nothing.
            If Not ChkIntegrador Is Nothing AndAlso ChkIntegrador.Id > 0 Then
                m_IntegradorConfigInfo = ChkIntegrador
            Else
                Dim m_Book As New eBOOK.BusinessLayer.CLS_Book
                Dim RateBookId As Integer = m_Book.GetId(BookName)
                If RateBookId > 0 Then
                    ' The default schedule comes from the framework's default Client book, and its
                    ' Id becomes the integrator's ScheduleId.
                    Dim ScheduleInfo As eBOOK.EntityObjects.InternalBooks.CLS_ScheduleConfigInfo = New eBOOK.BusinessLayer.DefaultBooks.Client().GetOrCreateDefaultSchedule()
                    If ChkIntegrador Is Nothing Then ChkIntegrador = New eBook.EntityObjects.InternalBooks.CLS_IntegradorConfigInfo
                    With ChkIntegrador
                        .BookId = RateBookId
                        .Clave = m_DefaultIntegradorCode
                        .Descripcion = "Integrador default del sistema para ver los RatePlan."
                        .Nombre = "Integrador RatePlan"
                        .ScheduleId = ScheduleInfo.Id
                        .UsarAgenda = True
                        ' The Id from Save is written back before it is used below as IntegradorId
                        ' and IdConfiguracion, so this save has to come before the subset link and
                        ' the tabs.
                        .Id = m_Integrador.Save(ChkIntegrador)
                    End With
                    'Integrador -> Visibilidad de Libros
                    Dim m_SubSet As eBOOK.EntityObjects.InternalBooks.CLS_SubsetInfo = GetOrCreateDefaultSubset()
                    ' The subset is created here if needed, since the rate book is already known
                    ' to exist, and is then linked to the new integrator by Id and title.
                    Dim m_SubConjuntosIntegradorBAL As New eBook.BusinessLayer.InternalBooks.CLS_SubConjuntosIntegradorBAL
                    Dim m_SubConjuntos As New eBOOK.EntityObjects.InternalBooks.CLS_SubConjuntosIntegradorInfo With {
                                .IntegradorId = ChkIntegrador.Id,
                                .SubconjuntoId = m_SubSet.Id,
                                .SubconjuntoName = m_SubSet.Title
                            }
                    m_SubConjuntosIntegradorBAL.Save(m_SubConjuntos)
                    'Integrador -> Pestañas de Llenado
                    Dim RateBaseId As Integer = m_Book.GetId("RateBase")
                    ' The tab is added only when the RateBase book exists and FindBy returns no
                    ' tab for this book and integrator, so running this again adds no second tab.
                    If RateBaseId > 0 Then 'Existe el libro de RateBase, configuramos su Pestaña de llenado.
                        Dim m_Tabs As New eBOOK.BusinessLayer.InternalBooks.CLS_IntegradorPestanasBAL
                        Dim m_TabsInfoFind As New eBOOK.EntityObjects.InternalBooks.CLS_IntegradorPestanasInfo With {
                            .BookId = RateBaseId,
                            .IdConfiguracion = ChkIntegrador.Id
                            }
                        Dim checkResult As List(Of eBOOK.EntityObjects.InternalBooks.CLS_IntegradorPestanasInfo) = m_Tabs.FindBy(m_TabsInfoFind)
                        If checkResult Is Nothing OrElse checkResult.Count <= 0 Then
                            ' The search object is reused as the record to save, and the rest of
                            ' its fields are filled in. RelationFieldName RateId makes the tab a
                            ' detail of the rate record.
                            With m_TabsInfoFind
                                .BookId = RateBaseId
                                .IdConfiguracion = ChkIntegrador.Id
                                .OrderIndex = 1
                                .PageDescription = "Pestaña de creación de RateBase."
                                .PageName = "RateBase"
                                .RelationFieldName = "RateId"
                                .RelationType = eBOOK.EntityObjects.InternalBooks.CLS_IntegradorPestanasInfo.eRelationType.Detail
                                m_Tabs.Save(m_TabsInfoFind)
                            End With
                        End If
                    End If
                    ' Same setup as RateBase, with OrderIndex 2 so this tab comes after the
                    ' RateBase tab.
                    Dim RateAdicId As Integer = m_Book.GetId("RateAdic")
                    If RateAdicId > 0 Then 'Existe el libro de RateAdic, configuramos su Pestaña de llenado.
                        Dim m_Tabs As New eBOOK.BusinessLayer.InternalBooks.CLS_IntegradorPestanasBAL
                        Dim m_TabsInfoFind As New eBOOK.EntityObjects.InternalBooks.CLS_IntegradorPestanasInfo With {
                            .BookId = RateAdicId,
                            .IdConfiguracion = ChkIntegrador.Id
                            }
                        Dim checkResult As List(Of eBOOK.EntityObjects.InternalBooks.CLS_IntegradorPestanasInfo) = m_Tabs.FindBy(m_TabsInfoFind)
                        If checkResult Is Nothing OrElse checkResult.Count <= 0 Then
                            With m_TabsInfoFind
                                .BookId = RateAdicId
                                .IdConfiguracion = ChkIntegrador.Id
                                .OrderIndex = 2
                                .PageDescription = "Pestaña de creación de RateAdic."
                                .PageName = "RateAdic"
                                .RelationFieldName = "RateId"
                                .RelationType = eBOOK.EntityObjects.InternalBooks.CLS_IntegradorPestanasInfo.eRelationType.Detail
                                m_Tabs.Save(m_TabsInfoFind)
                            End With
                        End If
                    End If
                    ' Set only on the creation path; when the rate book is missing, the method
                    ' returns Nothing.
                    m_IntegradorConfigInfo = ChkIntegrador
                End If
            End If
            Return m_IntegradorConfigInfo
        End Function
        ''' <summary>
        ''' Attaches lookup helps to three header fields: RatePlanCode, InvTypeCode and
        ''' CurrencyCode. For each field it finds the stored template field by name, section E and
        ''' the book's TemplateId, sets HelpId from the matching BAL class and saves it. A field
        ''' that is not found is skipped.
        ''' </summary>
        Public Sub SetHelpDefault()
            ' This call sits outside the Try. If _book comes back Nothing, the failure occurs
            ' later, inside the Try, when TemplateId is read.
            Dim _book As eBOOK.EntityObjects.CLS_BookInfo = New eBOOK.BusinessLayer.CLS_Book().GetBook(BookName)
            Try
                '---------------------------------------------------------
                'Campos de Encabezado
                '---------------------------------------------------------
                Dim clsRateList As New CLS_RateListTCBAL
                ' Only this search also filters on ActualizaChecka = True; the two searches below
                ' match on name, section and template alone.
                Dim TemplateFieldCollection As CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection = eBOOK.BusinessLayer.CLS_Template_Fields.FindBy(New eBOOK.BusinessLayer.CLS_Template_Fields With {.FieldName = "RatePlanCode", .SectionType = "E", .ActualizaChecka = True, .TemplateId = _book.TemplateId})
                If Not TemplateFieldCollection Is Nothing AndAlso TemplateFieldCollection.Count > 0 Then
                    ' Only the first match is updated, even when FindBy returns several fields.
                    Dim _CLS_Template_Fields As eBook.BusinessLayer.CLS_Template_Fields = TemplateFieldCollection(0)
                    _CLS_Template_Fields.HelpId = clsRateList.GetHelpId
                    _CLS_Template_Fields.Save()
                End If
                '
                Dim clsInvTypeCode As New CLS_InvTypeCodeTCBAL
                Dim invTemplateFieldCollection As CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection = eBOOK.BusinessLayer.CLS_Template_Fields.FindBy(New eBOOK.BusinessLayer.CLS_Template_Fields With {.FieldName = "InvTypeCode", .SectionType = "E", .TemplateId = _book.TemplateId})
                If Not invTemplateFieldCollection Is Nothing AndAlso invTemplateFieldCollection.Count > 0 Then
                    Dim _CLS_Template_Fields As eBook.BusinessLayer.CLS_Template_Fields = invTemplateFieldCollection(0)
                    _CLS_Template_Fields.HelpId = clsInvTypeCode.GetHelpId
                    _CLS_Template_Fields.Save()
                End If
                '
                Dim clsCurrencyCodeTC As New CLS_CurrencyCodeTCBAL
                Dim clsTemplateFieldCollection As CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection = eBOOK.BusinessLayer.CLS_Template_Fields.FindBy(New eBOOK.BusinessLayer.CLS_Template_Fields With {.FieldName = "CurrencyCode", .SectionType = "E", .TemplateId = _book.TemplateId})
                If Not clsTemplateFieldCollection Is Nothing AndAlso clsTemplateFieldCollection.Count > 0 Then
                    Dim _CLS_Template_Fields As eBook.BusinessLayer.CLS_Template_Fields = clsTemplateFieldCollection(0)
                    _CLS_Template_Fields.HelpId = clsCurrencyCodeTC.GetHelpId
                    _CLS_Template_Fields.Save()
                End If
            Catch ex As Exception
                ' Throw ex rethrows the same exception object, and in .NET this restarts its stack
                ' trace at this line.
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' Registers an update trigger named Delta on the rate book and then creates or refreshes
        ''' it in the database. Running it again updates the same trigger record, because the Id is
        ''' looked up by code first.
        ''' </summary>
        Public Sub SetTriggers()
            Try
                Dim m_Book As New eBOOK.BusinessLayer.CLS_Book
                Dim BookId As Integer = m_Book.GetId(BookName)
                Dim m_Trigger As New eBOOK.BusinessLayer.InternalBooks.CLS_TriggersSQL_BAL
                Dim m_TriggerSQL_Info As New eBOOK.EntityObjects.InternalBooks.CLS_TriggersSQL_Info
                Dim m_Parameters As New eBOOK.BusinessLayer.InternalBooks.CLS_ProgramParametersBAL
                With m_TriggerSQL_Info
                    .Name = "Delta"
                    .Code = String.Format("Trigger_{0}", .Name)
                    Try
                        ' The code is Trigger_Delta. If the lookup throws, for example because no
                        ' trigger exists yet, Id falls back to 0 and Save creates a new one.
                        .Id = m_Trigger.GetEntityObjectsByCode(.Code).Id
                    Catch ex As Exception
                        .Id = 0
                    End Try
                    .Description = "Actualiza Campo delta cada que se modifique el registro"
                    ' The trigger body is the TriggerDeltaUpdate text from the project resources.
                    .TriggerScript = My.Resources.TriggerDeltaUpdate
                    .BookNameTrigger = BookName
                    ' These flags make the trigger fire on update only, not on insert or delete.
                    .IsTriggerInserted = 0
                    .IsTriggerUpdated = 1
                    .IsTriggerDeleted = 0
                End With
                Dim TriggerId As Integer = m_Trigger.Save(m_TriggerSQL_Info)
                ' The saved trigger is reloaded by its Id before UpdateSQLBDD_Trigger runs, so the
                ' database receives the stored version. A result of 0 or less skips the database
                ' step.
                If TriggerId > 0 Then
                    m_TriggerSQL_Info = m_Trigger.GetEntityObjects(TriggerId)
                    m_Trigger.UpdateSQLBDD_Trigger(m_TriggerSQL_Info)
                End If
            Catch ex As Exception
                Throw ex
            End Try

        End Sub

    End Class
End Namespace
