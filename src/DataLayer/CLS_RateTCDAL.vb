' Reads and writes rate records stored in the "Rate" book through the CoreFoundation eBOOK
' helpers. The read methods look up the physical header table name for the book, run a SELECT
' through SqlHelper, and map each row onto a CLS_RateTCINFO, putting a default in place of each
' DBNull. The write methods turn a CLS_RateTCINFO into a list of typed CLS_FieldValues and hand it
' to InsertinBook or UpdateinBook. Every method wraps its work in the same catch block: it
' prefixes the error message with the class and method name, prints it to the console and throws a
' new plain Exception. Only that message text is carried forward, since the caught exception is
' not attached.
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer

Namespace DataLayer
''' <summary>
''' Holds no instance state beyond its constants, so each call works on its own and needs no set-up
''' or order of calls. The connection string is read from [GLOBAL].CONFIG.SystemConnectionString on
''' every call.
''' </summary>
Public Class CLS_RateTCDAL

    ''' <summary>
    ''' Every helper call in this class keys on this book name: the header table lookup in the
    ''' reads, and InsertinBook and UpdateinBook in the writes. Changing it points both reads and
    ''' writes at a different book.
    ''' </summary>
    Public Const BookName As String = "Rate"
    Public Const SubSetName As String = "SubSet-Rate"
    Public Const HeaderTableName As String = "RateENC"
    Public Const DetailTableName As String = "RateDET"

    ''' <summary>
    ''' Returns the header row whose NUM_DOC equals Id. When no row matches, the result is a freshly
    ''' constructed CLS_RateTCINFO with its default property values, not Nothing, so callers cannot
    ''' test for Nothing to detect a missing record.
    ''' </summary>
    Public Function GetEntityObject(ByVal Id As Integer) As CLS_RateTCINFO
        Try
            ' The table name is resolved from the book at run time on every call, not taken from
            ' the HeaderTableName constant, so the query follows whatever table the book is mapped
            ' to.
            Dim _HeaderTableName As String = CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)
            ' Id is an Integer, so it is formatted straight into the SQL as a number with no
            ' quoting. For example, Id 42 gives "where NUM_DOC = 42".
            Dim _Datatable As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where NUM_DOC = {1}", _HeaderTableName, Id), [GLOBAL].CONFIG.SystemConnectionString)
            Dim _EntityObject As New CLS_RateTCINFO
            ' Either a Nothing table or zero rows skips the mapping entirely. If several rows
            ' share the NUM_DOC, only Rows(0) is read.
            If _Datatable IsNot Nothing AndAlso _Datatable.Rows.Count > 0 Then
                With _EntityObject
                    ' IIf returns Object and evaluates both of its branches, so the column is
                    ' always read. The result then goes through an implicit conversion to the
                    ' property's type. Identifier, code, date, weekday, unit and flag columns fall
                    ' back to "" when the column is DBNull.
                    .Id = IIf(IsDBNull(_Datatable.Rows(0)("num_doc")), "", _Datatable.Rows(0)("num_doc"))
                    .RatePlanCode = IIf(IsDBNull(_Datatable.Rows(0)("RatePlanCode")), "", _Datatable.Rows(0)("RatePlanCode"))
                    .InvTypeCode = IIf(IsDBNull(_Datatable.Rows(0)("InvTypeCode")), "", _Datatable.Rows(0)("InvTypeCode"))
                    .Start = IIf(IsDBNull(_Datatable.Rows(0)("Start")), "", _Datatable.Rows(0)("Start"))
                    .Endd = IIf(IsDBNull(_Datatable.Rows(0)("Endd")), "", _Datatable.Rows(0)("Endd"))
                    .Weds = IIf(IsDBNull(_Datatable.Rows(0)("Weds")), "", _Datatable.Rows(0)("Weds"))
                    .Tue = IIf(IsDBNull(_Datatable.Rows(0)("Tue")), "", _Datatable.Rows(0)("Tue"))
                    .Thur = IIf(IsDBNull(_Datatable.Rows(0)("Thur")), "", _Datatable.Rows(0)("Thur"))
                    .Sun = IIf(IsDBNull(_Datatable.Rows(0)("Sun")), "", _Datatable.Rows(0)("Sun"))
                    .Sat = IIf(IsDBNull(_Datatable.Rows(0)("Sat")), "", _Datatable.Rows(0)("Sat"))
                    .Mon = IIf(IsDBNull(_Datatable.Rows(0)("Mon")), "", _Datatable.Rows(0)("Mon"))
                    .Fri = IIf(IsDBNull(_Datatable.Rows(0)("Fri")), "", _Datatable.Rows(0)("Fri"))
                    .CurrencyCode = IIf(IsDBNull(_Datatable.Rows(0)("CurrencyCode")), "", _Datatable.Rows(0)("CurrencyCode"))
                    .UnitMultiplier = IIf(IsDBNull(_Datatable.Rows(0)("UnitMultiplier")), "", _Datatable.Rows(0)("UnitMultiplier"))
                    .RateTimeUnit = IIf(IsDBNull(_Datatable.Rows(0)("RateTimeUnit")), "", _Datatable.Rows(0)("RateTimeUnit"))
                    .Remove = IIf(IsDBNull(_Datatable.Rows(0)("Remove")), "", _Datatable.Rows(0)("Remove"))
                    .Delta = IIf(IsDBNull(_Datatable.Rows(0)("Delta")), "", _Datatable.Rows(0)("Delta"))
                    ' The four amount columns fall back to 0 rather than "". For example, a NULL
                    ' Tarifa1P yields Tarifa1P = 0.
                    .Tarifa1P = IIf(IsDBNull(_Datatable.Rows(0)("Tarifa1P")), 0, _Datatable.Rows(0)("Tarifa1P"))
                    .Tarifa2P = IIf(IsDBNull(_Datatable.Rows(0)("Tarifa2P")), 0, _Datatable.Rows(0)("Tarifa2P"))
                    .Extra = IIf(IsDBNull(_Datatable.Rows(0)("Extra")), 0, _Datatable.Rows(0)("Extra"))
                    .Child = IIf(IsDBNull(_Datatable.Rows(0)("Child")), 0, _Datatable.Rows(0)("Child"))
                End With
            End If
            ' Reached both after mapping a row and after finding none, so callers get an object in
            ' both cases.
            Return _EntityObject
        Catch ex As Exception
            ' Any failure, including a failed table-name lookup or a missing column during
            ' mapping, surfaces as "CLS_RateTCDAL.GetEntityObject: " followed by the original
            ' message.
            Dim _Mensaje As String = String.Format("CLS_RateTCDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(_Mensaje)
            Throw New Exception(_Mensaje)
        End Try
    End Function

    ''' <summary>
    ''' Returns every rate row for one rate plan with a positive NUM_DOC whose Remove flag is 0 or
    ''' NULL. The Delta flag is not filtered here, so both delta and non-delta rows come back. There
    ''' is no ORDER BY, so the list keeps whatever order the database returns.
    ''' </summary>
    Public Function GetRates(ByVal RatePlanCode As String) As List(Of CLS_RateTCINFO)
        Try
            Dim _HeaderTableName As String = CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)
            ' Single quotes in the plan code are doubled before it goes inside the SQL literal.
            ' For example, O'Hara becomes 'O''Hara'. ISNULL(Remove,0) makes a NULL flag count as
            ' not removed.
            Dim _Datatable As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where NUM_DOC > 0 AND RatePlanCode = '{1}' and isnull(Remove,0) = 0", _HeaderTableName, Replace(RatePlanCode, "'", "''")), [GLOBAL].CONFIG.SystemConnectionString)
            Dim _EntityObjects As New List(Of CLS_RateTCINFO)
            ' No matching rows gives an empty list, never Nothing.
            If _Datatable IsNot Nothing AndAlso _Datatable.Rows.Count > 0 Then
                For Each _DataRow As DataRow In _Datatable.Rows
                    Dim _EntityObject As New CLS_RateTCINFO
                    With _EntityObject
                        ' Same column-to-property mapping and DBNull fallbacks as in
                        ' GetEntityObject. Any change to the columns has to be made in all three
                        ' read methods.
                        .Id = IIf(IsDBNull(_DataRow("num_doc")), "", _DataRow("num_doc"))
                        .RatePlanCode = IIf(IsDBNull(_DataRow("RatePlanCode")), "", _DataRow("RatePlanCode"))
                        .InvTypeCode = IIf(IsDBNull(_DataRow("InvTypeCode")), "", _DataRow("InvTypeCode"))
                        .Start = IIf(IsDBNull(_DataRow("Start")), "", _DataRow("Start"))
                        .Endd = IIf(IsDBNull(_DataRow("Endd")), "", _DataRow("Endd"))
                        .Weds = IIf(IsDBNull(_DataRow("Weds")), "", _DataRow("Weds"))
                        .Tue = IIf(IsDBNull(_DataRow("Tue")), "", _DataRow("Tue"))
                        .Thur = IIf(IsDBNull(_DataRow("Thur")), "", _DataRow("Thur"))
                        .Sun = IIf(IsDBNull(_DataRow("Sun")), "", _DataRow("Sun"))
                        .Sat = IIf(IsDBNull(_DataRow("Sat")), "", _DataRow("Sat"))
                        .Mon = IIf(IsDBNull(_DataRow("Mon")), "", _DataRow("Mon"))
                        .Fri = IIf(IsDBNull(_DataRow("Fri")), "", _DataRow("Fri"))
                        .CurrencyCode = IIf(IsDBNull(_DataRow("CurrencyCode")), "", _DataRow("CurrencyCode"))
                        .UnitMultiplier = IIf(IsDBNull(_DataRow("UnitMultiplier")), "", _DataRow("UnitMultiplier"))
                        .RateTimeUnit = IIf(IsDBNull(_DataRow("RateTimeUnit")), "", _DataRow("RateTimeUnit"))
                        .Remove = IIf(IsDBNull(_DataRow("Remove")), "", _DataRow("Remove"))
                        .Delta = IIf(IsDBNull(_DataRow("Delta")), "", _DataRow("Delta"))
                        .Tarifa1P = IIf(IsDBNull(_DataRow("Tarifa1P")), 0, _DataRow("Tarifa1P"))
                        .Tarifa2P = IIf(IsDBNull(_DataRow("Tarifa2P")), 0, _DataRow("Tarifa2P"))
                        .Extra = IIf(IsDBNull(_DataRow("Extra")), 0, _DataRow("Extra"))
                        .Child = IIf(IsDBNull(_DataRow("Child")), 0, _DataRow("Child"))
                    End With
                    ' Each row gets its own CLS_RateTCINFO instance, so callers can change one
                    ' entry without affecting the others.
                    _EntityObjects.Add(_EntityObject)
                Next
            End If
            Return _EntityObjects
        Catch ex As Exception
            ' Both GetRates overloads use the same message prefix, so a logged failure does not
            ' show which overload raised it.
            Dim _Mensaje As String = String.Format("CLS_RateTCDAL.GetRates: {0}", ex.Message)
            Console.WriteLine(_Mensaje)
            Throw New Exception(_Mensaje)
        End Try
    End Function

    ''' <summary>
    ''' Same query as the single-argument overload, except that both flags must match exactly. With
    ''' (code, False, False), rows with Delta 1 are left out, whereas the single-argument overload
    ''' would include them.
    ''' </summary>
    Public Function GetRates(ByVal RatePlanCode As String, ByVal Remove As Boolean, ByVal Delta As Boolean) As List(Of CLS_RateTCINFO)
        Try
            Dim _HeaderTableName As String = CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)
            ' The Booleans become 1 or 0 and NULL flags count as 0. For example, Remove=True and
            ' Delta=False give "ISNULL(remove,0) = 1 and ISNULL(delta,0) = 0", so a row with a
            ' NULL Remove can match only when Remove is False.
            Dim _Datatable As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where NUM_DOC > 0 AND RatePlanCode = '{1}' and ISNULL(remove,0) = {2} and ISNULL(delta,0) = {3}", _HeaderTableName, Replace(RatePlanCode, "'", "''"), If(Remove, 1, 0), If(Delta, 1, 0)), [GLOBAL].CONFIG.SystemConnectionString)
            Dim _EntityObjects As New List(Of CLS_RateTCINFO)
            ' As in the other overload, no match gives an empty list.
            If _Datatable IsNot Nothing AndAlso _Datatable.Rows.Count > 0 Then
                For Each _DataRow As DataRow In _Datatable.Rows
                    Dim _EntityObject As New CLS_RateTCINFO
                    With _EntityObject
                        .Id = IIf(IsDBNull(_DataRow("num_doc")), "", _DataRow("num_doc"))
                        .RatePlanCode = IIf(IsDBNull(_DataRow("RatePlanCode")), "", _DataRow("RatePlanCode"))
                        .InvTypeCode = IIf(IsDBNull(_DataRow("InvTypeCode")), "", _DataRow("InvTypeCode"))
                        .Start = IIf(IsDBNull(_DataRow("Start")), "", _DataRow("Start"))
                        .Endd = IIf(IsDBNull(_DataRow("Endd")), "", _DataRow("Endd"))
                        .Weds = IIf(IsDBNull(_DataRow("Weds")), "", _DataRow("Weds"))
                        .Tue = IIf(IsDBNull(_DataRow("Tue")), "", _DataRow("Tue"))
                        .Thur = IIf(IsDBNull(_DataRow("Thur")), "", _DataRow("Thur"))
                        .Sun = IIf(IsDBNull(_DataRow("Sun")), "", _DataRow("Sun"))
                        .Sat = IIf(IsDBNull(_DataRow("Sat")), "", _DataRow("Sat"))
                        .Mon = IIf(IsDBNull(_DataRow("Mon")), "", _DataRow("Mon"))
                        .Fri = IIf(IsDBNull(_DataRow("Fri")), "", _DataRow("Fri"))
                        .CurrencyCode = IIf(IsDBNull(_DataRow("CurrencyCode")), "", _DataRow("CurrencyCode"))
                        .UnitMultiplier = IIf(IsDBNull(_DataRow("UnitMultiplier")), "", _DataRow("UnitMultiplier"))
                        .RateTimeUnit = IIf(IsDBNull(_DataRow("RateTimeUnit")), "", _DataRow("RateTimeUnit"))
                        .Remove = IIf(IsDBNull(_DataRow("Remove")), "", _DataRow("Remove"))
                        .Delta = IIf(IsDBNull(_DataRow("Delta")), "", _DataRow("Delta"))
                        .Tarifa1P = IIf(IsDBNull(_DataRow("Tarifa1P")), 0, _DataRow("Tarifa1P"))
                        .Tarifa2P = IIf(IsDBNull(_DataRow("Tarifa2P")), 0, _DataRow("Tarifa2P"))
                        .Extra = IIf(IsDBNull(_DataRow("Extra")), 0, _DataRow("Extra"))
                        .Child = IIf(IsDBNull(_DataRow("Child")), 0, _DataRow("Child"))
                    End With
                    ' Rows are appended in the order the database returned them.
                    _EntityObjects.Add(_EntityObject)
                Next
            End If
            Return _EntityObjects
        Catch ex As Exception
            Dim _Mensaje As String = String.Format("CLS_RateTCDAL.GetRates: {0}", ex.Message)
            Console.WriteLine(_Mensaje)
            Throw New Exception(_Mensaje)
        End Try
    End Function

    ''' <summary>
    ''' Builds the field list for a new record and returns whatever Integer InsertinBook returns.
    ''' num_doc is not in the list, so its value is left to InsertinBook.
    ''' </summary>
    Public Function Insert(ByVal EntityObject As CLS_RateTCINFO) As Integer
        Try
            If EntityObject IsNot Nothing Then
                ' Each CLS_FieldValues pairs a column name with a value and a FieldType tag. The
                ' tag tells the helper how to treat the value: text for codes, date for Start and
                ' Endd, numeric for the weekday and unit columns, boolean for Remove and Delta,
                ' and double for the amounts.
                Dim _Fields As New List(Of CLS_FieldValues)
                With EntityObject
                    _Fields.Add(New CLS_FieldValues("RatePlanCode", .RatePlanCode, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.TextField))
                    _Fields.Add(New CLS_FieldValues("InvTypeCode", .InvTypeCode, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.TextField))
                    _Fields.Add(New CLS_FieldValues("Start", .Start, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.DateField))
                    _Fields.Add(New CLS_FieldValues("Endd", .Endd, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.DateField))
                    _Fields.Add(New CLS_FieldValues("Weds", .Weds, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NumericField))
                    _Fields.Add(New CLS_FieldValues("Tue", .Tue, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NumericField))
                    _Fields.Add(New CLS_FieldValues("Thur", .Thur, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NumericField))
                    _Fields.Add(New CLS_FieldValues("Sun", .Sun, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NumericField))
                    _Fields.Add(New CLS_FieldValues("Sat", .Sat, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NumericField))
                    _Fields.Add(New CLS_FieldValues("Mon", .Mon, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NumericField))
                    _Fields.Add(New CLS_FieldValues("Fri", .Fri, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NumericField))
                    _Fields.Add(New CLS_FieldValues("CurrencyCode", .CurrencyCode, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.TextField))
                    _Fields.Add(New CLS_FieldValues("UnitMultiplier", .UnitMultiplier, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NumericField))
                    _Fields.Add(New CLS_FieldValues("RateTimeUnit", .RateTimeUnit, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NumericField))
                    _Fields.Add(New CLS_FieldValues("Remove", .Remove, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.BooleanField))
                    _Fields.Add(New CLS_FieldValues("Delta", .Delta, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.BooleanField))
                    _Fields.Add(New CLS_FieldValues("Tarifa1P", .Tarifa1P, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.DoubleField))
                    _Fields.Add(New CLS_FieldValues("Tarifa2P", .Tarifa2P, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.DoubleField))
                    _Fields.Add(New CLS_FieldValues("Extra", .Extra, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.DoubleField))
                    _Fields.Add(New CLS_FieldValues("Child", .Child, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.DoubleField))
                End With
                ' Passes Nothing as the third argument, as Update does, together with the book
                ' name and the system connection string.
                Return CoreFoundation.eBOOK.DataLayer.Functions.InsertinBook(BookName, _Fields, Nothing, [GLOBAL].CONFIG.SystemConnectionString)
            Else
                ' This throw happens inside the Try, so the Catch below rewraps it. A Nothing
                ' argument therefore surfaces with the "CLS_RateTCDAL.Insert: " prefix.
                Throw New Exception("No recibí el parámetro de .")
            End If
        Catch ex As Exception
            ' Every failure reaches the caller as a new plain Exception carrying only this message
            ' text.
            Dim _Mensaje As String = String.Format("CLS_RateTCDAL.Insert: {0}", ex.Message)
            Console.WriteLine(_Mensaje)
            Throw New Exception(_Mensaje)
        End Try
    End Function

    ''' <summary>
    ''' Writes every column of an existing record, identified by EntityObject.Id, and returns
    ''' whatever Integer UpdateinBook returns. All columns are sent, so any property left at its
    ''' default overwrites the stored value.
    ''' </summary>
    Public Function Update(ByVal EntityObject As CLS_RateTCINFO) As Integer
        Try
            If EntityObject IsNot Nothing Then
                ' The outer With keeps EntityObject in scope after the inner block closes, so .Id
                ' on the return line still resolves.
                With EntityObject
                    Dim _Fields As New List(Of CLS_FieldValues)
                    With EntityObject
                        ' Unlike Insert, the key column num_doc goes into the field list, tagged
                        ' DoubleField, and Id is also passed separately to UpdateinBook as the
                        ' record to change.
                        _Fields.Add(New CLS_FieldValues("num_doc", .Id, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.DoubleField))
                        _Fields.Add(New CLS_FieldValues("RatePlanCode", .RatePlanCode, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.TextField))
                        _Fields.Add(New CLS_FieldValues("InvTypeCode", .InvTypeCode, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.TextField))
                        _Fields.Add(New CLS_FieldValues("Start", .Start, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.DateField))
                        _Fields.Add(New CLS_FieldValues("Endd", .Endd, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.DateField))
                        _Fields.Add(New CLS_FieldValues("Weds", .Weds, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NumericField))
                        _Fields.Add(New CLS_FieldValues("Tue", .Tue, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NumericField))
                        _Fields.Add(New CLS_FieldValues("Thur", .Thur, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NumericField))
                        _Fields.Add(New CLS_FieldValues("Sun", .Sun, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NumericField))
                        _Fields.Add(New CLS_FieldValues("Sat", .Sat, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NumericField))
                        _Fields.Add(New CLS_FieldValues("Mon", .Mon, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NumericField))
                        _Fields.Add(New CLS_FieldValues("Fri", .Fri, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NumericField))
                        _Fields.Add(New CLS_FieldValues("CurrencyCode", .CurrencyCode, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.TextField))
                        _Fields.Add(New CLS_FieldValues("UnitMultiplier", .UnitMultiplier, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NumericField))
                        _Fields.Add(New CLS_FieldValues("RateTimeUnit", .RateTimeUnit, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NumericField))
                        ' Remove and Delta are written as booleans. These are the flags the
                        ' GetRates filters test through ISNULL, so setting Remove to true here
                        ' drops the row from the single-argument GetRates.
                        _Fields.Add(New CLS_FieldValues("Remove", .Remove, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.BooleanField))
                        _Fields.Add(New CLS_FieldValues("Delta", .Delta, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.BooleanField))
                        _Fields.Add(New CLS_FieldValues("Tarifa1P", .Tarifa1P, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.DoubleField))
                        _Fields.Add(New CLS_FieldValues("Tarifa2P", .Tarifa2P, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.DoubleField))
                        _Fields.Add(New CLS_FieldValues("Extra", .Extra, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.DoubleField))
                        _Fields.Add(New CLS_FieldValues("Child", .Child, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.DoubleField))
                    End With
                    ' The call result is returned from inside both the With block and the Try, so
                    ' nothing after it in the Try runs.
                    Return CoreFoundation.eBOOK.DataLayer.Functions.UpdateinBook(BookName, _Fields, Nothing, .Id, [GLOBAL].CONFIG.SystemConnectionString)
                End With
            Else
                ' As in Insert, a Nothing argument is caught below and rethrown with the method
                ' prefix.
                Throw New Exception("No recibí el parámetro de .")
            End If
        Catch ex As Exception
            ' The message begins with "CLS_RateTCDAL.Update: " and is printed to the console
            ' before being rethrown.
            Dim _Mensaje As String = String.Format("CLS_RateTCDAL.Update: {0}", ex.Message)
            Console.WriteLine(_Mensaje)
            Throw New Exception(_Mensaje)
        End Try
    End Function


End Class
End Namespace
