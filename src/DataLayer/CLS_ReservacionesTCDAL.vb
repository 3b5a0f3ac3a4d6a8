' Reads and writes reservation records in the header table of the "Reservaciones" book, and
' converts between database rows and CLS_ReservacionesTCINFO objects. Each reading method first
' asks GetHeaderTableName for the physical table behind BookName. It then builds a SQL string
' against that table, runs it through SqlHelper on the system connection string, and copies the
' columns one by one into new entities. Insert and Update instead pack an entity into a list of
' CLS_FieldValues and pass it to InsertinBook or UpdateinBook, while SetEstatus writes the Estatus
' column directly, and GetReservasPendientes returns only rows whose Estatus is above zero. Every
' method prints a prefixed message to the console on any exception and throws a new plain
' Exception that carries that message.
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore.EntityObjects

Namespace DataLayer
''' <summary>
''' Data-access class with no instance fields. One instance can serve any number of calls, and no
''' call depends on an earlier one. The only exception is the Estatus workflow, where SetEstatus
''' decides what GetReservasPendientes returns later.
''' </summary>
Public Class CLS_ReservacionesTCDAL

#Region "Constantes"
    ''' <summary>
    ''' Book key that every method passes to GetHeaderTableName, InsertinBook or UpdateinBook.
    ''' Changing it moves all reads, inserts, updates and status changes to another book's table at
    ''' once.
    ''' </summary>
    Public Const BookName = "Reservaciones"
    ''' <summary>
    ''' These names are public constants, but the queries below do not use HeaderTableName as the
    ''' table. They get the table name at run time from BookName through GetHeaderTableName.
    ''' </summary>
    Public Const SubSetName = "SubSet-Reservaciones"
    Public Const HeaderTableName = "ReservacionesENC"
    Public Const DetailTableName = "ReservacionesDET"
#End Region

