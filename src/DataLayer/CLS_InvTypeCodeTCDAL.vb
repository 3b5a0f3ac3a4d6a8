' Reads and writes records of the InvTypeCode book, whose header table name is resolved at run
' time by GetHeaderTableName from BookName. Lookup methods build SQL text with String.Format, pass
' string arguments through SqlText, run the query with SqlHelper.ExecuteDatatable against
' CONFIG.SystemConnectionString, and copy row columns onto CLS_InvTypeCodeTCINFO, using "" or 0 in
' place of DBNull. Insert and Update do not write SQL themselves; they hand field/value pairs to
' InsertinBook and UpdateinBook. Each public method catches any exception, writes a message
' prefixed with the class and method name to the console, and throws a new Exception that carries
' only that message.
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.EVRERA.DataAccess
Imports LORVAVEX.EVRERA.GLOBAL

Namespace DataLayer
Public Class CLS_InvTypeCodeTCDAL

    ''' <summary>
    ''' BookName is the key this class passes to GetHeaderTableName, InsertinBook and UpdateinBook,
    ''' so changing it changes which table every method reads and writes.
    ''' </summary>
    Public Const BookName As String = "InvTypeCode"
    Public Const SubSetName As String = "SubSet-InvTypeCode"
    Public Const HeaderTableName As String = "InvTypeCodeENC"
    Public Const DetailTableName As String = "InvTypeCodeDET"

    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a quoted SQL literal, and turns
    ''' Nothing into an empty string; for example O'Neil becomes O''Neil, giving Clave = 'O''Neil'.
    ''' </summary>
    Private Shared Function SqlText(Value As String) As String
        Return If(Value, "").Replace("'", "''")
    End Function

    Public Function GetEntityObject(Id As Integer) As CLS_InvTypeCodeTCINFO
        Try
            Dim sHeaderTable As String = GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
            ' Id is an Integer and is formatted unquoted, so NUM_DOC = 5. Unlike the other
            ' lookups, there is no num_doc > 0 filter here, so a zero or negative Id can still
            ' match a row.
            Dim dtBookData As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where NUM_DOC = {1}", sHeaderTable, Id), CONFIG.SystemConnectionString)

            ' The object is returned even when no row matches, so callers get a default instance
            ' rather than Nothing and must inspect its fields to detect "not found".
            Dim entityObject As New CLS_InvTypeCodeTCINFO


            ' Only the first row is mapped; any further matching rows are ignored.
            If dtBookData IsNot Nothing AndAlso dtBookData.Rows.Count > 0 Then
                ' IIf returns Object and evaluates both branches, so each value is converted to
                ' the property's type on assignment. Text columns fall back to "" when DBNull, and
                ' Total falls back to 0.
                entityObject.Id = IIf(IsDBNull(dtBookData.Rows(0)("num_doc")) = True, "", dtBookData.Rows(0)("num_doc"))
                entityObject.Clave = IIf(IsDBNull(dtBookData.Rows(0)("Clave")) = True, "", dtBookData.Rows(0)("Clave"))
                entityObject.Descripcion = IIf(IsDBNull(dtBookData.Rows(0)("Descripcion")) = True, "", dtBookData.Rows(0)("Descripcion"))
                entityObject.HotelCode = IIf(IsDBNull(dtBookData.Rows(0)("HotelCode")) = True, "", dtBookData.Rows(0)("HotelCode"))
                entityObject.Total = IIf(IsDBNull(dtBookData.Rows(0)("Total")) = True, 0, dtBookData.Rows(0)("Total"))
                entityObject.ClaveFront = IIf(IsDBNull(dtBookData.Rows(0)("ClaveFront")) = True, "", dtBookData.Rows(0)("ClaveFront"))

            End If

            Return entityObject
        Catch ex As Exception
            ' The method name in the prefix lets console output show which lookup failed. The new
            ' exception keeps only the text, not the original exception type.
            Dim sErrMessage As String = String.Format("CLS_InvTypeCodeTCDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(sErrMessage)
            Throw New Exception(sErrMessage)
        End Try
    End Function
    Public Function GetEntityObjectByClave(Clave As String) As CLS_InvTypeCodeTCINFO
        Try
            Dim sHeaderTable As String = GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
            ' num_doc > 0 limits the match to rows with positive document numbers. When several
            ' rows share the same Clave, the first one returned by the query is used.
            Dim dtBookData As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc > 0 and Clave = '{1}'", sHeaderTable, SqlText(Clave)), CONFIG.SystemConnectionString)

            Dim entityObject As New CLS_InvTypeCodeTCINFO

            If dtBookData IsNot Nothing AndAlso dtBookData.Rows.Count > 0 Then
                entityObject.Id = IIf(IsDBNull(dtBookData.Rows(0)("num_doc")) = True, "", dtBookData.Rows(0)("num_doc"))
                entityObject.Clave = IIf(IsDBNull(dtBookData.Rows(0)("Clave")) = True, "", dtBookData.Rows(0)("Clave"))
                entityObject.Descripcion = IIf(IsDBNull(dtBookData.Rows(0)("Descripcion")) = True, "", dtBookData.Rows(0)("Descripcion"))
                entityObject.HotelCode = IIf(IsDBNull(dtBookData.Rows(0)("HotelCode")) = True, "", dtBookData.Rows(0)("HotelCode"))
                entityObject.Total = IIf(IsDBNull(dtBookData.Rows(0)("Total")) = True, 0, dtBookData.Rows(0)("Total"))
                entityObject.ClaveFront = IIf(IsDBNull(dtBookData.Rows(0)("ClaveFront")) = True, "", dtBookData.Rows(0)("ClaveFront"))

            End If

            Return entityObject
        Catch ex As Exception
            Dim sErrMessage As String = String.Format("CLS_InvTypeCodeTCDAL.GetEntityObjectByClave: {0}", ex.Message)
            Console.WriteLine(sErrMessage)
            Throw New Exception(sErrMessage)
        End Try
    End Function

    Public Function GetEntityObjectByClaveFront(ClaveFront As String) As CLS_InvTypeCodeTCINFO
        Try
            Dim sHeaderTable As String = GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
            ' Same lookup as by Clave, but matched on the ClaveFront column.
            Dim dtBookData As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc > 0 and ClaveFront = '{1}'", sHeaderTable, SqlText(ClaveFront)), CONFIG.SystemConnectionString)

            Dim entityObject As New CLS_InvTypeCodeTCINFO

            If dtBookData IsNot Nothing AndAlso dtBookData.Rows.Count > 0 Then
                entityObject.Id = IIf(IsDBNull(dtBookData.Rows(0)("num_doc")) = True, "", dtBookData.Rows(0)("num_doc"))
                entityObject.Clave = IIf(IsDBNull(dtBookData.Rows(0)("Clave")) = True, "", dtBookData.Rows(0)("Clave"))
                entityObject.Descripcion = IIf(IsDBNull(dtBookData.Rows(0)("Descripcion")) = True, "", dtBookData.Rows(0)("Descripcion"))
                entityObject.HotelCode = IIf(IsDBNull(dtBookData.Rows(0)("HotelCode")) = True, "", dtBookData.Rows(0)("HotelCode"))
                entityObject.Total = IIf(IsDBNull(dtBookData.Rows(0)("Total")) = True, 0, dtBookData.Rows(0)("Total"))
                entityObject.ClaveFront = IIf(IsDBNull(dtBookData.Rows(0)("ClaveFront")) = True, "", dtBookData.Rows(0)("ClaveFront"))

            End If

            Return entityObject
        Catch ex As Exception
            Dim sErrMessage As String = String.Format("CLS_InvTypeCodeTCDAL.GetEntityObjectByClaveFront: {0}", ex.Message)
            Console.WriteLine(sErrMessage)
            Throw New Exception(sErrMessage)
        End Try
    End Function

    ''' <summary>
    ''' True as soon as at least one row with a positive num_doc has both this HotelCode and this
    ''' Clave; the row contents are not read.
    ''' </summary>
    Public Function InvTypeCodeExists(HotelCode As String, InvTypeCode As String) As Boolean
        Try
            Dim sHeaderTable As String = GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
            Dim dtBookData As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where NUM_DOC > 0 AND HotelCode = '{1}' AND Clave = '{2}'", sHeaderTable, SqlText(HotelCode), SqlText(InvTypeCode)), CONFIG.SystemConnectionString)

            If dtBookData IsNot Nothing AndAlso dtBookData.Rows.Count > 0 Then
                Return True
            End If

            Return False
        Catch ex As Exception
            Dim sErrMessage As String = String.Format("CLS_InvTypeCodeTCDAL.InvTypeCodeExists: {0}", ex.Message)
            Console.WriteLine(sErrMessage)
            Throw New Exception(sErrMessage)
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever InsertinBook returns. Unlike Update, num_doc is not among the fields sent.
    ''' </summary>
    Public Function Insert(EntityObject As CLS_InvTypeCodeTCINFO) As Integer
        Try
            If EntityObject IsNot Nothing Then

                Dim sFieldValues As New List(Of CLS_FieldValues)
                With EntityObject
                    sFieldValues.Add(New CLS_FieldValues("HotelCode", .HotelCode))
                    sFieldValues.Add(New CLS_FieldValues("Clave", .Clave))
                    sFieldValues.Add(New CLS_FieldValues("Descripcion", .Descripcion))

                    ' Total is converted to text with CStr and tagged ftNumber, while the text
                    ' fields use the constructor without a field type.
                    sFieldValues.Add(New CLS_FieldValues("Total", CStr(.Total), eBOOK.DataLayer.ModEnums.FieldType.ftNumber))

                    sFieldValues.Add(New CLS_FieldValues("ClaveFront", .ClaveFront))

                End With

                Return eBOOK.DataLayer.Functions.InsertinBook(BookName, sFieldValues, Nothing, CONFIG.SystemConnectionString)
            Else
                ' A Nothing entity lands in the Catch below, so callers see
                ' "CLS_InvTypeCodeTCDAL.Insert: " followed by this message.
                Throw New Exception("No recibí el parámetro de .")
            End If

        Catch ex As Exception
            Dim sErrMessage As String = String.Format("CLS_InvTypeCodeTCDAL.Insert: {0}", ex.Message)
            Console.WriteLine(sErrMessage)
            Throw New Exception(sErrMessage)
        End Try
    End Function

    Public Function Update(EntityObject As CLS_InvTypeCodeTCINFO) As Integer
        Try
            If EntityObject IsNot Nothing Then
                ' The Id is copied before the field list is built; it is both sent as the num_doc
                ' field and passed separately to UpdateinBook.
                Dim Id As Integer = EntityObject.Id

                Dim sFieldValues As New List(Of CLS_FieldValues)
                With EntityObject
                    ' num_doc is tagged ftNumber like Total, so both numeric columns go through
                    ' CStr before being sent.
                    sFieldValues.Add(New CLS_FieldValues("num_doc", CStr(.Id), eBOOK.DataLayer.ModEnums.FieldType.ftNumber))

                    sFieldValues.Add(New CLS_FieldValues("HotelCode", .HotelCode))
                    sFieldValues.Add(New CLS_FieldValues("Clave", .Clave))
                    sFieldValues.Add(New CLS_FieldValues("Descripcion", .Descripcion))

                    sFieldValues.Add(New CLS_FieldValues("Total", CStr(.Total), eBOOK.DataLayer.ModEnums.FieldType.ftNumber))

                    sFieldValues.Add(New CLS_FieldValues("ClaveFront", .ClaveFront))

                End With

                ' All five data fields are sent on every call, so any property left empty on the
                ' entity overwrites the stored value.
                Return eBOOK.DataLayer.Functions.UpdateinBook(BookName, sFieldValues, Nothing, Id, CONFIG.SystemConnectionString)
            Else
                ' As in Insert, this is wrapped by the Catch and rethrown with the Update prefix.
                Throw New Exception("No recibí el parámetro de .")
            End If

        Catch ex As Exception
            Dim sErrMessage As String = String.Format("CLS_InvTypeCodeTCDAL.Update: {0}", ex.Message)
            Console.WriteLine(sErrMessage)
            Throw New Exception(sErrMessage)
        End Try
    End Function

    ''' <summary>
    ''' Returns every row with a positive num_doc for the hotel, in the order the query returns
    ''' them. It returns an empty list, never Nothing, when no rows match.
    ''' </summary>
    Public Function GetEntityObjectByHotelCode(HotelCode As String) As List(Of CLS_InvTypeCodeTCINFO)
        Try
            Dim sHeaderTable As String = GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
            Dim dtBookData As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where NUM_DOC > 0 AND HotelCode = '{1}' ", sHeaderTable, SqlText(HotelCode)), CONFIG.SystemConnectionString)

            Dim ListEntity As New List(Of CLS_InvTypeCodeTCINFO)
            If dtBookData IsNot Nothing AndAlso dtBookData.Rows.Count > 0 Then

                For Each row As DataRow In dtBookData.Rows
                    Dim entityObject As New CLS_InvTypeCodeTCINFO
                    ' Uses the same DBNull fallbacks as the single-record lookups, so records from
                    ' either path are filled the same way.
                    entityObject.Id = IIf(IsDBNull(row("num_doc")) = True, "", row("num_doc"))
                    entityObject.Clave = IIf(IsDBNull(row("Clave")) = True, "", row("Clave"))
                    entityObject.Descripcion = IIf(IsDBNull(row("Descripcion")) = True, "", row("Descripcion"))
                    entityObject.HotelCode = IIf(IsDBNull(row("HotelCode")) = True, "", row("HotelCode"))
                    entityObject.Total = IIf(IsDBNull(row("Total")) = True, 0, row("Total"))
                    entityObject.ClaveFront = IIf(IsDBNull(row("ClaveFront")) = True, "", row("ClaveFront"))

                    ListEntity.Add(entityObject)
                Next

            End If

            Return ListEntity
        Catch ex As Exception
            Dim sErrMessage As String = String.Format("CLS_InvTypeCodeTCDAL.GetEntityObjectByHotelCode: {0}", ex.Message)
            Console.WriteLine(sErrMessage)
            Throw New Exception(sErrMessage)
        End Try
    End Function
End Class
End Namespace
