' Registers an inventory book with the eBook framework and turns inventory requests into one SOAP
' inventory message posted to the endpoint in settings. GetBookStructure bundles the book metadata
' with the field template from GetTemplateFieldCollection. GetOrCreateDefaultSubset and
' SetHelpDefault look that book up by BookName, so it must already exist. The constructors fill
' the process-wide PROCNASA.GLOBAL configuration and service user when they are missing.
' ResponseInterfase and ResponseInterfaseBackEnd read occupancy per date and compute a room count
' per row from the request's Estatus and Count4. They then post the message and save the request
' with Estatus 0 unless FrontMinetra is set.
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore.DataLayer
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore.EntityObjects
Namespace BusinessLayer
    ''' <summary>
    ''' Its own state is only the DAL instance and FrontMinetra; the configuration and user it
    ''' relies on live in PROCNASA.GLOBAL and are shared by every instance in the process.
    ''' </summary>
    Public Class CLS_InventarioTCBAL
#Region "Declaraciones"

        ''' <summary>
        ''' Serves as book name and description, and is the key GetOrCreateDefaultSubset and
        ''' SetHelpDefault use to find the stored book, so a new value no longer finds a book stored
        ''' under the old one.
        ''' </summary>
        Public Const BookName As String = "Inventario"
        ''' <summary>
        ''' GetOrCreateDefaultSubset searches by this code before creating, so a changed value
        ''' creates a second subset instead of reusing the existing one.
        ''' </summary>
        Public Const SubSetName As String = "SubSet-Inventario"
#End Region
#Region "Atributos"
        ''' <summary>
        ''' Used only by Save; the read methods build their own CLS_InventarioTCDAL on each call.
        ''' </summary>
        Private m_EntityObjectDAL As CLS_InventarioTCDAL = New CLS_InventarioTCDAL()
#End Region

#Region "Metodos"
        ''' <summary>
        ''' When True, both Response methods leave the request record unsaved and the value is
        ''' copied to the occupancy reader; ResponseInterfaseBackEnd also switches to the back-end
        ''' occupancy query.
        ''' </summary>
        Public Property FrontMinetra As Boolean
        ''' <summary>
        ''' Stamped on the template that GetBookStructure builds.
        ''' </summary>
        Public Const TemplateVersion As String = "4.4.1.4"