#Region "Metodos del Objeto"


    ''' <summary>
    ''' Obtener Entidad Reservaciones TC
    ''' </summary>
    ''' <param name="Id">Identificador de la Reservacion TC</param>
    Public Overloads Function [GetEntityObject](ByVal Id As Integer) As CLS_ReservacionesTCINFO
        ' Lookup by the numeric record key. The method resolves the table, selects the rows whose
        ' NUM_DOC equals Id, and copies the first row found into a new entity. If nothing matches,
        ' the caller gets an entity whose properties were never assigned, not Nothing.
        Try
            ' The table name is looked up again on every call rather than cached, so each lookup
            ' costs an extra round trip through the book functions before the real query runs.
            Dim TableName = CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            ' Id is an Integer, so it is formatted straight into the SQL text. For example, Id 15
            ' gives "Select * from <table> where NUM_DOC = 15". Unlike the other lookups, this
            ' query has no NUM_DOC > 0 condition, so an Id of 0 or below can match a row.
            Dim dt As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where NUM_DOC = {1}", TableName, Id), PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

            ' The entity is created before the row check. An empty result therefore returns this
            ' blank object, and callers who need to know whether a row was found must look at its
            ' properties, for example whether Id was filled.
            Dim Obj As New CLS_ReservacionesTCINFO

            ' Only the first row is read. If several rows share the key, the row the database
            ' returns first is used and the rest are ignored, and without an ORDER BY that order
            ' is not fixed.
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then

                ' IIf evaluates both branches, but reading a DBNull column does not throw, so this
                ' pattern only needs the column to exist. The DataRow indexer throws when a named
                ' column is missing, so renaming a column in the table breaks the whole lookup.
                ' The fallbacks differ by column: Id falls back to "", UniqueID to 0, and the
                ' three last fields to 0.
                Obj.Id = IIf(IsDBNull(dt.Rows(0)("num_doc")), "", dt.Rows(0)("num_doc"))
                ' UniqueID falls back to the number 0 here, but the list overload falls back to
                ' "". Code that compares UniqueID across both paths should allow for either form.
                Obj.UniqueID = IIf(IsDBNull(dt.Rows(0)("UniqueID")), 0, dt.Rows(0)("UniqueID"))
                Obj.MessageId = IIf(IsDBNull(dt.Rows(0)("MessageId")), "", dt.Rows(0)("MessageId"))
                Obj.Version = IIf(IsDBNull(dt.Rows(0)("Version")), "", dt.Rows(0)("Version"))
                Obj.MarketCode = IIf(IsDBNull(dt.Rows(0)("MarketCode")), "", dt.Rows(0)("MarketCode"))
                Obj.SourceOfBusiness = IIf(IsDBNull(dt.Rows(0)("SourceOfBusiness")), "", dt.Rows(0)("SourceOfBusiness"))
                Obj.RatePlanCode = IIf(IsDBNull(dt.Rows(0)("RatePlanCode")), "", dt.Rows(0)("RatePlanCode"))
                Obj.RoomTypeCode = IIf(IsDBNull(dt.Rows(0)("RoomTypeCode")), "", dt.Rows(0)("RoomTypeCode"))
                Obj.NumberOfUnits = IIf(IsDBNull(dt.Rows(0)("NumberOfUnits")), "", dt.Rows(0)("NumberOfUnits"))
                Obj.RatePlanCategory = IIf(IsDBNull(dt.Rows(0)("RatePlanCategory")), "", dt.Rows(0)("RatePlanCategory"))
                ' Date columns are assigned as raw column values, or "" when null. Any conversion
                ' to the property's type happens implicitly in the assignment, using late binding.
                Obj.EffectiveDate = IIf(IsDBNull(dt.Rows(0)("EffectiveDate")), "", dt.Rows(0)("EffectiveDate"))
                Obj.ExpireDate = IIf(IsDBNull(dt.Rows(0)("ExpireDate")), "", dt.Rows(0)("ExpireDate"))
                Obj.RateTimeUnit = IIf(IsDBNull(dt.Rows(0)("RateTimeUnit")), "", dt.Rows(0)("RateTimeUnit"))
                Obj.UnitMultiplier = IIf(IsDBNull(dt.Rows(0)("UnitMultiplier")), "", dt.Rows(0)("UnitMultiplier"))
                Obj.AmountBeforeTax = IIf(IsDBNull(dt.Rows(0)("AmountBeforeTax")), "", dt.Rows(0)("AmountBeforeTax"))
                Obj.AmountAfterTax = IIf(IsDBNull(dt.Rows(0)("AmountAfterTax")), "", dt.Rows(0)("AmountAfterTax"))
                Obj.CurrencyCode = IIf(IsDBNull(dt.Rows(0)("CurrencyCode")), "", dt.Rows(0)("CurrencyCode"))
                Obj.Amount = IIf(IsDBNull(dt.Rows(0)("Amount")), "", dt.Rows(0)("Amount"))
                Obj.IsPerRoom = IIf(IsDBNull(dt.Rows(0)("IsPerRoom")), "", dt.Rows(0)("IsPerRoom"))
                Obj.AgeQualifyingCode = IIf(IsDBNull(dt.Rows(0)("AgeQualifyingCode")), "", dt.Rows(0)("AgeQualifyingCode"))
                Obj.Count = IIf(IsDBNull(dt.Rows(0)("Count")), "", dt.Rows(0)("Count"))
                Obj.AgeQualifyingCode2 = IIf(IsDBNull(dt.Rows(0)("AgeQualifyingCode2")), "", dt.Rows(0)("AgeQualifyingCode2"))
                Obj.Count2 = IIf(IsDBNull(dt.Rows(0)("Count2")), "", dt.Rows(0)("Count2"))
                Obj.Start = IIf(IsDBNull(dt.Rows(0)("Start")), "", dt.Rows(0)("Start"))
                Obj.Endd = IIf(IsDBNull(dt.Rows(0)("Endd")), "", dt.Rows(0)("Endd"))
                Obj.GuaranteeCode = IIf(IsDBNull(dt.Rows(0)("GuaranteeCode")), "", dt.Rows(0)("GuaranteeCode"))
                Obj.GuaranteeType = IIf(IsDBNull(dt.Rows(0)("GuaranteeType")), "", dt.Rows(0)("GuaranteeType"))
                Obj.CardType = IIf(IsDBNull(dt.Rows(0)("CardType")), "", dt.Rows(0)("CardType"))
                Obj.CardCode = IIf(IsDBNull(dt.Rows(0)("CardCode")), "", dt.Rows(0)("CardCode"))
                Obj.CardNumber = IIf(IsDBNull(dt.Rows(0)("CardNumber")), "", dt.Rows(0)("CardNumber"))
                Obj.CardExpireDate = IIf(IsDBNull(dt.Rows(0)("CardExpireDate")), "", dt.Rows(0)("CardExpireDate"))
                Obj.CardHolderName = IIf(IsDBNull(dt.Rows(0)("CardHolderName")), "", dt.Rows(0)("CardHolderName"))
                Obj.HotelCode = IIf(IsDBNull(dt.Rows(0)("HotelCode")), "", dt.Rows(0)("HotelCode"))
                Obj.RPH = IIf(IsDBNull(dt.Rows(0)("RPH")), "", dt.Rows(0)("RPH"))
                Obj.ResGuestRPH = IIf(IsDBNull(dt.Rows(0)("ResGuestRPH")), "", dt.Rows(0)("ResGuestRPH"))
                Obj.PrimaryIndicator = IIf(IsDBNull(dt.Rows(0)("PrimaryIndicator")), "", dt.Rows(0)("PrimaryIndicator"))
                Obj.NamePrefix = IIf(IsDBNull(dt.Rows(0)("NamePrefix")), "", dt.Rows(0)("NamePrefix"))
                Obj.GivenName = IIf(IsDBNull(dt.Rows(0)("GivenName")), "", dt.Rows(0)("GivenName"))
                Obj.Surname = IIf(IsDBNull(dt.Rows(0)("Surname")), "", dt.Rows(0)("Surname"))
                Obj.PhoneLocationType = IIf(IsDBNull(dt.Rows(0)("PhoneLocationType")), "", dt.Rows(0)("PhoneLocationType"))
                Obj.PhoneTechType = IIf(IsDBNull(dt.Rows(0)("PhoneTechType")), "", dt.Rows(0)("PhoneTechType"))
                Obj.PhoneNumber = IIf(IsDBNull(dt.Rows(0)("PhoneNumber")), "", dt.Rows(0)("PhoneNumber"))
                Obj.FormattedInd = IIf(IsDBNull(dt.Rows(0)("FormattedInd")), "", dt.Rows(0)("FormattedInd"))
                Obj.Email = IIf(IsDBNull(dt.Rows(0)("Email")), "", dt.Rows(0)("Email"))
                Obj.AddressLine = IIf(IsDBNull(dt.Rows(0)("AddressLine")), "", dt.Rows(0)("AddressLine"))
                Obj.CityName = IIf(IsDBNull(dt.Rows(0)("CityName")), "", dt.Rows(0)("CityName"))
                Obj.PostalCode = IIf(IsDBNull(dt.Rows(0)("PostalCode")), "", dt.Rows(0)("PostalCode"))
                Obj.StateCode = IIf(IsDBNull(dt.Rows(0)("StateCode")), "", dt.Rows(0)("StateCode"))
                Obj.StateProv = IIf(IsDBNull(dt.Rows(0)("StateProv")), "", dt.Rows(0)("StateProv"))
                Obj.ContryCode = IIf(IsDBNull(dt.Rows(0)("ContryCode")), "", dt.Rows(0)("ContryCode"))
                Obj.CountryName = IIf(IsDBNull(dt.Rows(0)("CountryName")), "", dt.Rows(0)("CountryName"))
                Obj.ResID_Value = IIf(IsDBNull(dt.Rows(0)("ResID_Value")), "", dt.Rows(0)("ResID_Value"))
                Obj.ResID_Type = IIf(IsDBNull(dt.Rows(0)("ResID_Type")), "", dt.Rows(0)("ResID_Type"))
                Obj.ResID_Source = IIf(IsDBNull(dt.Rows(0)("ResID_Source")), "", dt.Rows(0)("ResID_Source"))
                Obj.Comments = IIf(IsDBNull(dt.Rows(0)("Comments")), "", dt.Rows(0)("Comments"))
                Obj.SpecialRq = IIf(IsDBNull(dt.Rows(0)("SpecialRq")), "", dt.Rows(0)("SpecialRq"))
                Obj.MembershipID = IIf(IsDBNull(dt.Rows(0)("MembershipID")), "", dt.Rows(0)("MembershipID"))
                ' A null Estatus reads as 0. Because GetReservasPendientes keeps only Estatus > 0,
                ' a row with a null status is never treated as pending.
                Obj.Estatus = IIf(IsDBNull(dt.Rows(0)("Estatus")), 0, dt.Rows(0)("Estatus"))
                Obj.IdPMS = IIf(IsDBNull(dt.Rows(0)("IdPMS")), 0, dt.Rows(0)("IdPMS"))
                ' EchoToken falls back to 0 on this path, but to "" in the list overload. Insert
                ' and Update write it as a string field.
                Obj.EchoToken = IIf(IsDBNull(dt.Rows(0)("EchoToken")), 0, dt.Rows(0)("EchoToken"))


            End If

            ' The entity is returned whether or not a row was found.
            Return Obj

        Catch ex As Exception
            ' Every failure, including a query error or a missing column, is turned into a message
            ' prefixed with the class and method name and written to the console before it is
            ' rethrown.
            Dim sMsg As String = String.Format("CLS_ReservacionesTCDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(sMsg)
            ' Only the message of the original exception survives. Its type, stack trace and inner
            ' exception are not attached, so callers can catch only a plain Exception and must
            ' parse the text to learn more.
            Throw New Exception(sMsg)
        End Try

    End Function

    ''' <summary>
    ''' Obtener Entidad Reservaciones TC
    ''' </summary>
    ''' <param name="UniqueId">Identificador Unico de la Reservacion TC</param>
    Public Overloads Function [GetEntityObject](ByVal UniqueId As String) As CLS_ReservacionesTCINFO
        ' Lookup by the UniqueId text. It follows the same resolve, query and copy-first-row path
        ' as the Id overload, but it filters on the UniqueId column and skips rows whose NUM_DOC
        ' is zero or negative.
        Try
            Dim TableName = CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            ' Single quotes in UniqueId are doubled before they are embedded in the quoted
            ' literal. For example, AB'12 becomes 'AB''12', so the quote stays part of the value
            ' instead of ending the string. The NUM_DOC > 0 condition keeps rows with a
            ' non-positive key out of the result.
            Dim dt As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where NUM_DOC > 0 AND UniqueId = '{1}'", TableName, Replace(UniqueId, "'", "''")), PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

            ' As in the Id overload, a missing row gives an unpopulated entity rather than
            ' Nothing.
            Dim Obj As New CLS_ReservacionesTCINFO

            ' If more than one row has the same UniqueId, the first one returned is used.
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then

                ' This column-to-property mapping repeats the Id overload line for line. A new or
                ' renamed column has to be changed in this method, in the Id overload, in
                ' GetReservasPendientes and in GetEntityObjectByResID, or the lookups will fill
                ' different fields.
                Obj.Id = IIf(IsDBNull(dt.Rows(0)("num_doc")), "", dt.Rows(0)("num_doc"))
                Obj.UniqueID = IIf(IsDBNull(dt.Rows(0)("UniqueID")), 0, dt.Rows(0)("UniqueID"))
                Obj.MessageId = IIf(IsDBNull(dt.Rows(0)("MessageId")), "", dt.Rows(0)("MessageId"))
                Obj.Version = IIf(IsDBNull(dt.Rows(0)("Version")), "", dt.Rows(0)("Version"))
                Obj.MarketCode = IIf(IsDBNull(dt.Rows(0)("MarketCode")), "", dt.Rows(0)("MarketCode"))
                Obj.SourceOfBusiness = IIf(IsDBNull(dt.Rows(0)("SourceOfBusiness")), "", dt.Rows(0)("SourceOfBusiness"))
                Obj.RatePlanCode = IIf(IsDBNull(dt.Rows(0)("RatePlanCode")), "", dt.Rows(0)("RatePlanCode"))
                Obj.RoomTypeCode = IIf(IsDBNull(dt.Rows(0)("RoomTypeCode")), "", dt.Rows(0)("RoomTypeCode"))
                Obj.NumberOfUnits = IIf(IsDBNull(dt.Rows(0)("NumberOfUnits")), "", dt.Rows(0)("NumberOfUnits"))
                Obj.RatePlanCategory = IIf(IsDBNull(dt.Rows(0)("RatePlanCategory")), "", dt.Rows(0)("RatePlanCategory"))
                Obj.EffectiveDate = IIf(IsDBNull(dt.Rows(0)("EffectiveDate")), "", dt.Rows(0)("EffectiveDate"))
                Obj.ExpireDate = IIf(IsDBNull(dt.Rows(0)("ExpireDate")), "", dt.Rows(0)("ExpireDate"))
                Obj.RateTimeUnit = IIf(IsDBNull(dt.Rows(0)("RateTimeUnit")), "", dt.Rows(0)("RateTimeUnit"))
                Obj.UnitMultiplier = IIf(IsDBNull(dt.Rows(0)("UnitMultiplier")), "", dt.Rows(0)("UnitMultiplier"))
                Obj.AmountBeforeTax = IIf(IsDBNull(dt.Rows(0)("AmountBeforeTax")), "", dt.Rows(0)("AmountBeforeTax"))
                Obj.AmountAfterTax = IIf(IsDBNull(dt.Rows(0)("AmountAfterTax")), "", dt.Rows(0)("AmountAfterTax"))
                Obj.CurrencyCode = IIf(IsDBNull(dt.Rows(0)("CurrencyCode")), "", dt.Rows(0)("CurrencyCode"))
                Obj.Amount = IIf(IsDBNull(dt.Rows(0)("Amount")), "", dt.Rows(0)("Amount"))
                Obj.IsPerRoom = IIf(IsDBNull(dt.Rows(0)("IsPerRoom")), "", dt.Rows(0)("IsPerRoom"))
                Obj.AgeQualifyingCode = IIf(IsDBNull(dt.Rows(0)("AgeQualifyingCode")), "", dt.Rows(0)("AgeQualifyingCode"))
                Obj.Count = IIf(IsDBNull(dt.Rows(0)("Count")), "", dt.Rows(0)("Count"))
                Obj.AgeQualifyingCode2 = IIf(IsDBNull(dt.Rows(0)("AgeQualifyingCode2")), "", dt.Rows(0)("AgeQualifyingCode2"))
                Obj.Count2 = IIf(IsDBNull(dt.Rows(0)("Count2")), "", dt.Rows(0)("Count2"))
                Obj.Start = IIf(IsDBNull(dt.Rows(0)("Start")), "", dt.Rows(0)("Start"))
                Obj.Endd = IIf(IsDBNull(dt.Rows(0)("Endd")), "", dt.Rows(0)("Endd"))
                Obj.GuaranteeCode = IIf(IsDBNull(dt.Rows(0)("GuaranteeCode")), "", dt.Rows(0)("GuaranteeCode"))
                Obj.GuaranteeType = IIf(IsDBNull(dt.Rows(0)("GuaranteeType")), "", dt.Rows(0)("GuaranteeType"))
                Obj.CardType = IIf(IsDBNull(dt.Rows(0)("CardType")), "", dt.Rows(0)("CardType"))
                Obj.CardCode = IIf(IsDBNull(dt.Rows(0)("CardCode")), "", dt.Rows(0)("CardCode"))
                Obj.CardNumber = IIf(IsDBNull(dt.Rows(0)("CardNumber")), "", dt.Rows(0)("CardNumber"))
                Obj.CardExpireDate = IIf(IsDBNull(dt.Rows(0)("CardExpireDate")), "", dt.Rows(0)("CardExpireDate"))
                Obj.CardHolderName = IIf(IsDBNull(dt.Rows(0)("CardHolderName")), "", dt.Rows(0)("CardHolderName"))
                Obj.HotelCode = IIf(IsDBNull(dt.Rows(0)("HotelCode")), "", dt.Rows(0)("HotelCode"))
                Obj.RPH = IIf(IsDBNull(dt.Rows(0)("RPH")), "", dt.Rows(0)("RPH"))
                Obj.ResGuestRPH = IIf(IsDBNull(dt.Rows(0)("ResGuestRPH")), "", dt.Rows(0)("ResGuestRPH"))
                Obj.PrimaryIndicator = IIf(IsDBNull(dt.Rows(0)("PrimaryIndicator")), "", dt.Rows(0)("PrimaryIndicator"))
                Obj.NamePrefix = IIf(IsDBNull(dt.Rows(0)("NamePrefix")), "", dt.Rows(0)("NamePrefix"))
                Obj.GivenName = IIf(IsDBNull(dt.Rows(0)("GivenName")), "", dt.Rows(0)("GivenName"))
                Obj.Surname = IIf(IsDBNull(dt.Rows(0)("Surname")), "", dt.Rows(0)("Surname"))
                Obj.PhoneLocationType = IIf(IsDBNull(dt.Rows(0)("PhoneLocationType")), "", dt.Rows(0)("PhoneLocationType"))
                Obj.PhoneTechType = IIf(IsDBNull(dt.Rows(0)("PhoneTechType")), "", dt.Rows(0)("PhoneTechType"))
                Obj.PhoneNumber = IIf(IsDBNull(dt.Rows(0)("PhoneNumber")), "", dt.Rows(0)("PhoneNumber"))
                Obj.FormattedInd = IIf(IsDBNull(dt.Rows(0)("FormattedInd")), "", dt.Rows(0)("FormattedInd"))
                Obj.Email = IIf(IsDBNull(dt.Rows(0)("Email")), "", dt.Rows(0)("Email"))
                Obj.AddressLine = IIf(IsDBNull(dt.Rows(0)("AddressLine")), "", dt.Rows(0)("AddressLine"))
                Obj.CityName = IIf(IsDBNull(dt.Rows(0)("CityName")), "", dt.Rows(0)("CityName"))
                Obj.PostalCode = IIf(IsDBNull(dt.Rows(0)("PostalCode")), "", dt.Rows(0)("PostalCode"))
                Obj.StateCode = IIf(IsDBNull(dt.Rows(0)("StateCode")), "", dt.Rows(0)("StateCode"))
                Obj.StateProv = IIf(IsDBNull(dt.Rows(0)("StateProv")), "", dt.Rows(0)("StateProv"))
                Obj.ContryCode = IIf(IsDBNull(dt.Rows(0)("ContryCode")), "", dt.Rows(0)("ContryCode"))
                Obj.CountryName = IIf(IsDBNull(dt.Rows(0)("CountryName")), "", dt.Rows(0)("CountryName"))
                Obj.ResID_Value = IIf(IsDBNull(dt.Rows(0)("ResID_Value")), "", dt.Rows(0)("ResID_Value"))
                Obj.ResID_Type = IIf(IsDBNull(dt.Rows(0)("ResID_Type")), "", dt.Rows(0)("ResID_Type"))
                Obj.ResID_Source = IIf(IsDBNull(dt.Rows(0)("ResID_Source")), "", dt.Rows(0)("ResID_Source"))
                Obj.Comments = IIf(IsDBNull(dt.Rows(0)("Comments")), "", dt.Rows(0)("Comments"))
                Obj.SpecialRq = IIf(IsDBNull(dt.Rows(0)("SpecialRq")), "", dt.Rows(0)("SpecialRq"))
                Obj.MembershipID = IIf(IsDBNull(dt.Rows(0)("MembershipID")), "", dt.Rows(0)("MembershipID"))
                ' A null Estatus becomes 0 here as well, which keeps the lookup consistent with
                ' the pending filter.
                Obj.Estatus = IIf(IsDBNull(dt.Rows(0)("Estatus")), 0, dt.Rows(0)("Estatus"))
                Obj.IdPMS = IIf(IsDBNull(dt.Rows(0)("IdPMS")), 0, dt.Rows(0)("IdPMS"))
                Obj.EchoToken = IIf(IsDBNull(dt.Rows(0)("EchoToken")), 0, dt.Rows(0)("EchoToken"))
            End If

            ' The result is returned whether or not a row was found, so callers decide what an
            ' empty entity means.
            Return Obj

        Catch ex As Exception
            ' Errors use the same prefix as the Id overload, so console output does not show which
            ' overload failed.
            Dim sMsg As String = String.Format("CLS_ReservacionesTCDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(sMsg)
            Throw New Exception(sMsg)
        End Try

    End Function


    ''' <summary>
    ''' Obtener Lista de Reservaciones TC
    ''' </summary>
    ''' <param name="data">Lista de Reservaciones TC en DataTable</param>
    ''' <returns>Lista de Reservaciones TC</returns>
    Public Overloads Function [GetEntityObject](ByVal data) As List(Of CLS_ReservacionesTCINFO)
        ' Converts rows that have already been loaded, without querying. The parameter has no
        ' declared type, so Count, the row indexer and the column indexer are all resolved at run
        ' time. Any object that exposes them works, such as the Rows of a DataTable that has every
        ' column read below.
        Try
            ' A new list is built on each call. A collection with zero rows returns an empty list,
            ' while a data argument of Nothing fails on Count and is rethrown through the catch.
            Dim Lista As New List(Of CLS_ReservacionesTCINFO)
            ' The loop runs from 0 to Count - 1. For example, Count 3 visits rows 0, 1 and 2, and
            ' Count 0 skips the body entirely.
            For i = 0 To data.count - 1
                Dim Obj As New CLS_ReservacionesTCINFO

                ' Unlike the queries, this path tests for Nothing rather than DBNull. A DBNull
                ' value still reaches ToString, which turns it into "", so null columns end up
                ' empty. A missing column, however, throws from the indexer.
                Obj.Id = If(data(i)("NUM_DOC") Is Nothing, "", data(i)("NUM_DOC").ToString)
                ' Estatus gets the integer 0 only when the value is Nothing. Otherwise it gets the
                ' text of the value, which the property converts. A DBNull status becomes ""
                ' before that conversion, not 0.
                Obj.Estatus = If(data(i)("Estatus") Is Nothing, 0, data(i)("Estatus").ToString)
                ' UniqueID falls back to "" on this path, unlike the 0 used by the query methods.
                Obj.UniqueID = If(data(i)("UniqueID") Is Nothing, "", data(i)("UniqueID").ToString)
                Obj.HotelCode = If(data(i)("HotelCode") Is Nothing, "", data(i)("HotelCode").ToString)
                Obj.RoomTypeCode = If(data(i)("RoomTypeCode") Is Nothing, "", data(i)("RoomTypeCode").ToString)
                Obj.RatePlanCode = If(data(i)("RatePlanCode") Is Nothing, "", data(i)("RatePlanCode").ToString)
                ' IdPMS follows the same pattern as Estatus: 0 for Nothing, otherwise the value's
                ' text.
                Obj.IdPMS = If(data(i)("IdPMS") Is Nothing, 0, data(i)("IdPMS").ToString)
                Obj.Start = If(data(i)("Start") Is Nothing, "", data(i)("Start").ToString)
                Obj.Endd = If(data(i)("Endd") Is Nothing, "", data(i)("Endd").ToString)
                Obj.MarketCode = If(data(i)("MarketCode") Is Nothing, "", data(i)("MarketCode").ToString)
                Obj.SourceOfBusiness = If(data(i)("SourceOfBusiness") Is Nothing, "", data(i)("SourceOfBusiness").ToString)
                Obj.NumberOfUnits = If(data(i)("NumberOfUnits") Is Nothing, "", data(i)("NumberOfUnits").ToString)
                Obj.EffectiveDate = If(data(i)("EffectiveDate") Is Nothing, "", data(i)("EffectiveDate").ToString)
                Obj.RatePlanCategory = If(data(i)("RatePlanCategory") Is Nothing, "", data(i)("RatePlanCategory").ToString)
                Obj.ExpireDate = If(data(i)("ExpireDate") Is Nothing, "", data(i)("ExpireDate").ToString)
                Obj.RateTimeUnit = If(data(i)("RateTimeUnit") Is Nothing, "", data(i)("RateTimeUnit").ToString)
                Obj.UnitMultiplier = If(data(i)("UnitMultiplier") Is Nothing, "", data(i)("UnitMultiplier").ToString)
                Obj.AmountBeforeTax = If(data(i)("AmountBeforeTax") Is Nothing, "", data(i)("AmountBeforeTax").ToString)
                Obj.AmountAfterTax = If(data(i)("AmountAfterTax") Is Nothing, "", data(i)("AmountAfterTax").ToString)
                Obj.CurrencyCode = If(data(i)("CurrencyCode") Is Nothing, "", data(i)("CurrencyCode").ToString)
                Obj.Amount = If(data(i)("Amount") Is Nothing, "", data(i)("Amount").ToString)
                Obj.IsPerRoom = If(data(i)("IsPerRoom") Is Nothing, "", data(i)("IsPerRoom").ToString)
                Obj.AgeQualifyingCode = If(data(i)("AgeQualifyingCode") Is Nothing, "", data(i)("AgeQualifyingCode").ToString)
                Obj.Count = If(data(i)("Count") Is Nothing, "", data(i)("Count").ToString)
                Obj.AgeQualifyingCode2 = If(data(i)("AgeQualifyingCode2") Is Nothing, "", data(i)("AgeQualifyingCode2").ToString)
                Obj.Count2 = If(data(i)("Count2") Is Nothing, "", data(i)("Count2").ToString)
                Obj.GuaranteeCode = If(data(i)("GuaranteeCode") Is Nothing, "", data(i)("GuaranteeCode").ToString)
                Obj.GuaranteeType = If(data(i)("GuaranteeType") Is Nothing, "", data(i)("GuaranteeType").ToString)
                Obj.CardType = If(data(i)("CardType") Is Nothing, "", data(i)("CardType").ToString)
                Obj.CardCode = If(data(i)("CardCode") Is Nothing, "", data(i)("CardCode").ToString)
                Obj.CardNumber = If(data(i)("CardNumber") Is Nothing, "", data(i)("CardNumber").ToString)
                Obj.CardExpireDate = If(data(i)("CardExpireDate") Is Nothing, "", data(i)("CardExpireDate").ToString)
                Obj.CardHolderName = If(data(i)("CardHolderName") Is Nothing, "", data(i)("CardHolderName").ToString)
                Obj.RPH = If(data(i)("RPH") Is Nothing, "", data(i)("RPH").ToString)
                Obj.ResGuestRPH = If(data(i)("ResGuestRPH") Is Nothing, "", data(i)("ResGuestRPH").ToString)
                Obj.PrimaryIndicator = If(data(i)("PrimaryIndicator") Is Nothing, "", data(i)("PrimaryIndicator").ToString)
                Obj.NamePrefix = If(data(i)("NamePrefix") Is Nothing, "", data(i)("NamePrefix").ToString)
                Obj.GivenName = If(data(i)("GivenName") Is Nothing, "", data(i)("GivenName").ToString)
                Obj.Surname = If(data(i)("Surname") Is Nothing, "", data(i)("Surname").ToString)
                Obj.PhoneLocationType = If(data(i)("PhoneLocationType") Is Nothing, "", data(i)("PhoneLocationType").ToString)
                Obj.PhoneTechType = If(data(i)("PhoneTechType") Is Nothing, "", data(i)("PhoneTechType").ToString)
                Obj.PhoneNumber = If(data(i)("PhoneNumber") Is Nothing, "", data(i)("PhoneNumber").ToString)
                Obj.FormattedInd = If(data(i)("FormattedInd") Is Nothing, "", data(i)("FormattedInd").ToString)
                Obj.Email = If(data(i)("Email") Is Nothing, "", data(i)("Email").ToString)
                Obj.AddressLine = If(data(i)("AddressLine") Is Nothing, "", data(i)("AddressLine").ToString)
                Obj.CityName = If(data(i)("CityName") Is Nothing, "", data(i)("CityName").ToString)
                Obj.PostalCode = If(data(i)("PostalCode") Is Nothing, "", data(i)("PostalCode").ToString)
                Obj.StateCode = If(data(i)("StateCode") Is Nothing, "", data(i)("StateCode").ToString)
                Obj.StateProv = If(data(i)("StateProv") Is Nothing, "", data(i)("StateProv").ToString)
                Obj.ContryCode = If(data(i)("ContryCode") Is Nothing, "", data(i)("ContryCode").ToString)
                Obj.CountryName = If(data(i)("CountryName") Is Nothing, "", data(i)("CountryName").ToString)
                Obj.ResID_Value = If(data(i)("ResID_Value") Is Nothing, "", data(i)("ResID_Value").ToString)
                Obj.ResID_Source = If(data(i)("ResID_Source") Is Nothing, "", data(i)("ResID_Source").ToString)
                Obj.ResID_Type = If(data(i)("ResID_Type") Is Nothing, "", data(i)("ResID_Type").ToString)
                Obj.MessageId = If(data(i)("MessageId") Is Nothing, "", data(i)("MessageId").ToString)
                Obj.Version = If(data(i)("Version") Is Nothing, "", data(i)("Version").ToString)
                Obj.Comments = If(data(i)("Comments") Is Nothing, "", data(i)("Comments").ToString)
                Obj.SpecialRq = If(data(i)("SpecialRq") Is Nothing, "", data(i)("SpecialRq").ToString)
                Obj.MembershipID = If(data(i)("MembershipID") Is Nothing, "", data(i)("MembershipID").ToString)
                ' EchoToken falls back to "" here, while the query methods use 0.
                Obj.EchoToken = If(data(i)("EchoToken") Is Nothing, "", data(i)("EchoToken").ToString)

                ' Rows are added in collection order, so the list keeps the order of the input.
                Lista.Add(Obj)
            Next
            ' The list holds one entity per input row. Nothing is filtered out.
            Return Lista
        Catch ex As Exception
            ' Failures in this overload share the GetEntityObject message prefix with the query
            ' overloads.
            Dim sMsg As String = String.Format("CLS_ReservacionesTCDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(sMsg)
            Throw New Exception(sMsg)
        End Try
    End Function

    ''' <summary>
    ''' Obtener Lista de Reservaciones pendientes (Estatus mayor a cero)
    ''' </summary>
    ''' <param name="HotelCode">Codigo del Hotel; vacio para todos los hoteles</param>
    Public Overloads Function [GetReservasPendientes](ByVal HotelCode As String) As List(Of CLS_ReservacionesTCINFO)
        ' Returns every row still marked pending, meaning Estatus above zero and NUM_DOC above
        ' zero. When a hotel code is given, only that hotel's rows are returned. Each row becomes
        ' a separate entity, using the same mapping as the single-row lookups.
        Try
            ' The table is resolved before the filter is built, so a failure in the book lookup
            ' ends the call before any query runs.
            Dim TableName = CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

            ' An empty filter adds nothing to the WHERE clause, so all hotels are included.
            Dim sHotelFilter = ""
            ' HotelCode must not be Nothing, because Trim is called on it before the empty check,
            ' and the failure would surface through the catch. A value made only of spaces trims
            ' to "" and therefore selects all hotels.
            If String.IsNullOrEmpty(HotelCode.Trim()) Then
                sHotelFilter = ""
            Else
                ' The code is trimmed and its quotes are doubled. For example, " ABC " gives "And
                ' HotelCode = 'ABC'", and O'K gives "And HotelCode = 'O''K'".
                sHotelFilter = String.Format("And HotelCode = '{0}'", Replace(HotelCode.Trim(), "'", "''"))
            End If

            ' The filter is joined after "Estatus > 0 " with a space. For hotel ABC the statement
            ' becomes "Select * from <table> where NUM_DOC > 0 AND Estatus > 0 And HotelCode =
            ' 'ABC' ". Without a hotel code it ends after the Estatus test.
            Dim dt As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where NUM_DOC > 0 AND Estatus > 0 {1} ", TableName, sHotelFilter), PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            ' The list is created before the row check, so no matches, or a null table, gives an
            ' empty list rather than Nothing.
            Dim Lista As New List(Of CLS_ReservacionesTCINFO)
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                ' There is no ORDER BY, so the order of the list follows whatever order the
                ' database returns.
                For Each dr As DataRow In dt.Rows
                    Dim Obj As New CLS_ReservacionesTCINFO

                    ' The mapping is the same as in the single-row lookups, read from dr instead
                    ' of Rows(0), and it uses the same fallbacks: "" for Id, 0 for UniqueID,
                    ' Estatus, IdPMS and EchoToken.
                    Obj.Id = IIf(IsDBNull(dr("num_doc")), "", dr("num_doc"))
                    Obj.UniqueID = IIf(IsDBNull(dr("UniqueID")), 0, dr("UniqueID"))
                    Obj.MessageId = IIf(IsDBNull(dr("MessageId")), "", dr("MessageId"))
                    Obj.Version = IIf(IsDBNull(dr("Version")), "", dr("Version"))
                    Obj.MarketCode = IIf(IsDBNull(dr("MarketCode")), "", dr("MarketCode"))
                    Obj.SourceOfBusiness = IIf(IsDBNull(dr("SourceOfBusiness")), "", dr("SourceOfBusiness"))
                    Obj.RatePlanCode = IIf(IsDBNull(dr("RatePlanCode")), "", dr("RatePlanCode"))
                    Obj.RoomTypeCode = IIf(IsDBNull(dr("RoomTypeCode")), "", dr("RoomTypeCode"))
                    Obj.NumberOfUnits = IIf(IsDBNull(dr("NumberOfUnits")), "", dr("NumberOfUnits"))
                    Obj.RatePlanCategory = IIf(IsDBNull(dr("RatePlanCategory")), "", dr("RatePlanCategory"))
                    Obj.EffectiveDate = IIf(IsDBNull(dr("EffectiveDate")), "", dr("EffectiveDate"))
                    Obj.ExpireDate = IIf(IsDBNull(dr("ExpireDate")), "", dr("ExpireDate"))
                    Obj.RateTimeUnit = IIf(IsDBNull(dr("RateTimeUnit")), "", dr("RateTimeUnit"))
                    Obj.UnitMultiplier = IIf(IsDBNull(dr("UnitMultiplier")), "", dr("UnitMultiplier"))
                    Obj.AmountBeforeTax = IIf(IsDBNull(dr("AmountBeforeTax")), "", dr("AmountBeforeTax"))
                    Obj.AmountAfterTax = IIf(IsDBNull(dr("AmountAfterTax")), "", dr("AmountAfterTax"))
                    Obj.CurrencyCode = IIf(IsDBNull(dr("CurrencyCode")), "", dr("CurrencyCode"))
                    Obj.Amount = IIf(IsDBNull(dr("Amount")), "", dr("Amount"))
                    Obj.IsPerRoom = IIf(IsDBNull(dr("IsPerRoom")), "", dr("IsPerRoom"))
                    Obj.AgeQualifyingCode = IIf(IsDBNull(dr("AgeQualifyingCode")), "", dr("AgeQualifyingCode"))
                    Obj.Count = IIf(IsDBNull(dr("Count")), "", dr("Count"))
                    Obj.AgeQualifyingCode2 = IIf(IsDBNull(dr("AgeQualifyingCode2")), "", dr("AgeQualifyingCode2"))
                    Obj.Count2 = IIf(IsDBNull(dr("Count2")), "", dr("Count2"))
                    Obj.Start = IIf(IsDBNull(dr("Start")), "", dr("Start"))
                    Obj.Endd = IIf(IsDBNull(dr("Endd")), "", dr("Endd"))
                    Obj.GuaranteeCode = IIf(IsDBNull(dr("GuaranteeCode")), "", dr("GuaranteeCode"))
                    Obj.GuaranteeType = IIf(IsDBNull(dr("GuaranteeType")), "", dr("GuaranteeType"))
                    Obj.CardType = IIf(IsDBNull(dr("CardType")), "", dr("CardType"))
                    Obj.CardCode = IIf(IsDBNull(dr("CardCode")), "", dr("CardCode"))
                    Obj.CardNumber = IIf(IsDBNull(dr("CardNumber")), "", dr("CardNumber"))
                    Obj.CardExpireDate = IIf(IsDBNull(dr("CardExpireDate")), "", dr("CardExpireDate"))
                    Obj.CardHolderName = IIf(IsDBNull(dr("CardHolderName")), "", dr("CardHolderName"))
                    Obj.HotelCode = IIf(IsDBNull(dr("HotelCode")), "", dr("HotelCode"))
                    Obj.RPH = IIf(IsDBNull(dr("RPH")), "", dr("RPH"))
                    Obj.ResGuestRPH = IIf(IsDBNull(dr("ResGuestRPH")), "", dr("ResGuestRPH"))
                    Obj.PrimaryIndicator = IIf(IsDBNull(dr("PrimaryIndicator")), "", dr("PrimaryIndicator"))
                    Obj.NamePrefix = IIf(IsDBNull(dr("NamePrefix")), "", dr("NamePrefix"))
                    Obj.GivenName = IIf(IsDBNull(dr("GivenName")), "", dr("GivenName"))
                    Obj.Surname = IIf(IsDBNull(dr("Surname")), "", dr("Surname"))
                    Obj.PhoneLocationType = IIf(IsDBNull(dr("PhoneLocationType")), "", dr("PhoneLocationType"))
                    Obj.PhoneTechType = IIf(IsDBNull(dr("PhoneTechType")), "", dr("PhoneTechType"))
                    Obj.PhoneNumber = IIf(IsDBNull(dr("PhoneNumber")), "", dr("PhoneNumber"))
                    Obj.FormattedInd = IIf(IsDBNull(dr("FormattedInd")), "", dr("FormattedInd"))
                    Obj.Email = IIf(IsDBNull(dr("Email")), "", dr("Email"))
                    Obj.AddressLine = IIf(IsDBNull(dr("AddressLine")), "", dr("AddressLine"))
                    Obj.CityName = IIf(IsDBNull(dr("CityName")), "", dr("CityName"))
                    Obj.PostalCode = IIf(IsDBNull(dr("PostalCode")), "", dr("PostalCode"))
                    Obj.StateCode = IIf(IsDBNull(dr("StateCode")), "", dr("StateCode"))
                    Obj.StateProv = IIf(IsDBNull(dr("StateProv")), "", dr("StateProv"))
                    Obj.ContryCode = IIf(IsDBNull(dr("ContryCode")), "", dr("ContryCode"))
                    Obj.CountryName = IIf(IsDBNull(dr("CountryName")), "", dr("CountryName"))
                    Obj.ResID_Value = IIf(IsDBNull(dr("ResID_Value")), "", dr("ResID_Value"))
                    Obj.ResID_Type = IIf(IsDBNull(dr("ResID_Type")), "", dr("ResID_Type"))
                    Obj.ResID_Source = IIf(IsDBNull(dr("ResID_Source")), "", dr("ResID_Source"))
                    Obj.Comments = IIf(IsDBNull(dr("Comments")), "", dr("Comments"))
                    Obj.SpecialRq = IIf(IsDBNull(dr("SpecialRq")), "", dr("SpecialRq"))
                    Obj.MembershipID = IIf(IsDBNull(dr("MembershipID")), "", dr("MembershipID"))
                    ' Rows in this list passed the Estatus > 0 filter, so Estatus is non-null and
                    ' positive here. The 0 fallback cannot apply on this path.
                    Obj.Estatus = IIf(IsDBNull(dr("Estatus")), 0, dr("Estatus"))
                    Obj.IdPMS = IIf(IsDBNull(dr("IdPMS")), 0, dr("IdPMS"))
                    Obj.EchoToken = IIf(IsDBNull(dr("EchoToken")), 0, dr("EchoToken"))


                    ' Each row gets its own new entity, so later changes to one list item do not
                    ' affect the others.
                    Lista.Add(Obj)
                Next
            End If

            ' The caller gets the pending rows, or an empty list.
            Return Lista

        Catch ex As Exception
            Dim sMsg As String = String.Format("CLS_ReservacionesTCDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(sMsg)
            Throw New Exception(sMsg)
        End Try

    End Function


    ''' <summary>
    ''' Insertar Reservaciones TC
    ''' </summary>
    ''' <param name="EntityObject">Objeto de la Entidad Reservaciones TC</param>
    ''' <returns>Identificador del Registro</returns>
    Public Function Insert(ByVal EntityObject As CLS_ReservacionesTCINFO) As Integer
        ' Builds one CLS_FieldValues entry per column and hands the list to InsertinBook, which
        ' writes the new record under BookName. Whatever InsertinBook returns is passed straight
        ' back to the caller.
        Try
            ' An entity of Nothing goes to the Else branch, whose exception is caught below and
            ' rethrown with the "CLS_ReservacionesTCDAL.Insert: " prefix.
            If Not EntityObject Is Nothing Then
                ' Each entry pairs a column name with the entity's value and a FieldType that
                ' tells the book functions how to write the value.
                Dim fields As List(Of CLS_FieldValues) = New List(Of CLS_FieldValues)

                With EntityObject
                    ' num_doc is not in this list, so the key of the new row is left to
                    ' InsertinBook. UniqueID is written as a string even though the query methods
                    ' fall back to 0 when it is null.
                    fields.Add(New CLS_FieldValues("UniqueID", .UniqueID, FieldType.typeString))
                    fields.Add(New CLS_FieldValues("MessageId", .MessageId, FieldType.typeString))
                    fields.Add(New CLS_FieldValues("Version", .Version, FieldType.typeString))
                    fields.Add(New CLS_FieldValues("MarketCode", .MarketCode, FieldType.typeString))
                    fields.Add(New CLS_FieldValues("SourceOfBusiness", .SourceOfBusiness, FieldType.typeString))
                    fields.Add(New CLS_FieldValues("RatePlanCode", .RatePlanCode, FieldType.typeString))
                    fields.Add(New CLS_FieldValues("RoomTypeCode", .RoomTypeCode, FieldType.typeString))
                    fields.Add(New CLS_FieldValues("NumberOfUnits", .NumberOfUnits, FieldType.typeString))
                    fields.Add(New CLS_FieldValues("RatePlanCategory", .RatePlanCategory, FieldType.typeString))
                    fields.Add(New CLS_FieldValues("EffectiveDate", .EffectiveDate, FieldType.typeString))
                    fields.Add(New CLS_FieldValues("ExpireDate", .ExpireDate, FieldType.typeString))
                    fields.Add(New CLS_FieldValues("RateTimeUnit", .RateTimeUnit, FieldType.typeString))
                    fields.Add(New CLS_FieldValues("UnitMultiplier", .UnitMultiplier, FieldType.typeString))
                    fields.Add(New CLS_FieldValues("AmountBeforeTax", .AmountBeforeTax, FieldType.typeString))
                    fields.Add(New CLS_FieldValues("AmountAfterTax", .AmountAfterTax, FieldType.typeString))
                    fields.Add(New CLS_FieldValues("CurrencyCode", .CurrencyCode, FieldType.typeString))
                    fields.Add(New CLS_FieldValues("Amount", .Amount, FieldType.typeString))
                    fields.Add(New CLS_FieldValues("IsPerRoom", .IsPerRoom, FieldType.typeString))
                    fields.Add(New CLS_FieldValues("AgeQualifyingCode", .AgeQualifyingCode, FieldType.typeString))
                    fields.Add(New CLS_FieldValues("Count", .Count, FieldType.typeString))
                    fields.Add(New CLS_FieldValues("AgeQualifyingCode2", .AgeQualifyingCode2, FieldType.typeString))
                    fields.Add(New CLS_FieldValues("Count2", .Count2, FieldType.typeString))
                    fields.Add(New CLS_FieldValues("Start", .Start, FieldType.typeString))
                    fields.Add(New CLS_FieldValues("Endd", .Endd, FieldType.typeString))
                    fields.Add(New CLS_FieldValues("GuaranteeCode", .GuaranteeCode, FieldType.typeString))
                    fields.Add(New CLS_FieldValues("GuaranteeType", .GuaranteeType, FieldType.typeString))
                    fields.Add(New CLS_FieldValues("CardType", .CardType, FieldType.typeString))
                    fields.Add(New CLS_FieldValues("CardCode", .CardCode, FieldType.typeString))
                    fields.Add(New CLS_FieldValues("CardNumber", .CardNumber, FieldType.typeString))
                    fields.Add(New CLS_FieldValues("CardExpireDate", .CardExpireDate, FieldType.typeString))
                    fields.Add(New CLS_FieldValues("CardHolderName", .CardHolderName, FieldType.typeString))
                    fields.Add(New CLS_FieldValues("HotelCode", .HotelCode, FieldType.typeString))
                    fields.Add(New CLS_FieldValues("RPH", .RPH, FieldType.typeString))
                    fields.Add(New CLS_FieldValues("ResGuestRPH", .ResGuestRPH, FieldType.typeString))
                    fields.Add(New CLS_FieldValues("PrimaryIndicator", .PrimaryIndicator, FieldType.typeString))
                    fields.Add(New CLS_FieldValues("NamePrefix", .NamePrefix, FieldType.typeString))
                    fields.Add(New CLS_FieldValues("GivenName", .GivenName, FieldType.typeString))
                    fields.Add(New CLS_FieldValues("Surname", .Surname, FieldType.typeString))
                    fields.Add(New CLS_FieldValues("PhoneLocationType", .PhoneLocationType, FieldType.typeString))
                    fields.Add(New CLS_FieldValues("PhoneTechType", .PhoneTechType, FieldType.typeString))
                    fields.Add(New CLS_FieldValues("PhoneNumber", .PhoneNumber, FieldType.typeString))
                    fields.Add(New CLS_FieldValues("FormattedInd", .FormattedInd, FieldType.typeString))
                    fields.Add(New CLS_FieldValues("Email", .Email, FieldType.typeString))
                    fields.Add(New CLS_FieldValues("AddressLine", .AddressLine, FieldType.typeString))
                    fields.Add(New CLS_FieldValues("CityName", .CityName, FieldType.typeString))
                    fields.Add(New CLS_FieldValues("PostalCode", .PostalCode, FieldType.typeString))
                    fields.Add(New CLS_FieldValues("StateCode", .StateCode, FieldType.typeString))
                    fields.Add(New CLS_FieldValues("StateProv", .StateProv, FieldType.typeString))
                    fields.Add(New CLS_FieldValues("ContryCode", .ContryCode, FieldType.typeString))
                    fields.Add(New CLS_FieldValues("CountryName", .CountryName, FieldType.typeString))
                    fields.Add(New CLS_FieldValues("ResID_Value", .ResID_Value, FieldType.typeString))
                    fields.Add(New CLS_FieldValues("ResID_Type", .ResID_Type, FieldType.typeString))
                    fields.Add(New CLS_FieldValues("ResID_Source", .ResID_Source, FieldType.typeString))
                    fields.Add(New CLS_FieldValues("Comments", .Comments, FieldType.typeString))
                    fields.Add(New CLS_FieldValues("SpecialRq", .SpecialRq, FieldType.typeString))
                    fields.Add(New CLS_FieldValues("MembershipID", .MembershipID, FieldType.typeString))
                    ' Estatus and IdPMS are the only fields sent as typeNumber, and their values
                    ' must convert to numbers. Every other column, EchoToken included, is sent as
                    ' typeString.
                    fields.Add(New CLS_FieldValues("Estatus", .Estatus, FieldType.typeNumber))
                    fields.Add(New CLS_FieldValues("IdPMS", .IdPMS, FieldType.typeNumber))
                    fields.Add(New CLS_FieldValues("EchoToken", .EchoToken, FieldType.typeString))


                End With

                ' The third argument is passed as Nothing, and BookName together with the system
                ' connection string selects where the record goes.
                Return CoreFoundation.eBOOK.DataLayer.Functions.InsertinBook(BookName, fields, Nothing, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

            Else
                ' This exception is raised inside the Try, so callers see it only as the text of
                ' the wrapped message.
                Throw New Exception("No recibí el parámetro de Departamento.")
            End If
        Catch ex As Exception
            ' The Insert prefix sets these console messages apart from those of the read methods.
            Dim sMsg As String = String.Format("CLS_ReservacionesTCDAL.Insert: {0}", ex.Message)
            Console.WriteLine(sMsg)
            Throw New Exception(sMsg)
        End Try
    End Function

    ''' <summary>
    ''' Actualizar Reservaciones TC
    ''' </summary>
    ''' <param name="EntityObject">Objeto de la Entidad Reservaciones TC</param>
    ''' <returns>Numero de Registros Afectados</returns>
    Public Function Update(ByVal EntityObject As CLS_ReservacionesTCINFO) As Integer
        ' Sends every column of the entity, including its key, to UpdateinBook and returns what
        ' that call reports. Like Insert, it rejects an entity of Nothing by throwing inside the
        ' Try.
        Try

            ' An entity of Nothing skips the update and produces the wrapped exception.
            If Not EntityObject Is Nothing Then

                ' This outer With block only encloses Keys and Fields. The inner With adds the
                ' field list, using the same members.
                With EntityObject
                    ' Keys refers to the same object as EntityObject, not a copy, so Keys.Id below
                    ' is the Id value at the time of the call.
                    Dim Keys As CLS_ReservacionesTCINFO = EntityObject
                    Dim Fields As List(Of CLS_FieldValues) = New List(Of CLS_FieldValues)
                    With EntityObject
                        ' Unlike Insert, num_doc is included here as a number, taken from the
                        ' entity's Id, so the update also writes the key column.
                        Fields.Add(New CLS_FieldValues("num_doc", .Id, FieldType.typeNumber))
                        Fields.Add(New CLS_FieldValues("UniqueID", .UniqueID, FieldType.typeString))
                        Fields.Add(New CLS_FieldValues("MessageId", .MessageId, FieldType.typeString))
                        Fields.Add(New CLS_FieldValues("Version", .Version, FieldType.typeString))
                        Fields.Add(New CLS_FieldValues("MarketCode", .MarketCode, FieldType.typeString))
                        Fields.Add(New CLS_FieldValues("SourceOfBusiness", .SourceOfBusiness, FieldType.typeString))
                        Fields.Add(New CLS_FieldValues("RatePlanCode", .RatePlanCode, FieldType.typeString))
                        Fields.Add(New CLS_FieldValues("RoomTypeCode", .RoomTypeCode, FieldType.typeString))
                        Fields.Add(New CLS_FieldValues("NumberOfUnits", .NumberOfUnits, FieldType.typeString))
                        Fields.Add(New CLS_FieldValues("RatePlanCategory", .RatePlanCategory, FieldType.typeString))
                        Fields.Add(New CLS_FieldValues("EffectiveDate", .EffectiveDate, FieldType.typeString))
                        Fields.Add(New CLS_FieldValues("ExpireDate", .ExpireDate, FieldType.typeString))
                        Fields.Add(New CLS_FieldValues("RateTimeUnit", .RateTimeUnit, FieldType.typeString))
                        Fields.Add(New CLS_FieldValues("UnitMultiplier", .UnitMultiplier, FieldType.typeString))
                        Fields.Add(New CLS_FieldValues("AmountBeforeTax", .AmountBeforeTax, FieldType.typeString))
                        Fields.Add(New CLS_FieldValues("AmountAfterTax", .AmountAfterTax, FieldType.typeString))
                        Fields.Add(New CLS_FieldValues("CurrencyCode", .CurrencyCode, FieldType.typeString))
                        Fields.Add(New CLS_FieldValues("Amount", .Amount, FieldType.typeString))
                        Fields.Add(New CLS_FieldValues("IsPerRoom", .IsPerRoom, FieldType.typeString))
                        Fields.Add(New CLS_FieldValues("AgeQualifyingCode", .AgeQualifyingCode, FieldType.typeString))
                        Fields.Add(New CLS_FieldValues("Count", .Count, FieldType.typeString))
                        Fields.Add(New CLS_FieldValues("AgeQualifyingCode2", .AgeQualifyingCode2, FieldType.typeString))
                        Fields.Add(New CLS_FieldValues("Count2", .Count2, FieldType.typeString))
                        Fields.Add(New CLS_FieldValues("Start", .Start, FieldType.typeString))
                        Fields.Add(New CLS_FieldValues("Endd", .Endd, FieldType.typeString))
                        Fields.Add(New CLS_FieldValues("GuaranteeCode", .GuaranteeCode, FieldType.typeString))
                        Fields.Add(New CLS_FieldValues("GuaranteeType", .GuaranteeType, FieldType.typeString))
                        Fields.Add(New CLS_FieldValues("CardType", .CardType, FieldType.typeString))
                        Fields.Add(New CLS_FieldValues("CardCode", .CardCode, FieldType.typeString))
                        Fields.Add(New CLS_FieldValues("CardNumber", .CardNumber, FieldType.typeString))
                        Fields.Add(New CLS_FieldValues("CardExpireDate", .CardExpireDate, FieldType.typeString))
                        Fields.Add(New CLS_FieldValues("CardHolderName", .CardHolderName, FieldType.typeString))
                        Fields.Add(New CLS_FieldValues("HotelCode", .HotelCode, FieldType.typeString))
                        Fields.Add(New CLS_FieldValues("RPH", .RPH, FieldType.typeString))
                        Fields.Add(New CLS_FieldValues("ResGuestRPH", .ResGuestRPH, FieldType.typeString))
                        Fields.Add(New CLS_FieldValues("PrimaryIndicator", .PrimaryIndicator, FieldType.typeString))
                        Fields.Add(New CLS_FieldValues("NamePrefix", .NamePrefix, FieldType.typeString))
                        Fields.Add(New CLS_FieldValues("GivenName", .GivenName, FieldType.typeString))
                        Fields.Add(New CLS_FieldValues("Surname", .Surname, FieldType.typeString))
                        Fields.Add(New CLS_FieldValues("PhoneLocationType", .PhoneLocationType, FieldType.typeString))
                        Fields.Add(New CLS_FieldValues("PhoneTechType", .PhoneTechType, FieldType.typeString))
                        Fields.Add(New CLS_FieldValues("PhoneNumber", .PhoneNumber, FieldType.typeString))
                        Fields.Add(New CLS_FieldValues("FormattedInd", .FormattedInd, FieldType.typeString))
                        Fields.Add(New CLS_FieldValues("Email", .Email, FieldType.typeString))
                        Fields.Add(New CLS_FieldValues("AddressLine", .AddressLine, FieldType.typeString))
                        Fields.Add(New CLS_FieldValues("CityName", .CityName, FieldType.typeString))
                        Fields.Add(New CLS_FieldValues("PostalCode", .PostalCode, FieldType.typeString))
                        Fields.Add(New CLS_FieldValues("StateCode", .StateCode, FieldType.typeString))
                        Fields.Add(New CLS_FieldValues("StateProv", .StateProv, FieldType.typeString))
                        Fields.Add(New CLS_FieldValues("ContryCode", .ContryCode, FieldType.typeString))
                        Fields.Add(New CLS_FieldValues("CountryName", .CountryName, FieldType.typeString))
                        Fields.Add(New CLS_FieldValues("ResID_Value", .ResID_Value, FieldType.typeString))
                        Fields.Add(New CLS_FieldValues("ResID_Type", .ResID_Type, FieldType.typeString))
                        Fields.Add(New CLS_FieldValues("ResID_Source", .ResID_Source, FieldType.typeString))
                        Fields.Add(New CLS_FieldValues("Comments", .Comments, FieldType.typeString))
                        Fields.Add(New CLS_FieldValues("SpecialRq", .SpecialRq, FieldType.typeString))
                        Fields.Add(New CLS_FieldValues("MembershipID", .MembershipID, FieldType.typeString))
                        ' As in Insert, Estatus and IdPMS are sent as numbers and the rest as
                        ' strings, so the field types match the ones used when the row was
                        ' written.
                        Fields.Add(New CLS_FieldValues("Estatus", .Estatus, FieldType.typeNumber))
                        Fields.Add(New CLS_FieldValues("IdPMS", .IdPMS, FieldType.typeNumber))
                        Fields.Add(New CLS_FieldValues("EchoToken", .EchoToken, FieldType.typeString))

                    End With
                    ' Keys.Id picks the record to change, and the whole field list overwrites it.
                    ' Every property the caller left unset is written as well, so callers normally
                    ' load the entity first with GetEntityObject.
                    Return CoreFoundation.eBOOK.DataLayer.Functions.UpdateinBook(BookName, Fields, Nothing, Keys.Id, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                End With
            Else
                ' This exception has the same text as in Insert, and the catch below adds the
                ' Update prefix to it.
                Throw New Exception("No recibí el parámetro de Departamento.")
            End If
        Catch ex As Exception
            ' The Update prefix appears in the console message and in the text of the new
            ' exception.
            Dim sMsg As String = String.Format("CLS_ReservacionesTCDAL.Update: {0}", ex.Message)
            Console.WriteLine(sMsg)
            Throw New Exception(sMsg)
        End Try
    End Function

    ''' <summary>
    ''' Actualizar el Estatus de un Registro
    ''' </summary>
    ''' <param name="Id">Identificador de la Reservacion TC</param>
    ''' <param name="Estatus">Nuevo Estatus</param>
    ''' <returns>Numero de Registros Afectados</returns>
    Public Function SetEstatus(ByVal Id As Integer, ByVal Estatus As Integer) As Integer
        ' Changes only the Estatus column of one row, without loading or rewriting the rest of the
        ' record. This is the lighter alternative to Update when just the status moves.
        Try
            ' The table comes from the same BookName lookup as the reads, so this method and
            ' GetReservasPendientes always target the same table.
            Dim TableName = CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            ' Both values are Integers and are formatted straight into the statement. For example,
            ' Id 15 and Estatus 0 give "Update <table> set Estatus = 0 where num_doc = 15", after
            ' which that row no longer appears in GetReservasPendientes. The return value is the
            ' count from ExecuteNonQuery, which is 0 when no row has that num_doc.
            Return PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery(String.Format("Update {0} set Estatus = {1} where num_doc = {2}", TableName, Estatus, Id), PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
        Catch ex As Exception
            ' Failures are reported with the SetEstatus prefix.
            Dim sMsg As String = String.Format("CLS_ReservacionesTCDAL.SetEstatus: {0}", ex.Message)
            Console.WriteLine(sMsg)
            Throw New Exception(sMsg)
        End Try
    End Function

    ''' <summary>
    ''' Obtener Entidad Reservaciones TC
    ''' </summary>
    ''' <param name="ResID_Value">Identificador de la Reservacion en el canal</param>
    Public Overloads Function [GetEntityObjectByResID](ByVal ResID_Value As String) As CLS_ReservacionesTCINFO
        ' Lookup by the ResID_Value column. It follows the same resolve, query and copy-first-row
        ' path as the UniqueId overload. A missing match returns an unpopulated entity, not
        ' Nothing.
        Try
            Dim TableName = CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            ' Quotes in ResID_Value are doubled, so a value such as R'7 gives "ResID_Value =
            ' 'R''7'". Rows with a non-positive NUM_DOC are excluded, as in the UniqueId lookup.
            Dim dt As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where NUM_DOC > 0 AND ResID_Value = '{1}'", TableName, Replace(ResID_Value, "'", "''")), PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

            ' The entity is created before the check, so a miss returns this blank object.
            Dim Obj As New CLS_ReservacionesTCINFO

            ' If several rows share the same ResID_Value, only the first row returned is read.
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then

                ' The same mapping as the other single-row lookups, so any column change must be
                ' made here too.
                Obj.Id = IIf(IsDBNull(dt.Rows(0)("num_doc")), "", dt.Rows(0)("num_doc"))
                Obj.UniqueID = IIf(IsDBNull(dt.Rows(0)("UniqueID")), 0, dt.Rows(0)("UniqueID"))
                Obj.MessageId = IIf(IsDBNull(dt.Rows(0)("MessageId")), "", dt.Rows(0)("MessageId"))
                Obj.Version = IIf(IsDBNull(dt.Rows(0)("Version")), "", dt.Rows(0)("Version"))
                Obj.MarketCode = IIf(IsDBNull(dt.Rows(0)("MarketCode")), "", dt.Rows(0)("MarketCode"))
                Obj.SourceOfBusiness = IIf(IsDBNull(dt.Rows(0)("SourceOfBusiness")), "", dt.Rows(0)("SourceOfBusiness"))
                Obj.RatePlanCode = IIf(IsDBNull(dt.Rows(0)("RatePlanCode")), "", dt.Rows(0)("RatePlanCode"))
                Obj.RoomTypeCode = IIf(IsDBNull(dt.Rows(0)("RoomTypeCode")), "", dt.Rows(0)("RoomTypeCode"))
                Obj.NumberOfUnits = IIf(IsDBNull(dt.Rows(0)("NumberOfUnits")), "", dt.Rows(0)("NumberOfUnits"))
                Obj.RatePlanCategory = IIf(IsDBNull(dt.Rows(0)("RatePlanCategory")), "", dt.Rows(0)("RatePlanCategory"))
                Obj.EffectiveDate = IIf(IsDBNull(dt.Rows(0)("EffectiveDate")), "", dt.Rows(0)("EffectiveDate"))
                Obj.ExpireDate = IIf(IsDBNull(dt.Rows(0)("ExpireDate")), "", dt.Rows(0)("ExpireDate"))
                Obj.RateTimeUnit = IIf(IsDBNull(dt.Rows(0)("RateTimeUnit")), "", dt.Rows(0)("RateTimeUnit"))
                Obj.UnitMultiplier = IIf(IsDBNull(dt.Rows(0)("UnitMultiplier")), "", dt.Rows(0)("UnitMultiplier"))
                Obj.AmountBeforeTax = IIf(IsDBNull(dt.Rows(0)("AmountBeforeTax")), "", dt.Rows(0)("AmountBeforeTax"))
                Obj.AmountAfterTax = IIf(IsDBNull(dt.Rows(0)("AmountAfterTax")), "", dt.Rows(0)("AmountAfterTax"))
                Obj.CurrencyCode = IIf(IsDBNull(dt.Rows(0)("CurrencyCode")), "", dt.Rows(0)("CurrencyCode"))
                Obj.Amount = IIf(IsDBNull(dt.Rows(0)("Amount")), "", dt.Rows(0)("Amount"))
                Obj.IsPerRoom = IIf(IsDBNull(dt.Rows(0)("IsPerRoom")), "", dt.Rows(0)("IsPerRoom"))
                Obj.AgeQualifyingCode = IIf(IsDBNull(dt.Rows(0)("AgeQualifyingCode")), "", dt.Rows(0)("AgeQualifyingCode"))
                Obj.Count = IIf(IsDBNull(dt.Rows(0)("Count")), "", dt.Rows(0)("Count"))
                Obj.AgeQualifyingCode2 = IIf(IsDBNull(dt.Rows(0)("AgeQualifyingCode2")), "", dt.Rows(0)("AgeQualifyingCode2"))
                Obj.Count2 = IIf(IsDBNull(dt.Rows(0)("Count2")), "", dt.Rows(0)("Count2"))
                Obj.Start = IIf(IsDBNull(dt.Rows(0)("Start")), "", dt.Rows(0)("Start"))
                Obj.Endd = IIf(IsDBNull(dt.Rows(0)("Endd")), "", dt.Rows(0)("Endd"))
                Obj.GuaranteeCode = IIf(IsDBNull(dt.Rows(0)("GuaranteeCode")), "", dt.Rows(0)("GuaranteeCode"))
                Obj.GuaranteeType = IIf(IsDBNull(dt.Rows(0)("GuaranteeType")), "", dt.Rows(0)("GuaranteeType"))
                Obj.CardType = IIf(IsDBNull(dt.Rows(0)("CardType")), "", dt.Rows(0)("CardType"))
                Obj.CardCode = IIf(IsDBNull(dt.Rows(0)("CardCode")), "", dt.Rows(0)("CardCode"))
                Obj.CardNumber = IIf(IsDBNull(dt.Rows(0)("CardNumber")), "", dt.Rows(0)("CardNumber"))
                Obj.CardExpireDate = IIf(IsDBNull(dt.Rows(0)("CardExpireDate")), "", dt.Rows(0)("CardExpireDate"))
                Obj.CardHolderName = IIf(IsDBNull(dt.Rows(0)("CardHolderName")), "", dt.Rows(0)("CardHolderName"))
                Obj.HotelCode = IIf(IsDBNull(dt.Rows(0)("HotelCode")), "", dt.Rows(0)("HotelCode"))
                Obj.RPH = IIf(IsDBNull(dt.Rows(0)("RPH")), "", dt.Rows(0)("RPH"))
                Obj.ResGuestRPH = IIf(IsDBNull(dt.Rows(0)("ResGuestRPH")), "", dt.Rows(0)("ResGuestRPH"))
                Obj.PrimaryIndicator = IIf(IsDBNull(dt.Rows(0)("PrimaryIndicator")), "", dt.Rows(0)("PrimaryIndicator"))
                Obj.NamePrefix = IIf(IsDBNull(dt.Rows(0)("NamePrefix")), "", dt.Rows(0)("NamePrefix"))
                Obj.GivenName = IIf(IsDBNull(dt.Rows(0)("GivenName")), "", dt.Rows(0)("GivenName"))
                Obj.Surname = IIf(IsDBNull(dt.Rows(0)("Surname")), "", dt.Rows(0)("Surname"))
                Obj.PhoneLocationType = IIf(IsDBNull(dt.Rows(0)("PhoneLocationType")), "", dt.Rows(0)("PhoneLocationType"))
                Obj.PhoneTechType = IIf(IsDBNull(dt.Rows(0)("PhoneTechType")), "", dt.Rows(0)("PhoneTechType"))
                Obj.PhoneNumber = IIf(IsDBNull(dt.Rows(0)("PhoneNumber")), "", dt.Rows(0)("PhoneNumber"))
                Obj.FormattedInd = IIf(IsDBNull(dt.Rows(0)("FormattedInd")), "", dt.Rows(0)("FormattedInd"))
                Obj.Email = IIf(IsDBNull(dt.Rows(0)("Email")), "", dt.Rows(0)("Email"))
                Obj.AddressLine = IIf(IsDBNull(dt.Rows(0)("AddressLine")), "", dt.Rows(0)("AddressLine"))
                Obj.CityName = IIf(IsDBNull(dt.Rows(0)("CityName")), "", dt.Rows(0)("CityName"))
                Obj.PostalCode = IIf(IsDBNull(dt.Rows(0)("PostalCode")), "", dt.Rows(0)("PostalCode"))
                Obj.StateCode = IIf(IsDBNull(dt.Rows(0)("StateCode")), "", dt.Rows(0)("StateCode"))
                Obj.StateProv = IIf(IsDBNull(dt.Rows(0)("StateProv")), "", dt.Rows(0)("StateProv"))
                Obj.ContryCode = IIf(IsDBNull(dt.Rows(0)("ContryCode")), "", dt.Rows(0)("ContryCode"))
                Obj.CountryName = IIf(IsDBNull(dt.Rows(0)("CountryName")), "", dt.Rows(0)("CountryName"))
                Obj.ResID_Value = IIf(IsDBNull(dt.Rows(0)("ResID_Value")), "", dt.Rows(0)("ResID_Value"))
                Obj.ResID_Type = IIf(IsDBNull(dt.Rows(0)("ResID_Type")), "", dt.Rows(0)("ResID_Type"))
                Obj.ResID_Source = IIf(IsDBNull(dt.Rows(0)("ResID_Source")), "", dt.Rows(0)("ResID_Source"))
                Obj.Comments = IIf(IsDBNull(dt.Rows(0)("Comments")), "", dt.Rows(0)("Comments"))
                Obj.SpecialRq = IIf(IsDBNull(dt.Rows(0)("SpecialRq")), "", dt.Rows(0)("SpecialRq"))
                Obj.MembershipID = IIf(IsDBNull(dt.Rows(0)("MembershipID")), "", dt.Rows(0)("MembershipID"))
                ' A null Estatus reads as 0, so a reservation found here with status 0 is not one
                ' that GetReservasPendientes would return.
                Obj.Estatus = IIf(IsDBNull(dt.Rows(0)("Estatus")), 0, dt.Rows(0)("Estatus"))
                Obj.IdPMS = IIf(IsDBNull(dt.Rows(0)("IdPMS")), 0, dt.Rows(0)("IdPMS"))
                Obj.EchoToken = IIf(IsDBNull(dt.Rows(0)("EchoToken")), 0, dt.Rows(0)("EchoToken"))

            End If

            ' The entity is returned whether or not the ResID_Value was found.
            Return Obj

        Catch ex As Exception
            ' This method reports errors under the GetEntityObject prefix, the same text the other
            ' lookups use.
            Dim sMsg As String = String.Format("CLS_ReservacionesTCDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(sMsg)
            Throw New Exception(sMsg)
        End Try

    End Function

#End Region


End Class
End Namespace
