' Reads, writes and soft-deletes profile records kept in the header table of the "Profiles" book,
' and maps each row to a CLS_ProfilesTCINFO entity. Each read first looks up the header table's
' name at run time with GetHeaderTableName. It then runs a formatted SQL string against the system
' connection string and copies the columns into the entity, putting "" or 0 in place of DBNull.
' Insert and Update send a list of column/value pairs to the book's InsertinBook and UpdateinBook
' helpers, with no detail rows. Delete makes NUM_DOC negative, and the ResId-based reads only
' return rows whose NUM_DOC is above zero, so deleted rows drop out of them.
Imports LORVAVEX.MINETRA.CoreFoundation


Namespace DataLayer


    ''' <summary>
    ''' The class holds no instance state, and every call reads the connection string from
    ''' PROCNASA.GLOBAL.CONFIG, so any instance gives the same results.
    ''' </summary>
    Public Class CLS_ProfilesTCDAL

#Region "CONSTANTS"

        ''' <summary>
        ''' The book name is what each method passes to the eBOOK helpers, and the physical header
        ''' table name is looked up from it on every call.
        ''' </summary>
        Public Const BookName As String = "Profiles"
        Public Const SubSetName As String = "SubSet-Profiles"

        Public Const HeaderTableName As String = "ProfilesENC"
        Public Const DetailTableName As String = "ProfilesDET"

