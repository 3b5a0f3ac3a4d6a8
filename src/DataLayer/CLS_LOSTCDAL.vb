' Reads and writes LOS records in a book-based store. The header table name is looked up at run
' time from BookName, rows are mapped column by column onto CLS_LOSTCINFO objects, and writes are
' packed as CLS_FieldValues lists handed to InsertinBook or UpdateinBook. GetEntityObject fetches
' one header row by NUM_DOC, and GetLOSPendiente fetches every header row with NUM_DOC and Estatus
' above zero, optionally for one hotel. All four methods use the system connection string and the
' same error handling: catch, prefix the message with class and method name, print it, then throw
' a new Exception.
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess

Namespace DataLayer
''' <summary>
''' Holds only constants, so each call resolves the table name and connection on its own and
''' instances keep no state between calls.
''' </summary>
Public Class CLS_LOSTCDAL
    
    ''' <summary>
    ''' Key for the book; GetHeaderTableName, InsertinBook and UpdateinBook all receive it, so
    ''' changing it redirects reads and writes together.
    ''' </summary>
    Public Const BookName As String = "LOS"
    Public Const SubSetName As String = "SubSet-LOS"
    Public Const HeaderTableName As String = "LOSENC"
    Public Const DetailTableName As String = "LOSDET"

    ''' <summary>
    ''' Returns a new CLS_LOSTCINFO even when no row matches, so callers get an object with default
    ''' property values instead of Nothing and should test a field rather than the reference.
    ''' </summary>
    Public Function GetEntityObject(ByVal Id As Integer) As CLS_LOSTCINFO
        Try
            'Obtenemos El nombre de la tabla para el Encabezado
            Dim strHeaderTableName As String = GetHeaderTableName(BookName, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            ' Id is an Integer, so the formatted filter is a plain number; for example, Id 57
            ' gives "where NUM_DOC = 57".
            Dim ObjDatatable As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where NUM_DOC = {1}", strHeaderTableName, Id), LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            Dim OBJSalida As New CLS_LOSTCINFO()

            'Recorremos el DataTable para llenar el objeto a regresar
            If ObjDatatable IsNot Nothing AndAlso ObjDatatable.Rows.Count > 0 Then
                ' This column-to-property mapping is repeated in GetLOSPendiente, and the same
                ' column names appear in Insert and Update, so a new column has to be added in all
                ' four places.
                With OBJSalida
                    ' IIf evaluates both branches and returns Object, so each assignment relies on
                    ' late-bound conversion to the property's type, and a DBNull column gives the
                    ' fallback value. Only row 0 is read; any further rows with the same NUM_DOC
                    ' are ignored.
                    .Id = IIf(IsDBNull(ObjDatatable.Rows(0)("num_doc")), "", ObjDatatable.Rows(0)("num_doc"))
                    ' HotelCode and UniqueID fall back to 0 when null, while the remaining columns
                    ' fall back to "".
                    .HotelCode = IIf(IsDBNull(ObjDatatable.Rows(0)("HotelCode")), 0, ObjDatatable.Rows(0)("HotelCode"))
                    .UniqueID = IIf(IsDBNull(ObjDatatable.Rows(0)("UniqueID")), 0, ObjDatatable.Rows(0)("UniqueID"))
                    .MessageId = IIf(IsDBNull(ObjDatatable.Rows(0)("MessageId")), "", ObjDatatable.Rows(0)("MessageId"))
                    .Version = IIf(IsDBNull(ObjDatatable.Rows(0)("Version")), "", ObjDatatable.Rows(0)("Version"))
                    .TransactionIdentifier = IIf(IsDBNull(ObjDatatable.Rows(0)("TransactionIdentifier")), "", ObjDatatable.Rows(0)("TransactionIdentifier"))
                    .MessageContentCode = IIf(IsDBNull(ObjDatatable.Rows(0)("MessageContentCode")), "", ObjDatatable.Rows(0)("MessageContentCode"))
                    .Start = IIf(IsDBNull(ObjDatatable.Rows(0)("Start")), "", ObjDatatable.Rows(0)("Start"))
                    .Endd = IIf(IsDBNull(ObjDatatable.Rows(0)("Endd")), "", ObjDatatable.Rows(0)("Endd"))
                    .RatePlanCode = IIf(IsDBNull(ObjDatatable.Rows(0)("RatePlanCode")), "", ObjDatatable.Rows(0)("RatePlanCode"))
                    .InvTypeCode = IIf(IsDBNull(ObjDatatable.Rows(0)("InvTypeCode")), "", ObjDatatable.Rows(0)("InvTypeCode"))
                    .Mon = IIf(IsDBNull(ObjDatatable.Rows(0)("Mon")), "", ObjDatatable.Rows(0)("Mon"))
                    .Tue = IIf(IsDBNull(ObjDatatable.Rows(0)("Tue")), "", ObjDatatable.Rows(0)("Tue"))
                    .Weds = IIf(IsDBNull(ObjDatatable.Rows(0)("Weds")), "", ObjDatatable.Rows(0)("Weds"))
                    .Thur = IIf(IsDBNull(ObjDatatable.Rows(0)("Thur")), "", ObjDatatable.Rows(0)("Thur"))
                    .Fri = IIf(IsDBNull(ObjDatatable.Rows(0)("Fri")), "", ObjDatatable.Rows(0)("Fri"))
                    .Sat = IIf(IsDBNull(ObjDatatable.Rows(0)("Sat")), "", ObjDatatable.Rows(0)("Sat"))
                    .Sun = IIf(IsDBNull(ObjDatatable.Rows(0)("Sun")), "", ObjDatatable.Rows(0)("Sun"))
                    .ArrivalDateBased = IIf(IsDBNull(ObjDatatable.Rows(0)("ArrivalDateBased")), "", ObjDatatable.Rows(0)("ArrivalDateBased"))
                    .MinMaxMessageType = IIf(IsDBNull(ObjDatatable.Rows(0)("MinMaxMessageType")), "", ObjDatatable.Rows(0)("MinMaxMessageType"))
                    .Time = IIf(IsDBNull(ObjDatatable.Rows(0)("Time")), "", ObjDatatable.Rows(0)("Time"))
                    .TimeUnit = IIf(IsDBNull(ObjDatatable.Rows(0)("TimeUnit")), "", ObjDatatable.Rows(0)("TimeUnit"))
                    .Estatus = IIf(IsDBNull(ObjDatatable.Rows(0)("Estatus")), "", ObjDatatable.Rows(0)("Estatus"))


                End With
            End If

            ' Reached with the filled object when a row was found, or with the untouched new
            ' object when the table was empty or Nothing.
            Return OBJSalida

        Catch ex As Exception
            Dim msg As String = String.Format("CLS_LOSTCDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(msg)
            ' The new Exception carries only the prefixed message text, not the original exception
            ' or its stack trace.
            Throw New Exception(msg)
        End Try
    End Function


    ''' <summary>
    ''' Pending here means NUM_DOC &gt; 0 and Estatus &gt; 0. An empty or blank HotelCode returns
    ''' such rows for every hotel, and a Nothing HotelCode fails at Trim and reaches the caller as a
    ''' wrapped exception.
    ''' </summary>
    Public Function GetLOSPendiente(ByVal HotelCode As String) As List(Of CLS_LOSTCINFO)
        Try
            'Obtenemos El nombre de la tabla para el Encabezado
            Dim strHeaderTableName As String = GetHeaderTableName(BookName, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            ' Trims the code and doubles single quotes before placing it in the filter; for
            ' example, " A'B " becomes "And HotelCode = 'A''B'". The leading And joins this
            ' fragment onto the fixed conditions of the query below.
            Dim strWhere As String = If(String.IsNullOrEmpty(HotelCode.Trim), "", String.Format("And HotelCode = '{0}'", HotelCode.Trim.Replace("'", "''")))
            ' The fragment follows the fixed conditions after a space, giving for example "...
            ' Estatus > 0 And HotelCode = 'H1'", or just the fixed conditions when no hotel is
            ' given.
            Dim ObjDatatable As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where NUM_DOC > 0 AND Estatus > 0 {1}", strHeaderTableName, strWhere), LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            Dim ListaSalida As New List(Of CLS_LOSTCINFO)()

            'Recorremos el DataTable para llenar el objeto a regresar
            If ObjDatatable IsNot Nothing AndAlso ObjDatatable.Rows.Count > 0 Then

                ' Each row gets its own new object, so list entries share no state; the mapping
                ' matches GetEntityObject property for property.
                For Each dr As DataRow In ObjDatatable.Rows
                    Dim OBJSalida As New CLS_LOSTCINFO()
                    With OBJSalida
                        .Id = IIf(IsDBNull(dr("num_doc")), "", dr("num_doc"))
                        .HotelCode = IIf(IsDBNull(dr("HotelCode")), 0, dr("HotelCode"))
                        .UniqueID = IIf(IsDBNull(dr("UniqueID")), 0, dr("UniqueID"))
                        .MessageId = IIf(IsDBNull(dr("MessageId")), "", dr("MessageId"))
                        .Version = IIf(IsDBNull(dr("Version")), "", dr("Version"))
                        .TransactionIdentifier = IIf(IsDBNull(dr("TransactionIdentifier")), "", dr("TransactionIdentifier"))
                        .MessageContentCode = IIf(IsDBNull(dr("MessageContentCode")), "", dr("MessageContentCode"))
                        .Start = IIf(IsDBNull(dr("Start")), "", dr("Start"))
                        .Endd = IIf(IsDBNull(dr("Endd")), "", dr("Endd"))
                        .RatePlanCode = IIf(IsDBNull(dr("RatePlanCode")), "", dr("RatePlanCode"))
                        .InvTypeCode = IIf(IsDBNull(dr("InvTypeCode")), "", dr("InvTypeCode"))
                        .Mon = IIf(IsDBNull(dr("Mon")), "", dr("Mon"))
                        .Tue = IIf(IsDBNull(dr("Tue")), "", dr("Tue"))
                        .Weds = IIf(IsDBNull(dr("Weds")), "", dr("Weds"))
                        .Thur = IIf(IsDBNull(dr("Thur")), "", dr("Thur"))
                        .Fri = IIf(IsDBNull(dr("Fri")), "", dr("Fri"))
                        .Sat = IIf(IsDBNull(dr("Sat")), "", dr("Sat"))
                        .Sun = IIf(IsDBNull(dr("Sun")), "", dr("Sun"))
                        .ArrivalDateBased = IIf(IsDBNull(dr("ArrivalDateBased")), "", dr("ArrivalDateBased"))
                        .MinMaxMessageType = IIf(IsDBNull(dr("MinMaxMessageType")), "", dr("MinMaxMessageType"))
                        .Time = IIf(IsDBNull(dr("Time")), "", dr("Time"))
                        .TimeUnit = IIf(IsDBNull(dr("TimeUnit")), "", dr("TimeUnit"))
                        .Estatus = IIf(IsDBNull(dr("Estatus")), "", dr("Estatus"))


                    End With
                    ' Rows are added in the order the DataTable returns them, and the query has no
                    ' ORDER BY.
                    ListaSalida.Add(OBJSalida)
                Next
            End If

            ' With no matching rows the result is an empty list, never Nothing.
            Return ListaSalida

        Catch ex As Exception
            Dim msg As String = String.Format("CLS_LOSTCDAL.GetLOSPendiente: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Builds the column list without num_doc, leaving the document number to InsertinBook, and
    ''' returns whatever Integer InsertinBook returns.
    ''' </summary>
    Public Function Insert(ByVal EntityObject As CLS_LOSTCINFO) As Integer
        Try
            ' A Nothing argument throws inside the Try, so the caller sees "CLS_LOSTCDAL.Insert:
            ' No recibí el parámetro de ." rather than the bare text.
            If EntityObject IsNot Nothing Then
                Dim lstFieldsValues As New List(Of CLS_FieldValues)
                With EntityObject
                    lstFieldsValues.Add(New CLS_FieldValues("HotelCode", .HotelCode, FieldType.Varchar))
                    lstFieldsValues.Add(New CLS_FieldValues("UniqueID", .UniqueID, FieldType.Varchar))
                    lstFieldsValues.Add(New CLS_FieldValues("MessageId", .MessageId, FieldType.Varchar))
                    lstFieldsValues.Add(New CLS_FieldValues("Version", .Version, FieldType.Varchar))
                    lstFieldsValues.Add(New CLS_FieldValues("TransactionIdentifier", .TransactionIdentifier, FieldType.Varchar))
                    lstFieldsValues.Add(New CLS_FieldValues("MessageContentCode", .MessageContentCode, FieldType.Varchar))
                    ' Start and Endd are the only columns tagged Fecha. Estatus is tagged
                    ' Numerico, and every other column, including the day columns Mon through Sun,
                    ' is tagged Varchar.
                    lstFieldsValues.Add(New CLS_FieldValues("Start", .Start, FieldType.Fecha))
                    lstFieldsValues.Add(New CLS_FieldValues("Endd", .Endd, FieldType.Fecha))
                    lstFieldsValues.Add(New CLS_FieldValues("RatePlanCode", .RatePlanCode, FieldType.Varchar))
                    lstFieldsValues.Add(New CLS_FieldValues("InvTypeCode", .InvTypeCode, FieldType.Varchar))
                    lstFieldsValues.Add(New CLS_FieldValues("Mon", .Mon, FieldType.Varchar))
                    lstFieldsValues.Add(New CLS_FieldValues("Tue", .Tue, FieldType.Varchar))
                    lstFieldsValues.Add(New CLS_FieldValues("Weds", .Weds, FieldType.Varchar))
                    lstFieldsValues.Add(New CLS_FieldValues("Thur", .Thur, FieldType.Varchar))
                    lstFieldsValues.Add(New CLS_FieldValues("Fri", .Fri, FieldType.Varchar))
                    lstFieldsValues.Add(New CLS_FieldValues("Sat", .Sat, FieldType.Varchar))
                    lstFieldsValues.Add(New CLS_FieldValues("Sun", .Sun, FieldType.Varchar))
                    lstFieldsValues.Add(New CLS_FieldValues("ArrivalDateBased", .ArrivalDateBased, FieldType.Varchar))
                    lstFieldsValues.Add(New CLS_FieldValues("MinMaxMessageType", .MinMaxMessageType, FieldType.Varchar))
                    lstFieldsValues.Add(New CLS_FieldValues("Time", .Time, FieldType.Varchar))
                    lstFieldsValues.Add(New CLS_FieldValues("TimeUnit", .TimeUnit, FieldType.Varchar))
                    ' GetLOSPendiente returns only rows whose Estatus is above zero, so writing 0
                    ' or a negative value here removes the record from that query.
                    lstFieldsValues.Add(New CLS_FieldValues("Estatus", .Estatus, FieldType.Numerico))
                End With
                ' The list order matches the column order above, and the connection is the same
                ' system connection string the read methods use.
                Return InsertinBook(BookName, lstFieldsValues, Nothing, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            Else
                Throw New Exception("No recibí el parámetro de .")
            End If
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_LOSTCDAL.Insert: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Sends the same column list as Insert with num_doc added first, and also passes
    ''' EntityObject.Id separately to UpdateinBook, so Id should hold the NUM_DOC of an existing
    ''' row, such as one read by GetEntityObject or GetLOSPendiente.
    ''' </summary>
    Public Function Update(ByVal EntityObject As CLS_LOSTCINFO) As Integer
        Try
            If EntityObject IsNot Nothing Then
                Dim lstFieldsValues As New List(Of CLS_FieldValues)
                With EntityObject
                    ' num_doc is tagged Numerico here, while GetEntityObject falls back to "" for
                    ' a null num_doc, so an Id that came from a null column goes out as that
                    ' fallback.
                    lstFieldsValues.Add(New CLS_FieldValues("num_doc", .Id, FieldType.Numerico))
                    lstFieldsValues.Add(New CLS_FieldValues("HotelCode", .HotelCode, FieldType.Varchar))
                    lstFieldsValues.Add(New CLS_FieldValues("UniqueID", .UniqueID, FieldType.Varchar))
                    lstFieldsValues.Add(New CLS_FieldValues("MessageId", .MessageId, FieldType.Varchar))
                    lstFieldsValues.Add(New CLS_FieldValues("Version", .Version, FieldType.Varchar))
                    lstFieldsValues.Add(New CLS_FieldValues("TransactionIdentifier", .TransactionIdentifier, FieldType.Varchar))
                    lstFieldsValues.Add(New CLS_FieldValues("MessageContentCode", .MessageContentCode, FieldType.Varchar))
                    lstFieldsValues.Add(New CLS_FieldValues("Start", .Start, FieldType.Fecha))
                    lstFieldsValues.Add(New CLS_FieldValues("Endd", .Endd, FieldType.Fecha))
                    lstFieldsValues.Add(New CLS_FieldValues("RatePlanCode", .RatePlanCode, FieldType.Varchar))
                    lstFieldsValues.Add(New CLS_FieldValues("InvTypeCode", .InvTypeCode, FieldType.Varchar))
                    lstFieldsValues.Add(New CLS_FieldValues("Mon", .Mon, FieldType.Varchar))
                    lstFieldsValues.Add(New CLS_FieldValues("Tue", .Tue, FieldType.Varchar))
                    lstFieldsValues.Add(New CLS_FieldValues("Weds", .Weds, FieldType.Varchar))
                    lstFieldsValues.Add(New CLS_FieldValues("Thur", .Thur, FieldType.Varchar))
                    lstFieldsValues.Add(New CLS_FieldValues("Fri", .Fri, FieldType.Varchar))
                    lstFieldsValues.Add(New CLS_FieldValues("Sat", .Sat, FieldType.Varchar))
                    lstFieldsValues.Add(New CLS_FieldValues("Sun", .Sun, FieldType.Varchar))
                    lstFieldsValues.Add(New CLS_FieldValues("ArrivalDateBased", .ArrivalDateBased, FieldType.Varchar))
                    lstFieldsValues.Add(New CLS_FieldValues("MinMaxMessageType", .MinMaxMessageType, FieldType.Varchar))
                    lstFieldsValues.Add(New CLS_FieldValues("Time", .Time, FieldType.Varchar))
                    lstFieldsValues.Add(New CLS_FieldValues("TimeUnit", .TimeUnit, FieldType.Varchar))
                    lstFieldsValues.Add(New CLS_FieldValues("Estatus", .Estatus, FieldType.Numerico))
                End With
                ' Returns whatever Integer UpdateinBook returns for this book, field list and Id.
                Return UpdateinBook(BookName, lstFieldsValues, Nothing, EntityObject.Id, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            Else
                ' As in Insert, this throw is caught below, so the caller sees the text prefixed
                ' with "CLS_LOSTCDAL.Update: ".
                Throw New Exception("No recibí el parámetro de .")
            End If
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_LOSTCDAL.Update: {0}", ex.Message)
            Console.WriteLine(msg)
            ' Like the other methods, this writes the prefixed message to the console before
            ' rethrowing, so every failure in this class is printed once per wrapping.
            Throw New Exception(msg)
        End Try
    End Function
End Class
End Namespace
