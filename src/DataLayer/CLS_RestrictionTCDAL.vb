' Reads and writes restriction records kept in the "Restriction" book, mapping each row to a
' CLS_RestrictionTCINFO. Reads resolve the header table's name at run time through
' GetHeaderTableName, run a SELECT with SqlHelper and copy each column into the entity, swapping
' database nulls for defaults. Writes go the other way: the entity's properties become a list of
' CLS_FieldValues (column name, value, field type) handed to InsertinBook or UpdateinBook. Every
' public method catches any exception, prints a message prefixed with its own name to the console
' and throws a new Exception carrying that message.
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Namespace DataLayer
    ''' <summary>
    ''' Clase de acceso a datos.
    ''' </summary>
    Public Class CLS_RestrictionTCDAL

#Region "Constantes"
        ''' <summary>
        ''' Used both as the book identifier passed to the helpers and as the name of the column
        ''' that holds the restriction value, so renaming it changes both at once.
        ''' </summary>
        Public Const BookName As String = "Restriction"
        Public Const SubSetName As String = "SubSet-Restriction"
        Public Const HeaderTableName As String = "RestrictionENC"
        Public Const DetailTableName As String = "RestrictionDET"
#End Region

        ''' <summary>
        ''' Loads the single header row whose NUM_DOC equals Id and maps it onto a new entity.
        ''' </summary>
        Public Function GetEntityObject(Id As Integer) As CLS_RestrictionTCINFO
            Try

                ' The table name is looked up on each call from the book name rather than fixed in
                ' the query.
                Dim HeaderTable As String = GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
                ' Id is an Integer, so it is formatted into the SQL as plain digits; a value such
                ' as 42 yields "where NUM_DOC = 42".
                Dim DT As DataTable = SqlHelper.ExecuteDatatable($"Select * from {HeaderTable} where NUM_DOC = {Id}", CONFIG.SystemConnectionString)
                Dim LineObj As New CLS_RestrictionTCINFO
                ' When no row matches, the mapping is skipped and the entity keeps its default
                ' values.
                If DT IsNot Nothing AndAlso DT.Rows.Count > 0 Then
                    ' DataRow lookup by name is case-insensitive, so "num_doc" finds the NUM_DOC
                    ' column. IIf evaluates both branches and returns Object, and each assignment
                    ' relies on implicit conversion to the property's type.
                    LineObj.Id = IIf(IsDBNull(DT.Rows(0)("num_doc")), "", DT.Rows(0)("num_doc"))
                    ' Null defaults differ by column: HotelCode, UniqueID and Sync fall back to 0,
                    ' while the text and date-range columns fall back to "".
                    LineObj.HotelCode = IIf(IsDBNull(DT.Rows(0)("HotelCode")), 0, DT.Rows(0)("HotelCode"))
                    LineObj.UniqueID = IIf(IsDBNull(DT.Rows(0)("UniqueID")), 0, DT.Rows(0)("UniqueID"))
                    LineObj.MessageId = IIf(IsDBNull(DT.Rows(0)("MessageId")), "", DT.Rows(0)("MessageId"))
                    LineObj.Version = IIf(IsDBNull(DT.Rows(0)("Version")), "", DT.Rows(0)("Version"))
                    LineObj.TransactionIdentifier = IIf(IsDBNull(DT.Rows(0)("TransactionIdentifier")), "", DT.Rows(0)("TransactionIdentifier"))
                    LineObj.MessageContentCode = IIf(IsDBNull(DT.Rows(0)("MessageContentCode")), "", DT.Rows(0)("MessageContentCode"))
                    LineObj.Start = IIf(IsDBNull(DT.Rows(0)("Start")), "", DT.Rows(0)("Start"))
                    LineObj.Endd = IIf(IsDBNull(DT.Rows(0)("Endd")), "", DT.Rows(0)("Endd"))
                    LineObj.RatePlanCode = IIf(IsDBNull(DT.Rows(0)("RatePlanCode")), "", DT.Rows(0)("RatePlanCode"))
                    LineObj.InvTypeCode = IIf(IsDBNull(DT.Rows(0)("InvTypeCode")), "", DT.Rows(0)("InvTypeCode"))
                    LineObj.Mon = IIf(IsDBNull(DT.Rows(0)("Mon")), "", DT.Rows(0)("Mon"))
                    LineObj.Tue = IIf(IsDBNull(DT.Rows(0)("Tue")), "", DT.Rows(0)("Tue"))
                    LineObj.Weds = IIf(IsDBNull(DT.Rows(0)("Weds")), "", DT.Rows(0)("Weds"))
                    LineObj.Thur = IIf(IsDBNull(DT.Rows(0)("Thur")), "", DT.Rows(0)("Thur"))
                    LineObj.Fri = IIf(IsDBNull(DT.Rows(0)("Fri")), "", DT.Rows(0)("Fri"))
                    LineObj.Sat = IIf(IsDBNull(DT.Rows(0)("Sat")), "", DT.Rows(0)("Sat"))
                    LineObj.Sun = IIf(IsDBNull(DT.Rows(0)("Sun")), "", DT.Rows(0)("Sun"))
                    ' The restriction value is read from the column named by BookName, the same
                    ' name Insert and Update write to.
                    LineObj.Restriction = IIf(IsDBNull(DT.Rows(0)(BookName)), "", DT.Rows(0)(BookName))
                    LineObj.Status = IIf(IsDBNull(DT.Rows(0)("Status")), "", DT.Rows(0)("Status"))
                    LineObj.Estatus = IIf(IsDBNull(DT.Rows(0)("Estatus")), "", DT.Rows(0)("Estatus"))
                    LineObj.Sync = IIf(IsDBNull(DT.Rows(0)("Sync")), 0, DT.Rows(0)("Sync"))
                    ' A null sync date reads back as the current time, so a later Update of this
                    ' entity stores that time in place of the null.
                    LineObj.SyncStart = IIf(IsDBNull(DT.Rows(0)("SyncStart")), Now, DT.Rows(0)("SyncStart"))
                    LineObj.SyncEndd = IIf(IsDBNull(DT.Rows(0)("SyncEndd")), Now, DT.Rows(0)("SyncEndd"))

                End If

                ' The caller always gets an object, never Nothing, even when no row was found; a
                ' missing record is indistinguishable by null check.
                Return LineObj
            Catch ex As Exception
                ' Only the message text carries over into the new exception; the original
                ' exception is not attached as its inner exception.
                Dim msg As String = $"CLS_RestrictionTCDAL.GetEntityObject: {ex.Message}"
                Console.WriteLine(msg)
                Throw New Exception(msg)
                'Error al leer datos en librería.
            End Try
        End Function

        ''' <summary>
        ''' Returns every record with a positive NUM_DOC whose Estatus or Sync is above zero,
        ''' optionally limited to one hotel; the row mapping matches GetEntityObject.
        ''' </summary>
        Public Function GetRestrictionPendiente(HotelCode As String) As List(Of CLS_RestrictionTCINFO)
            Try
                Dim HeaderTable As String = GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
                ' An empty or all-space HotelCode adds no hotel filter, so rows for all hotels
                ' come back. Otherwise single quotes are doubled to keep the SQL literal intact,
                ' e.g. " O'X " becomes "And HotelCode = 'O''X'". A Nothing HotelCode throws on
                ' Trim and surfaces through the catch block.
                Dim AuxHotel As String = If(String.IsNullOrEmpty(HotelCode.Trim), "", $"And HotelCode = '{HotelCode.Trim().Replace("'", "''")}'")
                ' The parentheses keep the OR inside the NUM_DOC test; the optional hotel clause
                ' is ANDed after it.
                Dim DT As DataTable = SqlHelper.ExecuteDatatable($"Select * from {HeaderTable} where NUM_DOC > 0 AND (Estatus > 0 or sync > 0) {AuxHotel}", CONFIG.SystemConnectionString)
                Dim lstRestriction As New List(Of CLS_RestrictionTCINFO)
                ' No matching rows yields an empty list, not Nothing.
                If DT IsNot Nothing AndAlso DT.Rows.Count > 0 Then
                    For Each row As DataRow In DT.Rows
                        Dim LineObj As New CLS_RestrictionTCINFO
                        ' The default values match GetEntityObject, including "" for Id and Now
                        ' for null sync dates.
                        LineObj.Id = IIf(IsDBNull(row("num_doc")), "", row("num_doc"))
                        LineObj.HotelCode = IIf(IsDBNull(row("HotelCode")), 0, row("HotelCode"))
                        LineObj.UniqueID = IIf(IsDBNull(row("UniqueID")), 0, row("UniqueID"))
                        LineObj.MessageId = IIf(IsDBNull(row("MessageId")), "", row("MessageId"))
                        LineObj.Version = IIf(IsDBNull(row("Version")), "", row("Version"))
                        LineObj.TransactionIdentifier = IIf(IsDBNull(row("TransactionIdentifier")), "", row("TransactionIdentifier"))
                        LineObj.MessageContentCode = IIf(IsDBNull(row("MessageContentCode")), "", row("MessageContentCode"))
                        LineObj.Start = IIf(IsDBNull(row("Start")), "", row("Start"))
                        LineObj.Endd = IIf(IsDBNull(row("Endd")), "", row("Endd"))
                        LineObj.RatePlanCode = IIf(IsDBNull(row("RatePlanCode")), "", row("RatePlanCode"))
                        LineObj.InvTypeCode = IIf(IsDBNull(row("InvTypeCode")), "", row("InvTypeCode"))
                        LineObj.Mon = IIf(IsDBNull(row("Mon")), "", row("Mon"))
                        LineObj.Tue = IIf(IsDBNull(row("Tue")), "", row("Tue"))
                        LineObj.Weds = IIf(IsDBNull(row("Weds")), "", row("Weds"))
                        LineObj.Thur = IIf(IsDBNull(row("Thur")), "", row("Thur"))
                        LineObj.Fri = IIf(IsDBNull(row("Fri")), "", row("Fri"))
                        LineObj.Sat = IIf(IsDBNull(row("Sat")), "", row("Sat"))
                        LineObj.Sun = IIf(IsDBNull(row("Sun")), "", row("Sun"))
                        LineObj.Restriction = IIf(IsDBNull(row(BookName)), "", row(BookName))
                        LineObj.Status = IIf(IsDBNull(row("Status")), "", row("Status"))
                        LineObj.Estatus = IIf(IsDBNull(row("Estatus")), "", row("Estatus"))
                        LineObj.Sync = IIf(IsDBNull(row("Sync")), 0, row("Sync"))
                        LineObj.SyncStart = IIf(IsDBNull(row("SyncStart")), Now, row("SyncStart"))
                        LineObj.SyncEndd = IIf(IsDBNull(row("SyncEndd")), Now, row("SyncEndd"))

                        ' Rows are added in the order the query returns them; the query has no
                        ' ORDER BY, so that order is whatever the database returns.
                        lstRestriction.Add(LineObj)
                    Next
                End If
                ' The list is only returned once every row has been mapped.
                Return lstRestriction
            Catch ex As Exception
                ' The original exception is replaced by a new one carrying only this prefixed
                ' message.
                Dim msg As String = $"CLS_RestrictionTCDAL.GetRestrictionPendiente: {ex.Message}"
                Console.WriteLine(msg)
                Throw New Exception(msg)
                'Error al leer datos en librería.
            End Try
        End Function

        ''' <summary>
        ''' Inserta un nuevo registro en la base de datos.
        ''' </summary>
        ''' <param name="EntityObject">Objeto con datos del registro nuevo.</param>
        ''' <returns>Id del registro insertado en la base de datos.</returns>
        Public Function Insert(EntityObject As CLS_RestrictionTCINFO) As Integer
            ' Stays 0 unless InsertinBook returns a value; a failure never reaches the Return
            ' because the catch block rethrows.
            Dim Id As Integer
            Try
                ' A Nothing entity raises an exception that is caught below and rethrown with the
                ' "Insert:" prefix.
                If (EntityObject IsNot Nothing) Then
                    Dim Fields As New List(Of CLS_FieldValues)
                    With EntityObject
                        ' num_doc is not sent; the Id returned by InsertinBook is what identifies
                        ' the new row.
                        Fields.Add(New CLS_FieldValues("HotelCode", .HotelCode, ModEnums.FieldType.Char))
                        Fields.Add(New CLS_FieldValues("UniqueID", .UniqueID, ModEnums.FieldType.Char))
                        Fields.Add(New CLS_FieldValues("MessageId", .MessageId, ModEnums.FieldType.Char))
                        Fields.Add(New CLS_FieldValues("Version", .Version, ModEnums.FieldType.Char))
                        Fields.Add(New CLS_FieldValues("TransactionIdentifier", .TransactionIdentifier, ModEnums.FieldType.Char))
                        Fields.Add(New CLS_FieldValues("MessageContentCode", .MessageContentCode, ModEnums.FieldType.Char))
                        ' Each field's type tells the helper how to treat its value: Char for
                        ' text, Fecha for the dates, Numerico for Estatus and Sync.
                        Fields.Add(New CLS_FieldValues("Start", .Start, ModEnums.FieldType.Fecha))
                        Fields.Add(New CLS_FieldValues("Endd", .Endd, ModEnums.FieldType.Fecha))
                        Fields.Add(New CLS_FieldValues("RatePlanCode", .RatePlanCode, ModEnums.FieldType.Char))
                        Fields.Add(New CLS_FieldValues("InvTypeCode", .InvTypeCode, ModEnums.FieldType.Char))
                        Fields.Add(New CLS_FieldValues("Mon", .Mon, ModEnums.FieldType.Char))
                        Fields.Add(New CLS_FieldValues("Tue", .Tue, ModEnums.FieldType.Char))
                        Fields.Add(New CLS_FieldValues("Weds", .Weds, ModEnums.FieldType.Char))
                        Fields.Add(New CLS_FieldValues("Thur", .Thur, ModEnums.FieldType.Char))
                        Fields.Add(New CLS_FieldValues("Fri", .Fri, ModEnums.FieldType.Char))
                        Fields.Add(New CLS_FieldValues("Sat", .Sat, ModEnums.FieldType.Char))
                        Fields.Add(New CLS_FieldValues("Sun", .Sun, ModEnums.FieldType.Char))
                        ' The restriction value goes to the column named by BookName, matching how
                        ' the read methods fetch it.
                        Fields.Add(New CLS_FieldValues(BookName, .Restriction, ModEnums.FieldType.Char))
                        Fields.Add(New CLS_FieldValues("Status", .Status, ModEnums.FieldType.Char))
                        Fields.Add(New CLS_FieldValues("Estatus", .Estatus, ModEnums.FieldType.Numerico))
                        Fields.Add(New CLS_FieldValues("Sync", .Sync, ModEnums.FieldType.Numerico))
                        Fields.Add(New CLS_FieldValues("SyncStart", .SyncStart, ModEnums.FieldType.Fecha))
                        Fields.Add(New CLS_FieldValues("SyncEndd", .SyncEndd, ModEnums.FieldType.Fecha))
                    End With
                    ' The third argument is passed as Nothing here and in Update.
                    Id = InsertinBook(BookName, Fields, Nothing, CONFIG.SystemConnectionString)
                Else
                    ' This message is wrapped by the catch block, so callers see it prefixed with
                    ' "CLS_RestrictionTCDAL.Insert: ".
                    Throw New Exception("No recibí el parámetro de .")
                End If
            Catch ex As Exception
                Dim msg As String = $"CLS_RestrictionTCDAL.Insert: {ex.Message}"
                Console.WriteLine(msg)
                Throw New Exception(msg)
                'Error al insertar datos.
            End Try

            ' The value returned is whatever InsertinBook returned.
            Return Id
        End Function

        ''' <summary>
        ''' Actualiza un registro en especifico en la base de datos.
        ''' </summary>
        ''' <param name="EntityObject">Objeto con datos a actuliazar.</param>
        ''' <returns>Numero de registros actualizados.</returns>
        Public Function Update(EntityObject As CLS_RestrictionTCINFO) As Integer
            ' Holds UpdateinBook's result, which the XML doc describes as the number of records
            ' updated.
            Dim RC As Integer
            Try
                ' A Nothing entity is reported the same way as in Insert.
                If (EntityObject IsNot Nothing) Then
                    With EntityObject
                        Dim Fields As New List(Of CLS_FieldValues)
                        With EntityObject
                            ' Unlike Insert, the key column num_doc is included in the field list
                            ' alongside the other columns.
                            Fields.Add(New CLS_FieldValues("num_doc", .Id, ModEnums.FieldType.Numerico))
                            Fields.Add(New CLS_FieldValues("HotelCode", .HotelCode, ModEnums.FieldType.Char))
                            Fields.Add(New CLS_FieldValues("UniqueID", .UniqueID, ModEnums.FieldType.Char))
                            Fields.Add(New CLS_FieldValues("MessageId", .MessageId, ModEnums.FieldType.Char))
                            Fields.Add(New CLS_FieldValues("Version", .Version, ModEnums.FieldType.Char))
                            Fields.Add(New CLS_FieldValues("TransactionIdentifier", .TransactionIdentifier, ModEnums.FieldType.Char))
                            Fields.Add(New CLS_FieldValues("MessageContentCode", .MessageContentCode, ModEnums.FieldType.Char))
                            Fields.Add(New CLS_FieldValues("Start", .Start, ModEnums.FieldType.Fecha))
                            Fields.Add(New CLS_FieldValues("Endd", .Endd, ModEnums.FieldType.Fecha))
                            Fields.Add(New CLS_FieldValues("RatePlanCode", .RatePlanCode, ModEnums.FieldType.Char))
                            Fields.Add(New CLS_FieldValues("InvTypeCode", .InvTypeCode, ModEnums.FieldType.Char))
                            Fields.Add(New CLS_FieldValues("Mon", .Mon, ModEnums.FieldType.Char))
                            Fields.Add(New CLS_FieldValues("Tue", .Tue, ModEnums.FieldType.Char))
                            Fields.Add(New CLS_FieldValues("Weds", .Weds, ModEnums.FieldType.Char))
                            Fields.Add(New CLS_FieldValues("Thur", .Thur, ModEnums.FieldType.Char))
                            Fields.Add(New CLS_FieldValues("Fri", .Fri, ModEnums.FieldType.Char))
                            Fields.Add(New CLS_FieldValues("Sat", .Sat, ModEnums.FieldType.Char))
                            Fields.Add(New CLS_FieldValues("Sun", .Sun, ModEnums.FieldType.Char))
                            Fields.Add(New CLS_FieldValues(BookName, .Restriction, ModEnums.FieldType.Char))
                            Fields.Add(New CLS_FieldValues("Status", .Status, ModEnums.FieldType.Char))
                            Fields.Add(New CLS_FieldValues("Estatus", .Estatus, ModEnums.FieldType.Numerico))
                            Fields.Add(New CLS_FieldValues("Sync", .Sync, ModEnums.FieldType.Numerico))
                            Fields.Add(New CLS_FieldValues("SyncStart", .SyncStart, ModEnums.FieldType.Fecha))
                            Fields.Add(New CLS_FieldValues("SyncEndd", .SyncEndd, ModEnums.FieldType.Fecha))
                        End With
                        ' The entity's Id is also passed separately as the record key, so the
                        ' entity must carry the Id of an existing row.
                        RC = UpdateinBook(BookName, Fields, Nothing, .Id, CONFIG.SystemConnectionString)
                    End With
                Else
                    ' Wrapped by the catch block with the "Update:" prefix.
                    Throw New Exception("No recibí el parámetro de .")
                End If
            Catch ex As Exception
                ' As in the other methods, only the message text is kept in the rethrown
                ' exception.
                Dim msg As String = $"CLS_RestrictionTCDAL.Update: {ex.Message}"
                Console.WriteLine(msg)
                Throw New Exception(msg)
                'Error al insertar datos.
            End Try

            ' Reached only when no exception was thrown.
            Return RC
        End Function

    End Class
End Namespace