#End Region

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Looks up one profile by its NUM_DOC, which is inserted unquoted because Id is an
        ''' Integer. When no row matches, the caller gets a newly constructed entity with no columns
        ''' copied, not Nothing.
        ''' </summary>
        Public Function GetEntityObject(ByVal Id As Integer) As EntityObjects.CLS_ProfilesTCINFO
            Try
                'Obtiene el título de la tabla encabezado del Libro
                Dim HeaderTable As String = eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

                'Obtiene el registro del Libro (encabezado)
                Dim HeaderDT As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where NUM_DOC = {1}", HeaderTable, Id), PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

                Dim retVal As New EntityObjects.CLS_ProfilesTCINFO
                ' Only the first row is read, so any further rows with the same NUM_DOC are
                ' ignored.
                If Not HeaderDT Is Nothing AndAlso HeaderDT.Rows.Count > 0 Then
                    With retVal
                        ' IIf evaluates both branches and returns Object, and the result is
                        ' converted to the property type when it is assigned. A NULL CityName
                        ' becomes "", while a NULL ResId or UniqueID becomes 0.
                        .Id = IIf(IsDBNull(HeaderDT.Rows(0)("num_doc")), "", HeaderDT.Rows(0)("num_doc"))
                        ' ResId defaults to the number 0 here, even though GetProfiles, GetProfile
                        ' and Delete match ResId as a quoted string.
                        .ResId = IIf(IsDBNull(HeaderDT.Rows(0)("ResId")), 0, HeaderDT.Rows(0)("ResId"))
                        .UniqueID = IIf(IsDBNull(HeaderDT.Rows(0)("UniqueID")), 0, HeaderDT.Rows(0)("UniqueID"))
                        .Type = IIf(IsDBNull(HeaderDT.Rows(0)("Type")), "", HeaderDT.Rows(0)("Type"))
                        .ID_Context = IIf(IsDBNull(HeaderDT.Rows(0)("ID_Context")), "", HeaderDT.Rows(0)("ID_Context"))
                        .ProfileType = IIf(IsDBNull(HeaderDT.Rows(0)("ProfileType")), "", HeaderDT.Rows(0)("ProfileType"))
                        .CompanyName = IIf(IsDBNull(HeaderDT.Rows(0)("CompanyName")), "", HeaderDT.Rows(0)("CompanyName"))
                        .AddressLine = IIf(IsDBNull(HeaderDT.Rows(0)("AddressLine")), "", HeaderDT.Rows(0)("AddressLine"))
                        .CityName = IIf(IsDBNull(HeaderDT.Rows(0)("CityName")), "", HeaderDT.Rows(0)("CityName"))
                        .PostalCode = IIf(IsDBNull(HeaderDT.Rows(0)("PostalCode")), "", HeaderDT.Rows(0)("PostalCode"))
                        .StateProv = IIf(IsDBNull(HeaderDT.Rows(0)("StateProv")), "", HeaderDT.Rows(0)("StateProv"))
                        .CountryName = IIf(IsDBNull(HeaderDT.Rows(0)("CountryName")), "", HeaderDT.Rows(0)("CountryName"))
                        .TelephoneInfo = IIf(IsDBNull(HeaderDT.Rows(0)("TelephoneInfo")), "", HeaderDT.Rows(0)("TelephoneInfo"))
                        .TelephoneInfo2 = IIf(IsDBNull(HeaderDT.Rows(0)("TelephoneInfo2")), "", HeaderDT.Rows(0)("TelephoneInfo2"))
                        .Email = IIf(IsDBNull(HeaderDT.Rows(0)("Email")), "", HeaderDT.Rows(0)("Email"))
                    End With

                End If

                ' The header query does not filter on NUM_DOC > 0, so a negative Id finds a row
                ' that Delete has flipped.
                Return retVal
            Catch ex As Exception
                ' Only the original message text survives the rethrow, for example
                ' "CLS_ProfilesTCDAL.GetEntityObject: <original message>". The message is written
                ' to the console before the new exception is raised.
                Dim msg As String = String.Format("CLS_ProfilesTCDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Returns every live profile (NUM_DOC &gt; 0) for a ResId, one entity per row, in the
        ''' order the database returns them.
        ''' </summary>
        Public Function GetProfiles(ByVal ResId As String) As List(Of EntityObjects.CLS_ProfilesTCINFO)
            Try

                'Obtiene el título de la tabla encabezado del Libro
                Dim HeaderTable As String = eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

                'Obtiene el registro del Libro (encabezado)
                Dim HeaderDT As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where NUM_DOC > 0 AND ResId = '{1}'", HeaderTable, Replace(ResId, "'", "''")), PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

                ' The list is created before the row check, so the caller gets an empty list when
                ' nothing matches or the table is Nothing.
                Dim retVal As New List(Of EntityObjects.CLS_ProfilesTCINFO)
                If Not HeaderDT Is Nothing AndAlso HeaderDT.Rows.Count > 0 Then
                    For Each Rw As DataRow In HeaderDT.Rows
                        ' A new entity is made for each row, so the items in the list do not share
                        ' state, and the DBNull defaults match GetEntityObject.
                        Dim EntityObject As New EntityObjects.CLS_ProfilesTCINFO
                        With EntityObject
                            .Id = IIf(IsDBNull(Rw("num_doc")), "", Rw("num_doc"))
                            .ResId = IIf(IsDBNull(Rw("ResId")), 0, Rw("ResId"))
                            .UniqueID = IIf(IsDBNull(Rw("UniqueID")), 0, Rw("UniqueID"))
                            .Type = IIf(IsDBNull(Rw("Type")), "", Rw("Type"))
                            .ID_Context = IIf(IsDBNull(Rw("ID_Context")), "", Rw("ID_Context"))
                            .ProfileType = IIf(IsDBNull(Rw("ProfileType")), "", Rw("ProfileType"))
                            .CompanyName = IIf(IsDBNull(Rw("CompanyName")), "", Rw("CompanyName"))
                            .AddressLine = IIf(IsDBNull(Rw("AddressLine")), "", Rw("AddressLine"))
                            .CityName = IIf(IsDBNull(Rw("CityName")), "", Rw("CityName"))
                            .PostalCode = IIf(IsDBNull(Rw("PostalCode")), "", Rw("PostalCode"))
                            .StateProv = IIf(IsDBNull(Rw("StateProv")), "", Rw("StateProv"))
                            .CountryName = IIf(IsDBNull(Rw("CountryName")), "", Rw("CountryName"))
                            .TelephoneInfo = IIf(IsDBNull(Rw("TelephoneInfo")), "", Rw("TelephoneInfo"))
                            .TelephoneInfo2 = IIf(IsDBNull(Rw("TelephoneInfo2")), "", Rw("TelephoneInfo2"))
                            .Email = IIf(IsDBNull(Rw("Email")), "", Rw("Email"))
                        End With
                        retVal.Add(EntityObject)
                    Next Rw
                End If

                Return retVal
            Catch ex As Exception
                Dim msg As String = String.Format("CLS_ProfilesTCDAL.GetProfiles: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Builds the header column/value pairs from the entity and passes Nothing as the detail
        ''' values to InsertinBook. The helper's integer result is returned unchanged. num_doc is
        ''' not in this list, unlike in Update.
        ''' </summary>
        Public Function Insert(ByVal EntityObject As EntityObjects.CLS_ProfilesTCINFO) As Integer
            Try
                ' A Nothing entity throws here, and the Catch below rewraps it with the
                ' "CLS_ProfilesTCDAL.Insert: " prefix.
                If Not EntityObject Is Nothing Then

                    'Sección encabezado
                    Dim HeaderValues As New List(Of Common.DataLayer.CLS_FieldValues)

                    With EntityObject
                        ' Each name must match a header table column, because it is the same name
                        ' the reads use to index the DataRow.
                        HeaderValues.Add(New Common.DataLayer.CLS_FieldValues("ResId", .ResId))
                        HeaderValues.Add(New Common.DataLayer.CLS_FieldValues("UniqueID", .UniqueID))
                        HeaderValues.Add(New Common.DataLayer.CLS_FieldValues("Type", .Type))
                        HeaderValues.Add(New Common.DataLayer.CLS_FieldValues("ID_Context", .ID_Context))
                        HeaderValues.Add(New Common.DataLayer.CLS_FieldValues("ProfileType", .ProfileType))
                        HeaderValues.Add(New Common.DataLayer.CLS_FieldValues("CompanyName", .CompanyName))
                        HeaderValues.Add(New Common.DataLayer.CLS_FieldValues("AddressLine", .AddressLine))
                        HeaderValues.Add(New Common.DataLayer.CLS_FieldValues("CityName", .CityName))
                        HeaderValues.Add(New Common.DataLayer.CLS_FieldValues("PostalCode", .PostalCode))
                        HeaderValues.Add(New Common.DataLayer.CLS_FieldValues("StateProv", .StateProv))
                        HeaderValues.Add(New Common.DataLayer.CLS_FieldValues("CountryName", .CountryName))
                        HeaderValues.Add(New Common.DataLayer.CLS_FieldValues("TelephoneInfo", .TelephoneInfo))
                        HeaderValues.Add(New Common.DataLayer.CLS_FieldValues("TelephoneInfo2", .TelephoneInfo2))
                        HeaderValues.Add(New Common.DataLayer.CLS_FieldValues("Email", .Email))
                    End With

                    ' The same connection string as the reads is used, so the inserted row shows
                    ' up in later GetProfiles calls for its ResId as long as its NUM_DOC is above
                    ' zero.
                    Return eBOOK.DataLayer.Functions.InsertinBook(BookName, HeaderValues, Nothing, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                Else
                    Throw New Exception("No recibí el parámetro de .")
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("CLS_ProfilesTCDAL.Insert: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Sends the same pairs as Insert plus num_doc, and also passes the entity's Id separately
        ''' as the row key to UpdateinBook.
        ''' </summary>
        Public Function Update(ByVal EntityObject As EntityObjects.CLS_ProfilesTCINFO) As Integer
            Try
                If Not EntityObject Is Nothing Then
                    With EntityObject
                        'Sección encabezado
                        Dim HeaderValues As New List(Of Common.DataLayer.CLS_FieldValues)

                        With EntityObject
                            ' num_doc is the only pair given an explicit field type, CHAR. All
                            ' other pairs use the CLS_FieldValues constructor without a type.
                            HeaderValues.Add(New Common.DataLayer.CLS_FieldValues("num_doc", .Id, eBOOK.DataLayer.ModEnums.FieldType.CHAR))
                            HeaderValues.Add(New Common.DataLayer.CLS_FieldValues("ResId", .ResId))
                            HeaderValues.Add(New Common.DataLayer.CLS_FieldValues("UniqueID", .UniqueID))
                            HeaderValues.Add(New Common.DataLayer.CLS_FieldValues("Type", .Type))
                            HeaderValues.Add(New Common.DataLayer.CLS_FieldValues("ID_Context", .ID_Context))
                            HeaderValues.Add(New Common.DataLayer.CLS_FieldValues("ProfileType", .ProfileType))
                            HeaderValues.Add(New Common.DataLayer.CLS_FieldValues("CompanyName", .CompanyName))
                            HeaderValues.Add(New Common.DataLayer.CLS_FieldValues("AddressLine", .AddressLine))
                            HeaderValues.Add(New Common.DataLayer.CLS_FieldValues("CityName", .CityName))
                            HeaderValues.Add(New Common.DataLayer.CLS_FieldValues("PostalCode", .PostalCode))
                            HeaderValues.Add(New Common.DataLayer.CLS_FieldValues("StateProv", .StateProv))
                            HeaderValues.Add(New Common.DataLayer.CLS_FieldValues("CountryName", .CountryName))
                            HeaderValues.Add(New Common.DataLayer.CLS_FieldValues("TelephoneInfo", .TelephoneInfo))
                            HeaderValues.Add(New Common.DataLayer.CLS_FieldValues("TelephoneInfo2", .TelephoneInfo2))
                            HeaderValues.Add(New Common.DataLayer.CLS_FieldValues("Email", .Email))
                        End With

                        ' The .Id passed here comes from the outer With block and is the same
                        ' value placed in the num_doc pair above.
                        Return eBOOK.DataLayer.Functions.UpdateinBook(BookName, HeaderValues, Nothing, .Id, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                    End With
                Else
                    ' A Nothing entity raises the same message as Insert, but the Catch labels it
                    ' with "CLS_ProfilesTCDAL.Update: ".
                    Throw New Exception("No recibí el parámetro de .")
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("CLS_ProfilesTCDAL.Update: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Soft-deletes every live row for a ResId by multiplying NUM_DOC by -1, and returns the
        ''' affected row count from ExecuteNonQuery. For example, rows 12 and 15 for ResId 'A'
        ''' become -12 and -15, and GetProfiles and GetProfile then skip them. Calling Delete again
        ''' matches nothing because of NUM_DOC &gt; 0, so the values never flip back to positive.
        ''' </summary>
        Public Function Delete(ByVal ResId As String) As Integer
            Try
                Dim HeaderTable As String = eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

                ' Single quotes in ResId are doubled before the value goes inside the quoted
                ' literal, so O'Brien is sent as O''Brien. The same replacement is used in
                ' GetProfiles and GetProfile.
                Return PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery(String.Format("UPDATE {0} SET NUM_DOC = NUM_DOC * -1 WHERE NUM_DOC > 0 AND ResId = '{1}'", HeaderTable, Replace(ResId, "'", "''")), PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            Catch ex As Exception
                Dim msg As String = String.Format("CLS_ProfilesTCDAL.Delete: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Loads only num_doc, CompanyName and ProfileType from the first live row for a ResId. The
        ''' other properties keep whatever the new entity was constructed with.
        ''' </summary>
        Public Function GetProfile(ByVal ResId As String) As EntityObjects.CLS_ProfilesTCINFO
            Try
                'Obtiene el título de la tabla encabezado del Libro
                Dim HeaderTable As String = eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

                'Obtiene el registro del Libro (encabezado)
                Dim HeaderDT As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} P  WHERE (P.ResId = '{1}') and isnull(P.Num_doc,0) > 0", HeaderTable, Replace(ResId, "'", "''")), PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                ' In the query above, isnull(P.Num_doc,0) treats a NULL num_doc as 0, so such rows
                ' are excluded just like deleted ones.
                Dim retVal As New EntityObjects.CLS_ProfilesTCINFO

                ' If several live rows share the ResId, only the first row returned is used, and
                ' the result can differ from the first item of GetProfiles only if the database
                ' orders them differently.
                If Not HeaderDT Is Nothing AndAlso HeaderDT.Rows.Count > 0 Then
                    With retVal
                        .Id = IIf(IsDBNull(HeaderDT.Rows(0)("num_doc")), "", HeaderDT.Rows(0)("num_doc"))
                        .CompanyName = IIf(IsDBNull(HeaderDT.Rows(0)("CompanyName")), "", HeaderDT.Rows(0)("CompanyName"))
                        .ProfileType = IIf(IsDBNull(HeaderDT.Rows(0)("ProfileType")), "", HeaderDT.Rows(0)("ProfileType"))
                    End With
                End If

                Return retVal
            Catch ex As Exception
                ' Errors from this method carry the label "CLS_Profilesf4TCDAL.GetProfiles: " in
                ' their message, so log searches should use that text.
                Dim msg As String = String.Format("CLS_Profilesf4TCDAL.GetProfiles: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function
    End Class
End Namespace
