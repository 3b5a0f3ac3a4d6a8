' Reads and writes rate plan header records stored under the "RatePlan" book, in a table whose
' name is looked up on every call through GetHeaderTableName. The read methods build SQL text,
' escaping string values with SqlText, and copy the first matching row or every matching row into
' CLS_RatePlanTCINFO objects, putting a fixed default in place of each DBNull column. Insert and
' Update instead turn an entity into a list of CLS_FieldValues column/value pairs and pass it to
' InsertinBook or UpdateinBook with no detail list. The class keeps no instance state, so calls
' can come in any order. Every public method catches any failure, writes a message prefixed with
' the class and method name to the console, and throws a new Exception carrying only that text.
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Imports System.Data.SqlClient

Namespace DataLayer

    Public Class CLS_RatePlanTCDAL
        ''' <summary>
        ''' Book key passed to GetHeaderTableName, InsertinBook and UpdateinBook; changing it sends
        ''' every read and write in this class to a different book.
        ''' </summary>
        Public Const BookName As String = "RatePlan"
        Public Const SubSetName As String = "SubSet-RatePlan"
        Public Const HeaderTableName As String = "RatePlanENC"
        Public Const DetailTableName As String = "RatePlanDET"

        ''' <summary>
        ''' Doubles each single quote so the value can be placed inside a '...' SQL literal, and
        ''' turns Nothing into an empty string. For example, O'Hara becomes O''Hara, so the query
        ''' text reads 'O''Hara'. A Nothing argument therefore matches only rows whose column holds
        ''' an empty string.
        ''' </summary>
        Private Shared Function SqlText(Value As String) As String
            Return If(Value, "").Replace("'", "''")
        End Function

        '
        '   Methods
        '			
        Public Function GetEntityObject(Id As Integer) As CLS_RatePlanTCINFO
            ' Any exception from the table lookup, the query or the row mapping goes to the single
            ' Catch below.
            Try
                ' The physical header table is resolved from the book name on every call, so each
                ' read costs one extra database round trip before the query itself runs.
                Dim HeaderTable As String = eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
                ' Id is an Integer, so String.Format writes it as a bare numeric literal and no
                ' quoting or escaping is needed. If more than one row shares the number, only the
                ' first row returned is mapped.
                Dim qHeader As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where NUM_DOC = {1}", HeaderTable, Id), CONFIG.SystemConnectionString)
                Dim EntityObject As New CLS_RatePlanTCINFO
                ' When no row matches, the method still returns a freshly constructed
                ' CLS_RatePlanTCINFO holding its default property values rather than Nothing, so a
                ' caller checking for a missing record must look at its fields.
                If qHeader IsNot Nothing AndAlso qHeader.Rows.Count > 0 Then
                    With EntityObject
                        ' IIf evaluates both branches, which is harmless here because reading a
                        ' DataRow item has no side effects. The DBNull defaults are "" for most
                        ' columns, 0 for HotelCode, Estatus and Sync, and Now for SyncStart and
                        ' SyncEndd.
                        .Id = IIf(IsDBNull(qHeader.Rows(0).Item("num_doc")), "", qHeader.Rows(0).Item("num_doc"))
                        ' HotelCode defaults to 0 on DBNull even though the other lookups compare
                        ' it as a quoted text value.
                        .HotelCode = IIf(IsDBNull(qHeader.Rows(0).Item("HotelCode")), 0, qHeader.Rows(0).Item("HotelCode"))
                        .MessageId = IIf(IsDBNull(qHeader.Rows(0).Item("MessageId")), "", qHeader.Rows(0).Item("MessageId"))
                        .Version = IIf(IsDBNull(qHeader.Rows(0).Item("Version")), "", qHeader.Rows(0).Item("Version"))
                        .MessageContentCode = IIf(IsDBNull(qHeader.Rows(0).Item("MessageContentCode")), "", qHeader.Rows(0).Item("MessageContentCode"))
                        .RatePlanNotifType = IIf(IsDBNull(qHeader.Rows(0).Item("RatePlanNotifType")), "", qHeader.Rows(0).Item("RatePlanNotifType"))
                        .RestrictedDisplayIndicator = IIf(IsDBNull(qHeader.Rows(0).Item("RestrictedDisplayIndicator")), "", qHeader.Rows(0).Item("RestrictedDisplayIndicator"))
                        .RatePlanCode = IIf(IsDBNull(qHeader.Rows(0).Item("RatePlanCode")), "", qHeader.Rows(0).Item("RatePlanCode"))
                        .RatePlanCategory = IIf(IsDBNull(qHeader.Rows(0).Item("RatePlanCategory")), "", qHeader.Rows(0).Item("RatePlanCategory"))
                        .Start = IIf(IsDBNull(qHeader.Rows(0).Item("Start")), "", qHeader.Rows(0).Item("Start"))
                        .Endd = IIf(IsDBNull(qHeader.Rows(0).Item("Endd")), "", qHeader.Rows(0).Item("Endd"))
                        .CurrencyCode = IIf(IsDBNull(qHeader.Rows(0).Item("CurrencyCode")), "", qHeader.Rows(0).Item("CurrencyCode"))
                        .RatePlanStatusType = IIf(IsDBNull(qHeader.Rows(0).Item("RatePlanStatusType")), "", qHeader.Rows(0).Item("RatePlanStatusType"))
                        .MarketCode = IIf(IsDBNull(qHeader.Rows(0).Item("MarketCode")), "", qHeader.Rows(0).Item("MarketCode"))
                        .IsCommissionable = IIf(IsDBNull(qHeader.Rows(0).Item("IsCommissionable")), "", qHeader.Rows(0).Item("IsCommissionable"))
                        .RatePlanQualifier = IIf(IsDBNull(qHeader.Rows(0).Item("RatePlanQualifier")), "", qHeader.Rows(0).Item("RatePlanQualifier"))
                        .Amount = IIf(IsDBNull(qHeader.Rows(0).Item("Amount")), "", qHeader.Rows(0).Item("Amount"))
                        .IsPercent = IIf(IsDBNull(qHeader.Rows(0).Item("IsPercent")), "", qHeader.Rows(0).Item("IsPercent"))
                        .DescriptionS = IIf(IsDBNull(qHeader.Rows(0).Item("DescriptionS")), "", qHeader.Rows(0).Item("DescriptionS"))
                        .DescriptionSText = IIf(IsDBNull(qHeader.Rows(0).Item("DescriptionSText")), "", qHeader.Rows(0).Item("DescriptionSText"))
                        .DescriptionL = IIf(IsDBNull(qHeader.Rows(0).Item("DescriptionL")), "", qHeader.Rows(0).Item("DescriptionL"))
                        .DescriptionLText = IIf(IsDBNull(qHeader.Rows(0).Item("DescriptionLText")), "", qHeader.Rows(0).Item("DescriptionLText"))
                        ' Estatus feeds the "Estatus > 0" filter in GetRatePlanPendiente, so a
                        ' DBNull here maps to 0, the value that filter leaves out.
                        .Estatus = IIf(IsDBNull(qHeader.Rows(0).Item("Estatus")), 0, qHeader.Rows(0).Item("Estatus"))
                        .RateList = IIf(IsDBNull(qHeader.Rows(0).Item("RateList")), "", qHeader.Rows(0).Item("RateList"))
                        .Sync = IIf(IsDBNull(qHeader.Rows(0).Item("Sync")), 0, qHeader.Rows(0).Item("Sync"))
                        ' A DBNull SyncStart or SyncEndd becomes the current time at the moment of
                        ' reading, so two reads of the same row can return different values.
                        .SyncStart = IIf(IsDBNull(qHeader.Rows(0).Item("SyncStart")), Now, qHeader.Rows(0).Item("SyncStart"))
                        .SyncEndd = IIf(IsDBNull(qHeader.Rows(0).Item("SyncEndd")), Now, qHeader.Rows(0).Item("SyncEndd"))
                        .CveAge = IIf(IsDBNull(qHeader.Rows(0).Item("CveAge")), "", qHeader.Rows(0).Item("CveAge"))
                        .CveCia = IIf(IsDBNull(qHeader.Rows(0).Item("CveCia")), "", qHeader.Rows(0).Item("CveCia"))
                    End With
                End If
                ' This point is reached whether or not a row was found.
                Return EntityObject
            Catch ex As Exception
                ' NameOf gives "GetEntityObject" for both overloads, so the message does not say
                ' which one failed. The new exception keeps only this text, without the original
                ' exception or its stack trace.
                Dim msg As String = $"{NameOf(CLS_RatePlanTCDAL)}.{NameOf(GetEntityObject)}: {ex.Message}"
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function
        ''' <summary>
        ''' Looks a rate plan up by hotel and rate plan code. NUM_DOC &gt; 0 leaves out rows whose
        ''' document number is zero or negative. The query has no ORDER BY, so when several rows
        ''' match, SQL Server does not define which one comes first and is mapped.
        ''' </summary>
        Public Function GetEntityObject(HotelCode As String, RatePlanCode As String) As CLS_RatePlanTCINFO
            Try
                Dim HeaderTable As String = eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
                ' Both codes pass through SqlText before going into quoted literals. A Nothing
                ' code becomes '' and so matches only empty values.
                Dim qHeader As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where NUM_DOC > 0 and HotelCode = '{1}' and RatePlanCode = '{2}'", HeaderTable, SqlText(HotelCode), SqlText(RatePlanCode)), CONFIG.SystemConnectionString)
                Dim EntityObject As New CLS_RatePlanTCINFO
                ' The mapping and its DBNull defaults are the same as in the Id overload, so a
                ' change to a column here usually has to be repeated there and in
                ' GetRatePlanPendiente.
                If qHeader IsNot Nothing AndAlso qHeader.Rows.Count > 0 Then
                    With EntityObject
                        .Id = IIf(IsDBNull(qHeader.Rows(0).Item("num_doc")), "", qHeader.Rows(0).Item("num_doc"))
                        .HotelCode = IIf(IsDBNull(qHeader.Rows(0).Item("HotelCode")), 0, qHeader.Rows(0).Item("HotelCode"))
                        .MessageId = IIf(IsDBNull(qHeader.Rows(0).Item("MessageId")), "", qHeader.Rows(0).Item("MessageId"))
                        .Version = IIf(IsDBNull(qHeader.Rows(0).Item("Version")), "", qHeader.Rows(0).Item("Version"))
                        .MessageContentCode = IIf(IsDBNull(qHeader.Rows(0).Item("MessageContentCode")), "", qHeader.Rows(0).Item("MessageContentCode"))
                        .RatePlanNotifType = IIf(IsDBNull(qHeader.Rows(0).Item("RatePlanNotifType")), "", qHeader.Rows(0).Item("RatePlanNotifType"))
                        .RestrictedDisplayIndicator = IIf(IsDBNull(qHeader.Rows(0).Item("RestrictedDisplayIndicator")), "", qHeader.Rows(0).Item("RestrictedDisplayIndicator"))
                        .RatePlanCode = IIf(IsDBNull(qHeader.Rows(0).Item("RatePlanCode")), "", qHeader.Rows(0).Item("RatePlanCode"))
                        .RatePlanCategory = IIf(IsDBNull(qHeader.Rows(0).Item("RatePlanCategory")), "", qHeader.Rows(0).Item("RatePlanCategory"))
                        .Start = IIf(IsDBNull(qHeader.Rows(0).Item("Start")), "", qHeader.Rows(0).Item("Start"))
                        .Endd = IIf(IsDBNull(qHeader.Rows(0).Item("Endd")), "", qHeader.Rows(0).Item("Endd"))
                        .CurrencyCode = IIf(IsDBNull(qHeader.Rows(0).Item("CurrencyCode")), "", qHeader.Rows(0).Item("CurrencyCode"))
                        .RatePlanStatusType = IIf(IsDBNull(qHeader.Rows(0).Item("RatePlanStatusType")), "", qHeader.Rows(0).Item("RatePlanStatusType"))
                        .MarketCode = IIf(IsDBNull(qHeader.Rows(0).Item("MarketCode")), "", qHeader.Rows(0).Item("MarketCode"))
                        .IsCommissionable = IIf(IsDBNull(qHeader.Rows(0).Item("IsCommissionable")), "", qHeader.Rows(0).Item("IsCommissionable"))
                        .RatePlanQualifier = IIf(IsDBNull(qHeader.Rows(0).Item("RatePlanQualifier")), "", qHeader.Rows(0).Item("RatePlanQualifier"))
                        .Amount = IIf(IsDBNull(qHeader.Rows(0).Item("Amount")), "", qHeader.Rows(0).Item("Amount"))
                        .IsPercent = IIf(IsDBNull(qHeader.Rows(0).Item("IsPercent")), "", qHeader.Rows(0).Item("IsPercent"))
                        .DescriptionS = IIf(IsDBNull(qHeader.Rows(0).Item("DescriptionS")), "", qHeader.Rows(0).Item("DescriptionS"))
                        .DescriptionSText = IIf(IsDBNull(qHeader.Rows(0).Item("DescriptionSText")), "", qHeader.Rows(0).Item("DescriptionSText"))
                        .DescriptionL = IIf(IsDBNull(qHeader.Rows(0).Item("DescriptionL")), "", qHeader.Rows(0).Item("DescriptionL"))
                        .DescriptionLText = IIf(IsDBNull(qHeader.Rows(0).Item("DescriptionLText")), "", qHeader.Rows(0).Item("DescriptionLText"))
                        .Estatus = IIf(IsDBNull(qHeader.Rows(0).Item("Estatus")), 0, qHeader.Rows(0).Item("Estatus"))
                        .RateList = IIf(IsDBNull(qHeader.Rows(0).Item("RateList")), "", qHeader.Rows(0).Item("RateList"))
                        .Sync = IIf(IsDBNull(qHeader.Rows(0).Item("Sync")), 0, qHeader.Rows(0).Item("Sync"))
                        .SyncStart = IIf(IsDBNull(qHeader.Rows(0).Item("SyncStart")), Now, qHeader.Rows(0).Item("SyncStart"))
                        .SyncEndd = IIf(IsDBNull(qHeader.Rows(0).Item("SyncEndd")), Now, qHeader.Rows(0).Item("SyncEndd"))
                        .CveAge = IIf(IsDBNull(qHeader.Rows(0).Item("CveAge")), "", qHeader.Rows(0).Item("CveAge"))
                        .CveCia = IIf(IsDBNull(qHeader.Rows(0).Item("CveCia")), "", qHeader.Rows(0).Item("CveCia"))
                    End With
                End If
                ' A lookup that finds nothing returns a default-filled object, not Nothing.
                Return EntityObject
            Catch ex As Exception
                Dim msg As String = $"{NameOf(CLS_RatePlanTCDAL)}.{NameOf(GetEntityObject)}: {ex.Message}"
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function
        ''' <summary>
        ''' Uses the same filter as the code-based GetEntityObject overload and answers True when at
        ''' least one row matches. Duplicate rows still give True. It selects every column even
        ''' though only the row count is read.
        ''' </summary>
        Public Function RatePlanExists(HotelCode As String, RatePlanCode As String) As Boolean
            Try
                Dim HeaderTable As String = eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
                ' The keyword case differs from the overload's query, but the condition is the
                ' same.
                Dim qHeader As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where NUM_DOC > 0 AND HotelCode = '{1}' AND RatePlanCode = '{2}'", HeaderTable, SqlText(HotelCode), SqlText(RatePlanCode)), CONFIG.SystemConnectionString)
                ' A Nothing table and an empty table both give False.
                If qHeader IsNot Nothing AndAlso qHeader.Rows.Count > 0 Then
                    Return True
                Else
                    Return False
                End If

            Catch ex As Exception
                Dim msg As String = $"{NameOf(CLS_RatePlanTCDAL)}.{NameOf(RatePlanExists)}: {ex.Message}"
                Console.WriteLine(msg)
                ' A database failure raises an exception instead of returning False, so callers
                ' cannot treat an error as "not found".
                Throw New Exception(msg)
            End Try

        End Function
        ''' <summary>
        ''' Returns every header row with a positive document number and a positive Estatus,
        ''' optionally limited to one hotel. The name reads as "pending" and the query takes Estatus
        ''' &gt; 0 to mean that.
        ''' </summary>
        Public Function GetRatePlanPendiente(HotelCode As String) As List(Of CLS_RatePlanTCINFO)
            Try
                Dim HeaderTable As String = eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
                ' A blank or whitespace-only HotelCode adds no filter, so rows from all hotels
                ' come back. Otherwise the trimmed value is escaped and appended; for example " H1
                ' " gives And HotelCode = 'H1'. HotelCode.Trim is called before the emptiness
                ' test, so a Nothing argument throws and ends up in the Catch.
                Dim WhereHotelCode As String = If(String.IsNullOrEmpty(HotelCode.Trim), "", String.Format("And HotelCode = '{0}'", SqlText(HotelCode.Trim)))

                ' The {1} slot follows a space in the format string, so the hotel clause joins the
                ' WHERE condition correctly, and when it is empty the query simply ends after
                ' Estatus > 0.
                Dim qHeader As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where NUM_DOC > 0 AND Estatus > 0 {1}", HeaderTable, WhereHotelCode), CONFIG.SystemConnectionString)
                ' The list is created before the query result is checked, so no matching rows
                ' yields an empty list, never Nothing.
                Dim EntityObjectList As New List(Of CLS_RatePlanTCINFO)
                If qHeader IsNot Nothing AndAlso qHeader.Rows.Count > 0 Then
                    ' One entity per row, added in the order the rows were returned; the query
                    ' imposes no ordering.
                    For Each dr As DataRow In qHeader.Rows
                        Dim EntityObject As New CLS_RatePlanTCINFO
                        With EntityObject
                            ' The per-column mapping and DBNull defaults match the single-record
                            ' readers, here applied to each row in turn.
                            .Id = IIf(IsDBNull(dr("num_doc")), "", dr("num_doc"))
                            .HotelCode = IIf(IsDBNull(dr("HotelCode")), 0, dr("HotelCode"))
                            .MessageId = IIf(IsDBNull(dr("MessageId")), "", dr("MessageId"))
                            .Version = IIf(IsDBNull(dr("Version")), "", dr("Version"))
                            .MessageContentCode = IIf(IsDBNull(dr("MessageContentCode")), "", dr("MessageContentCode"))
                            .RatePlanNotifType = IIf(IsDBNull(dr("RatePlanNotifType")), "", dr("RatePlanNotifType"))
                            .RestrictedDisplayIndicator = IIf(IsDBNull(dr("RestrictedDisplayIndicator")), "", dr("RestrictedDisplayIndicator"))
                            .RatePlanCode = IIf(IsDBNull(dr("RatePlanCode")), "", dr("RatePlanCode"))
                            .RatePlanCategory = IIf(IsDBNull(dr("RatePlanCategory")), "", dr("RatePlanCategory"))
                            .Start = IIf(IsDBNull(dr("Start")), "", dr("Start"))
                            .Endd = IIf(IsDBNull(dr("Endd")), "", dr("Endd"))
                            .CurrencyCode = IIf(IsDBNull(dr("CurrencyCode")), "", dr("CurrencyCode"))
                            .RatePlanStatusType = IIf(IsDBNull(dr("RatePlanStatusType")), "", dr("RatePlanStatusType"))
                            .MarketCode = IIf(IsDBNull(dr("MarketCode")), "", dr("MarketCode"))
                            .IsCommissionable = IIf(IsDBNull(dr("IsCommissionable")), "", dr("IsCommissionable"))
                            .RatePlanQualifier = IIf(IsDBNull(dr("RatePlanQualifier")), "", dr("RatePlanQualifier"))
                            .Amount = IIf(IsDBNull(dr("Amount")), "", dr("Amount"))
                            .IsPercent = IIf(IsDBNull(dr("IsPercent")), "", dr("IsPercent"))
                            .DescriptionS = IIf(IsDBNull(dr("DescriptionS")), "", dr("DescriptionS"))
                            .DescriptionSText = IIf(IsDBNull(dr("DescriptionSText")), "", dr("DescriptionSText"))
                            .DescriptionL = IIf(IsDBNull(dr("DescriptionL")), "", dr("DescriptionL"))
                            .DescriptionLText = IIf(IsDBNull(dr("DescriptionLText")), "", dr("DescriptionLText"))
                            .Estatus = IIf(IsDBNull(dr("Estatus")), 0, dr("Estatus"))
                            .RateList = IIf(IsDBNull(dr("RateList")), "", dr("RateList"))
                            .Sync = IIf(IsDBNull(dr("Sync")), 0, dr("Sync"))
                            .SyncStart = IIf(IsDBNull(dr("SyncStart")), Now, dr("SyncStart"))
                            .SyncEndd = IIf(IsDBNull(dr("SyncEndd")), Now, dr("SyncEndd"))
                            .CveAge = IIf(IsDBNull(dr("CveAge")), "", dr("CveAge"))
                            .CveCia = IIf(IsDBNull(dr("CveCia")), "", dr("CveCia"))
                        End With
                        ' A new object is built for each row, so the list entries never share
                        ' state.
                        EntityObjectList.Add(EntityObject)
                    Next dr
                End If
                ' Callers can iterate the result without a null check.
                Return EntityObjectList
            Catch ex As Exception
                Dim msg As String = $"{NameOf(CLS_RatePlanTCDAL)}.{NameOf(GetRatePlanPendiente)}: {ex.Message}"
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Adds one header record and returns whatever InsertinBook returns. num_doc is not in the
        ''' field list, so the record number comes from InsertinBook and not from the entity's Id.
        ''' </summary>
        Public Function Insert(EntityObject As CLS_RatePlanTCINFO) As Integer
            Try
                ' A Nothing entity reaches the Throw below and is then wrapped by the Catch, so
                ' the caller sees the class and method prefix followed by that text.
                If EntityObject IsNot Nothing Then
                    ' Each CLS_FieldValues pairs a column name with a value. Where no FieldType is
                    ' given, the constructor's default applies.
                    Dim fields_Header As New List(Of CLS_FieldValues)
                    With EntityObject
                        ' The FieldType choices here differ from Update for some columns:
                        ' MessageContentCode is typed Text here and untyped there, and
                        ' RatePlanNotifType is the other way round. Keep this in mind when
                        ' aligning the two lists.
                        fields_Header.Add(New CLS_FieldValues("HotelCode", .HotelCode, FieldType.Text))
                        fields_Header.Add(New CLS_FieldValues("MessageId", .MessageId))
                        fields_Header.Add(New CLS_FieldValues("Version", .Version))
                        fields_Header.Add(New CLS_FieldValues("MessageContentCode", .MessageContentCode, FieldType.Text))
                        fields_Header.Add(New CLS_FieldValues("RatePlanNotifType", .RatePlanNotifType))
                        fields_Header.Add(New CLS_FieldValues("RestrictedDisplayIndicator", .RestrictedDisplayIndicator))
                        fields_Header.Add(New CLS_FieldValues("RatePlanCode", .RatePlanCode, FieldType.Text))
                        fields_Header.Add(New CLS_FieldValues("RatePlanCategory", .RatePlanCategory, FieldType.Text))
                        ' Start and Endd go in as DateTime fields even though the readers default
                        ' a DBNull Start or Endd to "".
                        fields_Header.Add(New CLS_FieldValues("Start", .Start, FieldType.DateTime))
                        fields_Header.Add(New CLS_FieldValues("Endd", .Endd, FieldType.DateTime))
                        fields_Header.Add(New CLS_FieldValues("CurrencyCode", .CurrencyCode, FieldType.Text))
                        fields_Header.Add(New CLS_FieldValues("RatePlanStatusType", .RatePlanStatusType, FieldType.Text))
                        fields_Header.Add(New CLS_FieldValues("MarketCode", .MarketCode))
                        fields_Header.Add(New CLS_FieldValues("IsCommissionable", .IsCommissionable))
                        fields_Header.Add(New CLS_FieldValues("RatePlanQualifier", .RatePlanQualifier))
                        fields_Header.Add(New CLS_FieldValues("Amount", .Amount))
                        fields_Header.Add(New CLS_FieldValues("IsPercent", .IsPercent))
                        fields_Header.Add(New CLS_FieldValues("DescriptionS", .DescriptionS))
                        fields_Header.Add(New CLS_FieldValues("DescriptionSText", .DescriptionSText))
                        fields_Header.Add(New CLS_FieldValues("DescriptionL", .DescriptionL))
                        fields_Header.Add(New CLS_FieldValues("DescriptionLText", .DescriptionLText))
                        fields_Header.Add(New CLS_FieldValues("Estatus", .Estatus, FieldType.Number))
                        fields_Header.Add(New CLS_FieldValues("RateList", .RateList, FieldType.Text))
                        fields_Header.Add(New CLS_FieldValues("Sync", .Sync, FieldType.Number))
                        fields_Header.Add(New CLS_FieldValues("SyncStart", .SyncStart, FieldType.DateTime))
                        fields_Header.Add(New CLS_FieldValues("SyncEndd", .SyncEndd, FieldType.DateTime))
                        ' CveAge and CveCia are the only columns typed VarChar, and Update types
                        ' them the same way.
                        fields_Header.Add(New CLS_FieldValues("CveAge", .CveAge, FieldType.VarChar))
                        fields_Header.Add(New CLS_FieldValues("CveCia", .CveCia, FieldType.VarChar))
                    End With
                    ' Nothing is passed as the detail field list, so only the header record is
                    ' written.
                    Return eBOOK.DataLayer.Functions.InsertinBook(BookName, fields_Header, Nothing, CONFIG.SystemConnectionString)
                Else
                    Throw New Exception("No recibí el parámetro de .")
                End If
            Catch ex As Exception
                Dim msg As String = $"{NameOf(CLS_RatePlanTCDAL)}.{NameOf(Insert)}: {ex.Message}"
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Rewrites an existing header record identified by the entity's Id and returns whatever
        ''' UpdateinBook returns. The field list is the same as Insert's, plus num_doc.
        ''' </summary>
        Public Function Update(EntityObject As CLS_RatePlanTCINFO) As Integer
            Try
                If EntityObject IsNot Nothing Then
                    ' The outer With makes .Id available to the UpdateinBook call. The inner With
                    ' targets the same object and only scopes the field list.
                    With EntityObject
                        Dim fields_Header As New List(Of CLS_FieldValues)

                        With EntityObject
                            ' num_doc is sent as a field and also given to UpdateinBook separately
                            ' as .Id, so both carry the same value.
                            fields_Header.Add(New CLS_FieldValues("num_doc", .Id, FieldType.Number))
                            fields_Header.Add(New CLS_FieldValues("HotelCode", .HotelCode, FieldType.Text))
                            fields_Header.Add(New CLS_FieldValues("MessageId", .MessageId))
                            fields_Header.Add(New CLS_FieldValues("Version", .Version))
                            fields_Header.Add(New CLS_FieldValues("MessageContentCode", .MessageContentCode))
                            fields_Header.Add(New CLS_FieldValues("RatePlanNotifType", .RatePlanNotifType, FieldType.Text))
                            fields_Header.Add(New CLS_FieldValues("RestrictedDisplayIndicator", .RestrictedDisplayIndicator))
                            fields_Header.Add(New CLS_FieldValues("RatePlanCode", .RatePlanCode, FieldType.Text))
                            fields_Header.Add(New CLS_FieldValues("RatePlanCategory", .RatePlanCategory, FieldType.Text))
                            fields_Header.Add(New CLS_FieldValues("Start", .Start, FieldType.DateTime))
                            fields_Header.Add(New CLS_FieldValues("Endd", .Endd, FieldType.DateTime))
                            fields_Header.Add(New CLS_FieldValues("CurrencyCode", .CurrencyCode, FieldType.Text))
                            fields_Header.Add(New CLS_FieldValues("RatePlanStatusType", .RatePlanStatusType, FieldType.Text))
                            fields_Header.Add(New CLS_FieldValues("MarketCode", .MarketCode))
                            fields_Header.Add(New CLS_FieldValues("IsCommissionable", .IsCommissionable))
                            fields_Header.Add(New CLS_FieldValues("RatePlanQualifier", .RatePlanQualifier))
                            fields_Header.Add(New CLS_FieldValues("Amount", .Amount))
                            fields_Header.Add(New CLS_FieldValues("IsPercent", .IsPercent))
                            fields_Header.Add(New CLS_FieldValues("DescriptionS", .DescriptionS))
                            fields_Header.Add(New CLS_FieldValues("DescriptionSText", .DescriptionSText))
                            fields_Header.Add(New CLS_FieldValues("DescriptionL", .DescriptionL))
                            fields_Header.Add(New CLS_FieldValues("DescriptionLText", .DescriptionLText))
                            ' Estatus is written as a number. Setting it to 0 or below takes the
                            ' record out of GetRatePlanPendiente's results.
                            fields_Header.Add(New CLS_FieldValues("Estatus", .Estatus, FieldType.Number))
                            fields_Header.Add(New CLS_FieldValues("RateList", .RateList, FieldType.Text))
                            fields_Header.Add(New CLS_FieldValues("Sync", .Sync, FieldType.Number))
                            fields_Header.Add(New CLS_FieldValues("SyncStart", .SyncStart, FieldType.DateTime))
                            fields_Header.Add(New CLS_FieldValues("SyncEndd", .SyncEndd, FieldType.DateTime))
                            fields_Header.Add(New CLS_FieldValues("CveAge", .CveAge, FieldType.VarChar))
                            fields_Header.Add(New CLS_FieldValues("CveCia", .CveCia, FieldType.VarChar))
                        End With

                        ' Return inside the With block leaves the method at once. As in Insert, no
                        ' detail fields are passed.
                        Return eBOOK.DataLayer.Functions.UpdateinBook(BookName, fields_Header, Nothing, .Id, CONFIG.SystemConnectionString)
                    End With
                Else
                    ' Same failure path as Insert: a Nothing entity throws here, and the Catch
                    ' rethrows the message with the Update prefix added.
                    Throw New Exception("No recibí el parámetro de .")
                End If
            Catch ex As Exception
                ' The rethrown exception replaces the original, so only its message text reaches
                ' the caller.
                Dim msg As String = $"{NameOf(CLS_RatePlanTCDAL)}.{NameOf(Update)}: {ex.Message}"
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function
    End Class

End Namespace