#End Region
#Region "Constructor"
        ''' <summary>
        ''' Constructor del objeto.
        ''' </summary>
        Public Sub New()

            ' Configuration is built only when none exists or its system connection string is
            ' blank, so the first instance in the process sets it and later ones reuse it.
            If PROCNASA.GLOBAL.CONFIG Is Nothing OrElse PROCNASA.GLOBAL.CONFIG.SystemConnectionString.Trim() = "" Then
                PROCNASA.GLOBAL.CONFIG = New LORVAVEX.PROCNASA.BusinessLayer.CLS_Config99("Lorvavex")

                Dim CFG As PROCNASA.BusinessLayer.CLS_Config99 = PROCNASA.GLOBAL.CONFIG
                CFG.Read()
                ' These copies must follow Read, which fills the properties they take their values
                ' from.
                CFG.CONN_STRING_SIST = CFG.EstuderConnectionString
                CFG.CONN_STRING_PASS = CFG.PassConnectionString
                CFG.CONN_STRING_BOOK = CFG.SystemConnectionString
                CFG.CLAVE_SISTEMA = "Interfase_eRevMax"
            End If

            ' The global service user is set only when missing or blank, and only if ExistUsuario_
            ' accepts the login and password from My.Settings; otherwise gUsuario keeps its
            ' previous value, possibly Nothing.
            If PROCNASA.GLOBAL.gUsuario Is Nothing OrElse PROCNASA.GLOBAL.gUsuario.Login.Trim() = "" Then
                If PROCNASA.Classes.CLS_USUARIO.ExistUsuario_(My.Settings.ServiceLogin, My.Settings.ServicePassword) Then
                    PROCNASA.GLOBAL.gUsuario = PROCNASA.Classes.CLS_USUARIO.GetUsuaurioByLogin_(My.Settings.ServiceLogin)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Same steps as the parameterless constructor, but the configuration is created with the
        ''' given path; the path has no effect when a usable configuration already exists.
        ''' </summary>
        Public Sub New(_PathLorvavexSys As String)

            If PROCNASA.GLOBAL.CONFIG Is Nothing OrElse PROCNASA.GLOBAL.CONFIG.SystemConnectionString.Trim() = "" Then

                PROCNASA.GLOBAL.CONFIG = New LORVAVEX.PROCNASA.BusinessLayer.CLS_Config99("Lorvavex", _PathLorvavexSys)
                Dim CFG As PROCNASA.BusinessLayer.CLS_Config99 = PROCNASA.GLOBAL.CONFIG
                CFG.Read()
                CFG.CONN_STRING_SIST = CFG.EstuderConnectionString
                CFG.CONN_STRING_PASS = CFG.PassConnectionString
                CFG.CONN_STRING_BOOK = CFG.SystemConnectionString
                CFG.CLAVE_SISTEMA = "Interfase_eRevMax"
            End If

            If PROCNASA.GLOBAL.gUsuario Is Nothing OrElse PROCNASA.GLOBAL.gUsuario.Login.Trim() = "" Then
                If PROCNASA.Classes.CLS_USUARIO.ExistUsuario_(My.Settings.ServiceLogin, My.Settings.ServicePassword) Then
                    PROCNASA.GLOBAL.gUsuario = PROCNASA.Classes.CLS_USUARIO.GetUsuaurioByLogin_(My.Settings.ServiceLogin)
                End If
            End If

        End Sub


        ''' <summary>
        ''' Builds the eleven header fields (SectionType E) of the template in display order,
        ''' stacked in one column at X 5. CoordY and IndiceTab grow before each field, so the first
        ''' sits at Y 25 with tab 5 and the eleventh at Y 225 with tab 55. Inserting a field in the
        ''' middle shifts every later one by 20 and 5.
        ''' </summary>
        Public Function GetTemplateFieldCollection() As CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection
            Dim Result As New CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection()

            Dim oField As New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields()
            Dim CoordY As Double = 5
            Dim CoordYDelta As Double = 20
            Dim IndiceTab As Double = 0
            Dim IndiceTabDelta As Double = 5

            CoordY += CoordYDelta
            IndiceTab += IndiceTabDelta
            oField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields()
            ' BaseField is set to 1 only on HotelCode and UniqueID; the other fields keep whatever
            ' a new object starts with.
            oField.BaseField = 1

            oField.Coord_X = 5
            oField.Coord_Y = CoordY
            oField.Description = "HotelCode"
            oField.FieldName = "HotelCode"
            oField.FieldType = "TEXTO"
            oField.isMandatory = False
            oField.TabIndex = IndiceTab
            oField.Width = 112
            oField.Hide = False
            oField.Length = 500
            oField.Read_Only = False
            oField.DefaultValue = ""

            oField.SectionType = "E"
            oField.ActualizaChecka = True
            Result.Add(oField)

            CoordY += CoordYDelta
            IndiceTab += IndiceTabDelta
            oField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields()
            oField.BaseField = 1

            oField.Coord_X = 5
            oField.Coord_Y = CoordY
            oField.Description = "UniqueID"
            oField.FieldName = "UniqueID"
            oField.FieldType = "TEXTO"
            oField.isMandatory = False
            oField.TabIndex = IndiceTab
            oField.Width = 112
            oField.Hide = False
            oField.Length = 500
            oField.Read_Only = False
            oField.DefaultValue = ""

            oField.SectionType = "E"
            oField.ActualizaChecka = True
            Result.Add(oField)

            CoordY += CoordYDelta
            IndiceTab += IndiceTabDelta
            oField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields()

            oField.Coord_X = 5
            oField.Coord_Y = CoordY
            oField.Description = "MessageId"
            oField.FieldName = "MessageId"
            oField.FieldType = "TEXTO"
            oField.isMandatory = False
            oField.TabIndex = IndiceTab
            oField.Width = 112
            oField.Hide = False
            oField.Length = 500
            oField.Read_Only = False
            oField.DefaultValue = ""

            oField.SectionType = "E"
            oField.ActualizaChecka = True
            Result.Add(oField)

            CoordY += CoordYDelta
            IndiceTab += IndiceTabDelta
            oField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields()

            oField.Coord_X = 5
            oField.Coord_Y = CoordY
            oField.Description = "Version"
            oField.FieldName = "Version"
            oField.FieldType = "TEXTO"
            oField.isMandatory = False
            oField.TabIndex = IndiceTab
            oField.Width = 112
            oField.Hide = False
            oField.Length = 500
            oField.Read_Only = False
            oField.DefaultValue = ""

            oField.SectionType = "E"
            oField.ActualizaChecka = True
            Result.Add(oField)

            CoordY += CoordYDelta
            IndiceTab += IndiceTabDelta
            oField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields()

            oField.Coord_X = 5
            oField.Coord_Y = CoordY
            oField.Description = "Target"
            oField.FieldName = "Target"
            oField.FieldType = "TEXTO"
            oField.isMandatory = False
            oField.TabIndex = IndiceTab
            oField.Width = 112
            oField.Hide = False
            oField.Length = 500
            oField.Read_Only = False
            oField.DefaultValue = ""

            oField.SectionType = "E"
            oField.ActualizaChecka = True
            Result.Add(oField)

            CoordY += CoordYDelta
            IndiceTab += IndiceTabDelta
            oField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields()

            oField.Coord_X = 5
            oField.Coord_Y = CoordY
            oField.Description = "Start"
            oField.FieldName = "Start"
            oField.FieldType = "TEXTO"
            oField.isMandatory = False
            oField.TabIndex = IndiceTab
            oField.Width = 112
            oField.Hide = False
            oField.Length = 500
            oField.Read_Only = False
            oField.DefaultValue = ""

            oField.SectionType = "E"
            oField.ActualizaChecka = True
            Result.Add(oField)

            CoordY += CoordYDelta
            IndiceTab += IndiceTabDelta
            oField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields()

            oField.Coord_X = 5
            oField.Coord_Y = CoordY
            oField.Description = "Endd"
            oField.FieldName = "Endd"
            oField.FieldType = "TEXTO"
            oField.isMandatory = False
            oField.TabIndex = IndiceTab
            oField.Width = 112
            oField.Hide = False
            oField.Length = 500
            oField.Read_Only = False
            oField.DefaultValue = ""

            oField.SectionType = "E"
            oField.ActualizaChecka = True
            Result.Add(oField)

            CoordY += CoordYDelta
            IndiceTab += IndiceTabDelta
            oField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields()

            oField.Coord_X = 5
            oField.Coord_Y = CoordY
            oField.Description = "InvTypeCode"
            oField.FieldName = "InvTypeCode"
            oField.FieldType = "TEXTO"
            oField.isMandatory = False
            oField.TabIndex = IndiceTab
            oField.Width = 112
            oField.Hide = False
            oField.Length = 500
            oField.Read_Only = False
            oField.DefaultValue = ""

            oField.SectionType = "E"
            oField.ActualizaChecka = True
            Result.Add(oField)

            CoordY += CoordYDelta
            IndiceTab += IndiceTabDelta
            oField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields()

            oField.Coord_X = 5
            oField.Coord_Y = CoordY
            oField.Description = "Count4"
            oField.FieldName = "Count4"
            oField.FieldType = "TEXTO"
            oField.isMandatory = False
            oField.TabIndex = IndiceTab
            oField.Width = 112
            oField.Hide = False
            oField.Length = 500
            oField.Read_Only = False
            oField.DefaultValue = ""

            oField.SectionType = "E"
            oField.ActualizaChecka = True
            Result.Add(oField)

            CoordY += CoordYDelta
            IndiceTab += IndiceTabDelta
            oField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields()

            ' Estatus and MultiId are the only NUMERO fields, with Length 50 and the letters A and
            ' B; the other nine are 500-character text.
            oField.Coord_X = 5
            oField.Coord_Y = CoordY
            oField.Description = "Estatus"
            oField.FieldName = "Estatus"
            oField.FieldType = "NUMERO"
            oField.isMandatory = False
            oField.TabIndex = IndiceTab
            oField.Width = 112
            oField.Hide = False
            oField.Length = 50
            oField.Read_Only = False
            oField.DefaultValue = ""

            oField.SectionType = "E"
            oField.ActualizaChecka = True
            oField.Letter = "A"
            Result.Add(oField)

            'Cantidad de inventario por dia que se va a actulizar
            CoordY += CoordYDelta
            IndiceTab += IndiceTabDelta
            oField = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields()

            oField.Coord_X = 5
            oField.Coord_Y = CoordY
            oField.Description = "MultiId"
            oField.FieldName = "MultiId"
            oField.FieldType = "NUMERO"
            oField.isMandatory = False
            oField.TabIndex = IndiceTab
            oField.Width = 112
            oField.Hide = False
            oField.Length = 50
            oField.Read_Only = False
            oField.DefaultValue = ""

            oField.SectionType = "E"
            oField.ActualizaChecka = True
            oField.Letter = "B"
            Result.Add(oField)

            Return Result
        End Function
        ''' <summary>
        ''' Joins the book metadata (header and detail table names, owning module) with the field
        ''' template into one structure. Any failure is rethrown with the method name prefixed and
        ''' the original kept as inner exception.
        ''' </summary>
        Public Function GetBookStructure(AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
            Dim Result As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure = Nothing
            Try


                Dim oBookInfo As New CoreFoundation.eBook.EntityObjects.CLS_BookInfo()
                oBookInfo.Description = BookName
                oBookInfo.HeaderTableName = "InventarioENC"
                oBookInfo.DetailTableName = "InventarioDET"
                oBookInfo.Name = BookName
                oBookInfo.IsForModule = True
                ' AssemblyName is both the module name here and the first argument of the
                ' structure, tying the book to the calling module.
                oBookInfo.ModuleName = AssemblyName

                Dim oTemplate As New CoreFoundation.eBook.BusinessLayer.CLS_Template()
                oTemplate.Description = BookName
                oTemplate.Fields = GetTemplateFieldCollection()
                oTemplate.Version = TemplateVersion

                Result = New CoreFoundation.eBook.BusinessLayer.CLS_BookStructure(AssemblyName,
                                                                           oBookInfo,
                                                                           "Book para el registro de inventario",
                                                                           oTemplate)
            Catch ex As Exception
                Throw New Exception($"CLS_InventarioTCBAL.GetBookStructure: {ex.Message}", ex)
            End Try

            Return Result
        End Function
        ''' <summary>
        ''' The read methods share one pattern: a fresh DAL per call, and on error the message is
        ''' printed to the console and rethrown as a new Exception that carries the text only,
        ''' without the original as inner exception.
        ''' </summary>
        Public Function GetEntityObject(Id As Integer) As CLS_InventarioTCINFO
            Try
                Dim objDAL As New CLS_InventarioTCDAL
                Return objDAL.GetEntityObject(Id)

            Catch ex As Exception
                Dim msg As String = $"CLS_InventarioTCBAL.GetEntityObject: {ex.Message}"
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function
        ''' <summary>
        ''' Id is a String here, unlike GetEntityObject, and is passed to the DAL's GetLastEntity
        ''' unchanged.
        ''' </summary>
        Public Function GetLastEntity(Id As String) As CLS_InventarioTCINFO
            Try
                Dim objDAL As New CLS_InventarioTCDAL
                Return objDAL.GetLastEntity(Id)

            Catch ex As Exception
                Dim msg As String = $"CLS_InventarioTCBAL.GetLastEntity: {ex.Message}"
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function
        ''' <summary>
        ''' Passes the hotel code straight to the DAL and returns its list unchanged.
        ''' </summary>
        Public Function GetInventarioPendiente(HotelCode As String) As List(Of CLS_InventarioTCINFO)
            Try
                Dim objDAL As New CLS_InventarioTCDAL
                Return objDAL.GetInventarioPendiente(HotelCode)

            Catch ex As Exception
                Dim msg As String = $"CLS_InventarioTCBAL.GetInventarioPendiente: {ex.Message}"
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Looks requests up by MultiId through the DAL's GetMultiInv, with the same error handling
        ''' as the other read methods.
        ''' </summary>
        Public Function GetMultiInventarioPendiente(MultiId As Double) As List(Of CLS_InventarioTCINFO)
            Try
                Dim objDAL As New CLS_InventarioTCDAL
                Return objDAL.GetMultiInv(MultiId)

            Catch ex As Exception
                Dim msg As String = $"CLS_InventarioTCBAL.GetInventarioPendiente: {ex.Message}"
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Posts one inventory message for a request: header placeholders first, then one Inventory
        ''' fragment per occupancy row, then a single POST. Returns the endpoint's reply, or an
        ''' empty string both when there are no occupancy rows and when anything fails, so callers
        ''' can't tell those two apart by the return value.
        ''' </summary>
        Public Function ResponseInterfase(obj As CLS_InventarioTCINFO, ServiceWindows As Boolean) As String
            ' ServicePointManager is process-wide, so this sets TLS 1.2 for every later connection
            ' in the process, not only this request.
            System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
            ' Created before the Try, so an invalid HTNGEndpoint setting throws to the caller
            ' instead of becoming an empty result.
            Dim request As System.Net.WebRequest = System.Net.WebRequest.Create(My.Settings.HTNGEndpoint)

            Dim oHotelBAL As New CLS_HotelTCBAL
            Dim oHotelInfo As New CLS_HotelTCInfo
            Dim Cadena As String
            Dim MessageID As Integer


            Try
                oHotelInfo.HotelCode = obj.HotelCode
                ' The hotel record supplies the credentials for the header and DefaultRoom for the
                ' fallback below.
                oHotelInfo = oHotelBAL.GetEntityObject(oHotelInfo)

                Dim _msgId As New CLS_MsgIdTCBAL
                ' This id, saved with Origen InvH, fills both MessageID and EchoToken. The header
                ' must be filled before the loop, since MessageID is reused there for each row's
                ' id.
                MessageID = _msgId.Save(New CLS_MsgIdTCINFO With {.Id = 0, .Origen = "InvH"})


                Cadena = String.Empty
                Cadena = My.Resources.Pmsconnect_HTNG2011B_Inventory
                Cadena = Cadena.Replace("@MessageID", MessageID)
                ' Text from the records is escaped, so markup characters such as & or < stay data.
                Cadena = Cadena.Replace("@Username", Security.SecurityElement.Escape(oHotelInfo.UserName))
                Cadena = Cadena.Replace("@Password", Security.SecurityElement.Escape(oHotelInfo.Password))
                Cadena = Cadena.Replace("@HotelCode", Security.SecurityElement.Escape(obj.HotelCode))
                Cadena = Cadena.Replace("@EchoToken", MessageID)
                ' This is local time with no zone offset, in the form yyyy-MM-ddTHH:mm:ss, from one
                ' reading of the clock.
                Dim Stamp As Date = Now
                Cadena = Cadena.Replace("@TimeStamp",
                                           $"{Stamp.Year.ToString("0000")}-{Stamp.Month.ToString("00")}-{Stamp.Day.ToString("00")}" &
                                           $"T{Stamp.Hour.ToString("00")}:{Stamp.Minute.ToString("00")}:{Stamp.Second.ToString("00")}")
                Cadena = Cadena.Replace("@Target", "Production")
                Cadena = Cadena.Replace("@Version", "1.001")

                Dim Inventory As String = String.Empty

                'Actualizamos lo valores del tipo codigo inventario
                Dim oInvtBAL As New CLS_InvTypeCodeTCBAL
                ' An inventory type code unknown for the hotel is replaced by the hotel's
                ' DefaultRoom on obj itself, so the later Save stores the substituted code.
                If Not oInvtBAL.InvTypeCodeExists(obj.HotelCode, obj.InvTypeCode) Then
                    obj.InvTypeCode = oHotelInfo.DefaultRoom
                End If

                Dim ocupBAL As New CLS_dbOcupTCBAL
                ocupBAL.FrontMinetra = Me.FrontMinetra
                Dim oList As List(Of CLS_dbOcupTCINFO) = ocupBAL.GetOcupacionByGpoHab(obj.HotelCode, obj.InvTypeCode, obj.Start, obj.Endd, ServiceWindows)
                ' With no occupancy rows, nothing is posted and "" is returned. The request is
                ' still marked with Estatus 0 unless FrontMinetra is set.
                If oList.Count > 0 Then
                    Dim cont As Integer = 0
                    ' Each row stands for one date; its Fecha becomes both Start and End of its
                    ' fragment, so a range of N days yields N fragments.
                    For Each oOcupInfo As CLS_dbOcupTCINFO In oList
                        cont += 1

                        Dim _msgId1 As New CLS_MsgIdTCBAL
                        ' Each day gets its own id, saved with Origen InvB, which becomes the
                        ' fragment's UniqueID.
                        MessageID = _msgId1.Save(New CLS_MsgIdTCINFO With {.Id = 0, .Origen = "InvB"})

                        Dim CadenaDet As String = String.Empty
                        CadenaDet = My.Resources.Inventory
                        CadenaDet = CadenaDet.Replace("@UniqueID", MessageID)
                        CadenaDet = CadenaDet.Replace("@Start", oOcupInfo.Fecha.ToString("yyyy-MM-dd"))
                        CadenaDet = CadenaDet.Replace("@End", oOcupInfo.Fecha.ToString("yyyy-MM-dd"))
                        CadenaDet = CadenaDet.Replace("@InvTypeCod", Security.SecurityElement.Escape(obj.InvTypeCode.Trim))

                        Dim CantiHabVta As Integer = 0

                        ' Case 1 uses the case 3 formula when MultiId is positive and cont is a
                        ' multiple of it, otherwise Disp minus Bloq; with MultiId 3, rows 3, 6 and
                        ' 9 take the formula. Case 2 adds Count4 to Ocup, e.g. 12 + 5 = 17. Case 3
                        ' subtracts Count4 percent of Disp from TotHab: TotHab 100, Disp 40,
                        ' Count4 25 gives 100 - 10 = 90. Case 4 sends Count4 as is. Any other
                        ' Estatus sends 0.
                        Select Case obj.Estatus
                            Case 1 'debido a que la cantidad de hab en venta lo debemos obtener, restamos las habita disponible menos las habita bloqueadas
                                If obj.MultiId > 0 And cont Mod obj.MultiId = 0 Then
                                    CantiHabVta = oOcupInfo.TotHab - (oOcupInfo.Disp * (CDbl(obj.Count4) / 100))
                                Else
                                    CantiHabVta = oOcupInfo.Disp - oOcupInfo.Bloq
                                End If

                            Case 2 'Se envia las habitaciones que se van a vender y solo cuando las habitaciones van de manera automatica y CAPACIDAD
                                CantiHabVta = oOcupInfo.Ocup + obj.Count4
                            Case 3
                                CantiHabVta = oOcupInfo.TotHab - (oOcupInfo.Disp * (CDbl(obj.Count4) / 100))
                            Case 4
                                CantiHabVta = obj.Count4

                        End Select
                        ' A negative count is sent as 0: Disp 3 and Bloq 5 would give -2.
                        If CantiHabVta < 0 Then
                            CantiHabVta = 0
                        End If
                        CadenaDet = CadenaDet.Replace("@Count4", CantiHabVta.ToString)

                        Inventory += CadenaDet
                    Next
                Else
                    SetNewMensaje("No se Proceso inventario", ServiceWindows)

                    If Not Me.FrontMinetra Then
                        obj.Estatus = 0
                        Me.Save(obj)
                    End If

                    Return ""
                End If

                ' All fragments go into the single @Inventory slot, so one POST carries every
                ' date.
                Cadena = Cadena.Replace("@Inventory", Inventory)

                ' The body is UTF-8, as its header says. ContentLength must be the byte count.
                Dim byteArray As Byte() = System.Text.Encoding.UTF8.GetBytes(Cadena)
                ' SaveXML receives exactly the bytes posted below.
                SaveXML("inv", byteArray)

                request.Method = "POST"
                request.ContentLength = byteArray.Length
                request.ContentType = "text/xml; charset=UTF-8"
                ' The 15000 ms limit covers the wait for the request stream and for the response.
                request.Timeout = 15000
                request.Headers.Add("SOAPAction", "URI-of-action")

                Using dataStream As IO.Stream = request.GetRequestStream()
                    dataStream.Write(byteArray, 0, byteArray.Length)
                End Using

                ' GetResponse throws on an error status code, which lands in the Catch, returns an
                ' empty string and leaves the record pending.
                Using response As Net.HttpWebResponse = CType(request.GetResponse(), Net.HttpWebResponse)
                    Dim reader As New IO.StreamReader(response.GetResponseStream())
                    Dim responseFromServer As String = reader.ReadToEnd()
                    reader.Close()
                    ' The request is saved with Estatus 0 once the channel has answered, so a failed
                    ' post leaves it pending. Calls flagged FrontMinetra leave the record untouched.
                    If Not Me.FrontMinetra Then
                        obj.Estatus = 0
                        Me.Save(obj)
                    End If
                    SetNewMensaje(responseFromServer, ServiceWindows)
                    Return responseFromServer
                End Using

            Catch ex As Exception
                ' Any exception, from the hotel lookup through the HTTP exchange to the Save after
                ' the reply, ends here; the reply is then not returned and only the generic text
                ' goes to SetNewMensaje.
                SetNewMensaje("No se Proceso inventario", ServiceWindows)
                Return ""
            End Try

        End Function

        ''' <summary>
        ''' Inserts when Id is 0 and returns what Insert gives back; otherwise updates and returns
        ''' the existing Id. The returned value is not written to EntityObject.Id here. A Nothing
        ''' argument and DAL errors both surface as a new Exception whose text carries the DAL class
        ''' name as prefix.
        ''' </summary>
        Public Function Save(EntityObject As CLS_InventarioTCINFO) As Integer
            Dim Result As Integer = 0
            Try
                If Not EntityObject Is Nothing Then
                    With EntityObject
                        If EntityObject.Id = 0 Then
                            Result = Me.m_EntityObjectDAL.Insert(EntityObject)
                        Else
                            Me.m_EntityObjectDAL.Update(EntityObject)
                            Result = .Id
                        End If
                    End With
                Else
                    Throw New Exception("No recibí el parámetro correcto para guardar los datos.")
                End If
            Catch ex As Exception
                Dim msg As String = $"CLS_InventarioTCDAL.Save: {ex.Message}"
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

            Return Result
        End Function

        ''' <summary>
        ''' Returns the stored subset found by SubSetName, or creates one for the book named
        ''' BookName and returns it with the Id from Save. When GetId does not return a value above
        ''' 0, nothing is created and Nothing is returned, so the book must be stored first.
        ''' </summary>
        Public Function GetOrCreateDefaultSubset() As CoreFoundation.eBook.EntityObjects.InternalBooks.CLS_SubsetInfo
            Dim _subset As CoreFoundation.eBook.EntityObjects.InternalBooks.CLS_SubsetInfo
            Dim _result As CoreFoundation.eBook.EntityObjects.InternalBooks.CLS_SubsetInfo
            Dim bl As New CoreFoundation.eBook.BusinessLayer.InternalBooks.CLS_SubSet
            Dim _book As Integer

            _result = Nothing
            _subset = bl.GetSubSetConfiguration(SubSetName)
            If Not _subset Is Nothing Then
                _result = _subset
            Else
                _book = (New CoreFoundation.eBOOK.BusinessLayer.CLS_Book).GetId(BookName)
                If _book > 0 Then
                    _subset = New CoreFoundation.eBook.EntityObjects.InternalBooks.CLS_SubsetInfo
                    With _subset
                        .AllowEdit = True
                        .AllowNew = True
                        .Code = SubSetName
                        .DisplayEmailButton = False
                        .DisplayExcelButton = True
                        .DisplayPreviewButton = True
                        .SourceId = _book
                        .SourceType = CoreFoundation.eBook.EntityObjects.InternalBooks.CLS_SubsetInfo.eSubSetSourceType.CustomerRecordDef
                        .Title = "Inventarios"
                        .Id = bl.Save(_subset)
                        _result = _subset
                    End With
                End If
            End If

            Return _result
        End Function
        ''' <summary>
        ''' Attaches help lookups to the HotelCode and InvTypeCode header fields of the stored
        ''' template, taking the help ids from the hotel and inventory-type classes. Only the first
        ''' matching field of each name is updated, and a missing field is skipped without error.
        ''' </summary>
        Public Sub SetHelpDefault()
            ' This lookup runs outside the Try, and book must not be Nothing, since both searches
            ' read TemplateId from it.
            Dim book As CoreFoundation.eBook.EntityObjects.CLS_BookInfo = (New CoreFoundation.eBOOK.BusinessLayer.CLS_Book).GetBook(BookName)

            Try
                Dim oHotel As New CLS_HotelTCBAL
                ' Matching on name, header section, ActualizaChecka and the book's template keeps
                ' fields of other templates out of the result.
                Dim flds As CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection =
                    CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields.FindBy(
                        New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields With {.FieldName = "HotelCode", .SectionType = "E", .ActualizaChecka = True, .TemplateId = book.TemplateId})
                If Not flds Is Nothing AndAlso flds.Count > 0 Then
                    With flds(0)
                        .HelpId = oHotel.GetHelpId
                        .Save()
                    End With
                End If

                Dim oInvTypCode As New CLS_InvTypeCodeTCBAL
                Dim flds2 As CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection =
                    CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields.FindBy(
                        New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields With {.FieldName = "InvTypeCode", .SectionType = "E", .ActualizaChecka = True, .TemplateId = book.TemplateId})
                If Not flds2 Is Nothing AndAlso flds2.Count > 0 Then
                    With flds2(0)
                        .HelpId = oInvTypCode.GetHelpId
                        .Save()
                    End With
                End If

            Catch ex As Exception
                Throw ex
            End Try

        End Sub

        ''' <summary>
        ''' Variant of ResponseInterfase where the caller supplies the hotel record and the header
        ''' message id, so neither is looked up or created here. The inventory type code is used as
        ''' given, and with FrontMinetra set occupancy comes from the back-end query. The body has
        ''' no Await, so all work, the HTTP call included, runs on the caller's thread before the
        ''' returned Task completes.
        ''' </summary>
        Public Async Function ResponseInterfaseBackEnd(obj As CLS_InventarioTCINFO, HotelInfo As CLS_HotelTCInfo, MsgId As Integer, Token As String, ServiceWindows As Boolean) As Task(Of String)
            System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
            Dim request As System.Net.WebRequest = System.Net.WebRequest.Create(My.Settings.HTNGEndpoint)

            Dim MessageID As Integer

            Try
                ' MsgId fills MessageID and EchoToken; the loop then reuses MessageID for each
                ' row's new InvB id, which is why the header is filled first.
                MessageID = MsgId

                Dim Cadena As String = String.Empty
                Cadena = My.Resources.Pmsconnect_HTNG2011B_Inventory
                Cadena = Cadena.Replace("@MessageID", MessageID)
                Cadena = Cadena.Replace("@Username", Security.SecurityElement.Escape(HotelInfo.UserName))
                Cadena = Cadena.Replace("@Password", Security.SecurityElement.Escape(HotelInfo.Password))
                Cadena = Cadena.Replace("@HotelCode", Security.SecurityElement.Escape(obj.HotelCode))
                Cadena = Cadena.Replace("@EchoToken", MessageID)
                Dim Stamp As Date = Now
                Cadena = Cadena.Replace("@TimeStamp",
                                           $"{Stamp.Year.ToString("0000")}-{Stamp.Month.ToString("00")}-{Stamp.Day.ToString("00")}" &
                                           $"T{Stamp.Hour.ToString("00")}:{Stamp.Minute.ToString("00")}:{Stamp.Second.ToString("00")}")
                Cadena = Cadena.Replace("@Target", "Production")
                Cadena = Cadena.Replace("@Version", "1.001")

                Dim Inventory As String = String.Empty

                Dim ocupBAL As New CLS_dbOcupTCBAL
                ocupBAL.FrontMinetra = Me.FrontMinetra
                Dim oList As New List(Of CLS_dbOcupTCINFO)
                If ocupBAL.FrontMinetra Then
                    oList = ocupBAL.GetOcupacionByGpoHab_BackEnd(HotelInfo, obj.InvTypeCode, obj.Start, obj.Endd, ServiceWindows)
                Else
                    oList = ocupBAL.GetOcupacionByGpoHab(obj.HotelCode, obj.InvTypeCode, obj.Start, obj.Endd, ServiceWindows)
                End If

                If oList.Count > 0 Then
                    Dim cont As Integer = 0
                    For Each oOcupInfo As CLS_dbOcupTCINFO In oList
                        cont += 1

                        Dim _msgId As New CLS_MsgIdTCBAL
                        MessageID = _msgId.Save(New CLS_MsgIdTCINFO With {.Id = 0, .Origen = "InvB"}) 'se asigna al campo origen (InvH o InvB)

                        Dim CadenaDet As String = String.Empty
                        CadenaDet = My.Resources.Inventory
                        CadenaDet = CadenaDet.Replace("@UniqueID", MessageID)
                        CadenaDet = CadenaDet.Replace("@Start", oOcupInfo.Fecha.ToString("yyyy-MM-dd"))
                        CadenaDet = CadenaDet.Replace("@End", oOcupInfo.Fecha.ToString("yyyy-MM-dd"))
                        CadenaDet = CadenaDet.Replace("@InvTypeCod", Security.SecurityElement.Escape(obj.InvTypeCode.Trim))

                        'Obtenemos la cantidad de habitaciones a enviar
                        Dim CantiHabVta As Integer = 0

                        ' Same Estatus rules and worked numbers as in ResponseInterfase; the two
                        ' copies must be changed together.
                        Select Case obj.Estatus
                            Case 1 'debido a que la cantidad de hab en venta lo debemos obtener, restamos las habita disponible menos las habita bloqueadas
                                If obj.MultiId > 0 And cont Mod obj.MultiId = 0 Then
                                    CantiHabVta = oOcupInfo.TotHab - (oOcupInfo.Disp * (CDbl(obj.Count4) / 100))
                                Else
                                    CantiHabVta = oOcupInfo.Disp - oOcupInfo.Bloq
                                End If

                            Case 2 'Se envia las habitaciones que se van a vender y solo cuando las habitaciones van de manera automatica y CAPACIDAD
                                CantiHabVta = oOcupInfo.Ocup + obj.Count4
                            Case 3
                                CantiHabVta = oOcupInfo.TotHab - (oOcupInfo.Disp * (CDbl(obj.Count4) / 100))
                            Case 4
                                CantiHabVta = obj.Count4

                        End Select
                        If CantiHabVta < 0 Then
                            CantiHabVta = 0
                        End If
                        CadenaDet = CadenaDet.Replace("@Count4", CantiHabVta.ToString)

                        Inventory += CadenaDet
                    Next
                Else
                    SetNewMensaje("No se Proceso inventario", ServiceWindows)
                    If Not Me.FrontMinetra Then
                        obj.Estatus = 0
                        Me.Save(obj)
                    End If
                    Return ""

                End If

                'no marcar como enviado si fue desde frontminetra
                If Not Me.FrontMinetra Then
                    ' Unlike ResponseInterfase, the record is saved with Estatus 0 before the
                    ' post, so it is no longer pending even if the post then fails.
                    obj.Estatus = 0
                    Me.Save(obj)
                End If

                Cadena = Cadena.Replace("@Inventory", Inventory)

                Dim byteArray As Byte() = System.Text.Encoding.UTF8.GetBytes(Cadena)
                SaveXML("inv", byteArray)

                request.Method = "POST"
                request.ContentLength = byteArray.Length
                request.ContentType = "text/xml; charset=UTF-8"
                request.Timeout = 15000
                request.Headers.Add("SOAPAction", "URI-of-action")

                Using dataStream As IO.Stream = request.GetRequestStream()
                    dataStream.Write(byteArray, 0, byteArray.Length)
                End Using

                ' Reply handling matches ResponseInterfase, minus the save, which already happened
                ' above.
                Using response As Net.HttpWebResponse = CType(request.GetResponse(), Net.HttpWebResponse)
                    Dim reader As New IO.StreamReader(response.GetResponseStream())
                    Dim responseFromServer As String = reader.ReadToEnd()
                    reader.Close()
                    SetNewMensaje(responseFromServer, ServiceWindows)
                    Return responseFromServer
                End Using

            Catch ex As Exception
                ' Failures return an empty string as in ResponseInterfase; a failure after the
                ' save above leaves the record already at Estatus 0.
                SetNewMensaje("No se Proceso inventario", ServiceWindows)
                Return ""
            End Try

        End Function

#End Region
    End Class

End Namespace
