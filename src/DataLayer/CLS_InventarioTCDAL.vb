' Reads and writes inventory header records of the "Inventario" book through the eBOOK data layer,
' mapping each header row to a CLS_InventarioTCINFO. Every read first resolves the physical header
' table from the book name, then runs a SELECT built as text on CONFIG.SystemConnectionString,
' then copies columns into entity objects and replaces DBNull with 0 or an empty string. Writes go
' the other way: entity properties become a CLS_FieldValues list that InsertinBook or UpdateinBook
' applies. Each method catches any failure, writes a message prefixed with the method name to the
' console, and rethrows it as a new Exception carrying that text.
Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.Common
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore.EntityObjects
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer

  Public Class CLS_InventarioTCDAL
    ''' <summary>
    ''' The key into the eBOOK layer: every method passes it to GetHeaderTableName, InsertinBook or
    ''' UpdateinBook, so the physical table is resolved on each call rather than taken from
    ''' HeaderTableName.
    ''' </summary>
    Public Const BookName As String = "Inventario"
    Public Const SubSetName As String = "SubSet-Inventario"
    Public Const HeaderTableName As String = "InventarioENC"
    Public Const DetailTableName As String = "InventarioDET"

#Region "Metodos"
    ''' <summary>
    ''' Returns the header whose NUM_DOC equals Id. When no row matches, the result is a new,
    ''' unpopulated CLS_InventarioTCINFO rather than Nothing, so callers cannot tell "not found"
    ''' from an empty record by nullness.
    ''' </summary>
    Public Function GetEntityObject(ByVal Id As Integer) As CLS_InventarioTCINFO
      Try
        Dim HeaderTable = eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
        ' Id is an Integer, so it is formatted straight into the WHERE clause without quotes.
        Dim dt = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where NUM_DOC = {1}", HeaderTable, Id), CONFIG.SystemConnectionString)

        Dim item As New CLS_InventarioTCINFO()
        If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
          ' IIf returns Object and evaluates both branches. The chosen value is converted to each
          ' property's type on assignment. HotelCode and UniqueID fall back to 0, every other
          ' column to "".
          item.Id = IIf(IsDBNull(dt.Rows(0).Item("num_doc")), "", dt.Rows(0).Item("num_doc"))
          item.HotelCode = IIf(IsDBNull(dt.Rows(0).Item("HotelCode")), 0, dt.Rows(0).Item("HotelCode"))
          item.UniqueID = IIf(IsDBNull(dt.Rows(0).Item("UniqueID")), 0, dt.Rows(0).Item("UniqueID"))
          item.MessageId = IIf(IsDBNull(dt.Rows(0).Item("MessageId")), "", dt.Rows(0).Item("MessageId"))
          item.Version = IIf(IsDBNull(dt.Rows(0).Item("Version")), "", dt.Rows(0).Item("Version"))
          item.Target = IIf(IsDBNull(dt.Rows(0).Item("Target")), "", dt.Rows(0).Item("Target"))
          item.Start = IIf(IsDBNull(dt.Rows(0).Item("Start")), "", dt.Rows(0).Item("Start"))
          item.Endd = IIf(IsDBNull(dt.Rows(0).Item("Endd")), "", dt.Rows(0).Item("Endd"))
          item.InvTypeCode = IIf(IsDBNull(dt.Rows(0).Item("InvTypeCode")), "", dt.Rows(0).Item("InvTypeCode"))
          item.Count4 = IIf(IsDBNull(dt.Rows(0).Item("Count4")), "", dt.Rows(0).Item("Count4"))
          item.Estatus = IIf(IsDBNull(dt.Rows(0).Item("Estatus")), "", dt.Rows(0).Item("Estatus"))
          item.MultiId = IIf(IsDBNull(dt.Rows(0).Item("MultiId")), "", dt.Rows(0).Item("MultiId"))
        End If
        Return item
      Catch ex As Exception
        Dim msg As String = String.Format("CLS_InventarioTCDAL.GetEntityObject: {0}", ex.Message)
        Console.WriteLine(msg)
        Throw New Exception(msg)
      End Try
    End Function

    ''' <summary>
    ''' Finds the most recent header for a UniqueID. TOP 1 with ORDER BY CVE_ENC DESC picks the row
    ''' with the highest CVE_ENC. For example, rows with CVE_ENC 7 and 12 for the same UniqueID
    ''' yield the row with 12. An unmatched Id yields an empty entity, as in GetEntityObject.
    ''' </summary>
    Public Function GetLastEntity(ByVal Id As String) As CLS_InventarioTCINFO
      Try
        Dim HeaderTable = eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
        ' A Nothing Id becomes "". Single quotes are doubled so the value stays inside the string
        ' literal; O'Hara is sent as 'O''Hara'.
        Dim dt = SqlHelper.ExecuteDatatable(String.Format("Select TOP 1 * from {0} where UniqueID = '{1}' ORDER BY CVE_ENC DESC", HeaderTable, If(Id, "").Replace("'", "''")), CONFIG.SystemConnectionString)

        Dim item As New CLS_InventarioTCINFO()
        If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
          item.Id = IIf(IsDBNull(dt.Rows(0).Item("num_doc")), "", dt.Rows(0).Item("num_doc"))
          item.HotelCode = IIf(IsDBNull(dt.Rows(0).Item("HotelCode")), 0, dt.Rows(0).Item("HotelCode"))
          item.UniqueID = IIf(IsDBNull(dt.Rows(0).Item("UniqueID")), 0, dt.Rows(0).Item("UniqueID"))
          item.MessageId = IIf(IsDBNull(dt.Rows(0).Item("MessageId")), "", dt.Rows(0).Item("MessageId"))
          item.Version = IIf(IsDBNull(dt.Rows(0).Item("Version")), "", dt.Rows(0).Item("Version"))
          item.Target = IIf(IsDBNull(dt.Rows(0).Item("Target")), "", dt.Rows(0).Item("Target"))
          item.Start = IIf(IsDBNull(dt.Rows(0).Item("Start")), "", dt.Rows(0).Item("Start"))
          item.Endd = IIf(IsDBNull(dt.Rows(0).Item("Endd")), "", dt.Rows(0).Item("Endd"))
          item.InvTypeCode = IIf(IsDBNull(dt.Rows(0).Item("InvTypeCode")), "", dt.Rows(0).Item("InvTypeCode"))
          item.Count4 = IIf(IsDBNull(dt.Rows(0).Item("Count4")), "", dt.Rows(0).Item("Count4"))
          item.Estatus = IIf(IsDBNull(dt.Rows(0).Item("Estatus")), "", dt.Rows(0).Item("Estatus"))
          item.MultiId = IIf(IsDBNull(dt.Rows(0).Item("MultiId")), "", dt.Rows(0).Item("MultiId"))
        End If
        Return item
      Catch ex As Exception
        Dim msg As String = String.Format("CLS_InventarioTCDAL.GetLastEntity: {0}", ex.Message)
        Console.WriteLine(msg)
        Throw New Exception(msg)
      End Try
    End Function

    ''' <summary>
    ''' Collects all active headers that share one MultiId. NUM_DOC &gt; 0 and Estatus &gt; 0
    ''' exclude rows with a zero or negative document number or status, so the result can be an
    ''' empty list but never Nothing.
    ''' </summary>
    Public Function GetMultiInv(ByVal MultiId As Double) As List(Of CLS_InventarioTCINFO)
      Try
        Dim HeaderTable = eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
        ' The Double is formatted by String.Format with the current culture and compared as a
        ' quoted string. For example, 12 becomes MultiId = '12'.
        Dim dt = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where NUM_DOC > 0 AND MultiId = '{1}' AND Estatus > 0", HeaderTable, MultiId), CONFIG.SystemConnectionString)

        Dim items As New List(Of CLS_InventarioTCINFO)
        If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
          ' Each row gets its own entity with the same DBNull fallbacks as the single-row readers,
          ' added in the order the query returns them.
          For Each row As DataRow In dt.Rows
            Dim data As New CLS_InventarioTCINFO()
            data.Id = IIf(IsDBNull(row.Item("num_doc")), "", row.Item("num_doc"))
            data.HotelCode = IIf(IsDBNull(row.Item("HotelCode")), 0, row.Item("HotelCode"))
            data.UniqueID = IIf(IsDBNull(row.Item("UniqueID")), 0, row.Item("UniqueID"))
            data.MessageId = IIf(IsDBNull(row.Item("MessageId")), "", row.Item("MessageId"))
            data.Version = IIf(IsDBNull(row.Item("Version")), "", row.Item("Version"))
            data.Target = IIf(IsDBNull(row.Item("Target")), "", row.Item("Target"))
            data.Start = IIf(IsDBNull(row.Item("Start")), "", row.Item("Start"))
            data.Endd = IIf(IsDBNull(row.Item("Endd")), "", row.Item("Endd"))
            data.InvTypeCode = IIf(IsDBNull(row.Item("InvTypeCode")), "", row.Item("InvTypeCode"))
            data.Count4 = IIf(IsDBNull(row.Item("Count4")), "", row.Item("Count4"))
            data.Estatus = IIf(IsDBNull(row.Item("Estatus")), "", row.Item("Estatus"))
            data.MultiId = IIf(IsDBNull(row.Item("MultiId")), "", row.Item("MultiId"))

            items.Add(data)
          Next
        End If
        Return items
      Catch ex As Exception
        Dim msg As String = String.Format("CLS_InventarioTCDAL.GetMultiInvt: {0}", ex.Message)
        Console.WriteLine(msg)
        Throw New Exception(msg)
      End Try
    End Function

    ''' <summary>
    ''' Lists headers still pending (NUM_DOC &gt; 0 and Estatus &gt; 0), optionally narrowed to one
    ''' hotel. A blank or all-space HotelCode returns pending records for every hotel.
    ''' </summary>
    Public Function GetInventarioPendiente(ByVal HotelCode As String) As List(Of CLS_InventarioTCINFO)
      Try
        Dim HeaderTable = eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
        ' HotelCode is trimmed before both the emptiness test and the filter. " 105 " yields "And
        ' HotelCode = '105'", while "  " yields no extra condition. A Nothing HotelCode fails on
        ' .Trim and surfaces through the Catch below.
        Dim strHC = If(String.IsNullOrEmpty(HotelCode.Trim), "", String.Format("And HotelCode = '{0}'", HotelCode.Trim.Replace("'", "''")))
        ' strHC is appended after the fixed conditions, so it must begin with And or be empty to
        ' keep the WHERE clause valid.
        Dim dt = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where NUM_DOC > 0 AND Estatus > 0 {1}", HeaderTable, strHC), CONFIG.SystemConnectionString)

        Dim items As New List(Of CLS_InventarioTCINFO)
        If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
          For Each row As DataRow In dt.Rows
            Dim data As New CLS_InventarioTCINFO()
            data.Id = IIf(IsDBNull(row.Item("num_doc")), "", row.Item("num_doc"))
            data.HotelCode = IIf(IsDBNull(row.Item("HotelCode")), 0, row.Item("HotelCode"))
            data.UniqueID = IIf(IsDBNull(row.Item("UniqueID")), 0, row.Item("UniqueID"))
            data.MessageId = IIf(IsDBNull(row.Item("MessageId")), "", row.Item("MessageId"))
            data.Version = IIf(IsDBNull(row.Item("Version")), "", row.Item("Version"))
            data.Target = IIf(IsDBNull(row.Item("Target")), "", row.Item("Target"))
            data.Start = IIf(IsDBNull(row.Item("Start")), "", row.Item("Start"))
            data.Endd = IIf(IsDBNull(row.Item("Endd")), "", row.Item("Endd"))
            data.InvTypeCode = IIf(IsDBNull(row.Item("InvTypeCode")), "", row.Item("InvTypeCode"))
            data.Count4 = IIf(IsDBNull(row.Item("Count4")), "", row.Item("Count4"))
            data.Estatus = IIf(IsDBNull(row.Item("Estatus")), "", row.Item("Estatus"))
            data.MultiId = IIf(IsDBNull(row.Item("MultiId")), "", row.Item("MultiId"))

            items.Add(data)
          Next
        End If
        Return items
      Catch ex As Exception
        Dim msg As String = String.Format("CLS_InventarioTCDAL.GetInventarioPendiente: {0}", ex.Message)
        Console.WriteLine(msg)
        Throw New Exception(msg)
      End Try
    End Function

    ''' <summary>
    ''' Adds a new header to the book and returns whatever InsertinBook returns. num_doc is not part
    ''' of the list, so the entity's Id is not sent on insert.
    ''' </summary>
    Public Function Insert(ByVal EntityObject As CLS_InventarioTCINFO) As Integer
      Try
        If Not EntityObject Is Nothing Then
          Dim list = New List(Of CLS_FieldValues)()
          With EntityObject
            list.Add(New CLS_FieldValues("HotelCode", .HotelCode))
            list.Add(New CLS_FieldValues("UniqueID", .UniqueID))
            list.Add(New CLS_FieldValues("MessageId", .MessageId))
            list.Add(New CLS_FieldValues("Version", .Version))
            list.Add(New CLS_FieldValues("Target", .Target))
            list.Add(New CLS_FieldValues("Start", .Start))
            list.Add(New CLS_FieldValues("Endd", .Endd))
            list.Add(New CLS_FieldValues("InvTypeCode", .InvTypeCode))
            list.Add(New CLS_FieldValues("Count4", .Count4))
            ' Estatus and MultiId are the only fields tagged ftNumeric. The rest use the
            ' CLS_FieldValues constructor's default type.
            list.Add(New CLS_FieldValues("Estatus", .Estatus, eBOOK.DataLayer.ModEnums.FieldType.ftNumeric))
            list.Add(New CLS_FieldValues("MultiId", .MultiId, eBOOK.DataLayer.ModEnums.FieldType.ftNumeric))
          End With
          Return eBOOK.DataLayer.Functions.InsertinBook(BookName, list, Nothing, CONFIG.SystemConnectionString)
        Else
          ' A Nothing entity raises here and is caught by the surrounding Catch, so callers
          ' receive it with the "CLS_InventarioTCDAL.Insert:" prefix like any other failure.
          Throw New Exception("No recibí el parámetro de .")
        End If
      Catch ex As Exception
        Dim msg As String = String.Format("CLS_InventarioTCDAL.Insert: {0}", ex.Message)
        Console.WriteLine(msg)
        Throw New Exception(msg)
      End Try
    End Function
    ''' <summary>
    ''' Rewrites every mapped column of an existing header and returns UpdateinBook's result. All
    ''' fields are sent, not just changed ones, so an entity loaded with DBNull fallbacks writes
    ''' those 0 or "" values back.
    ''' </summary>
    Public Function Update(ByVal EntityObject As CLS_InventarioTCINFO) As Integer
      Try
        If Not EntityObject Is Nothing Then
          With EntityObject
            Dim list = New List(Of CLS_FieldValues)()
            ' num_doc is sent as a numeric field and also passed separately as EntityObject.Id to
            ' UpdateinBook below, so both must refer to the same document.
            list.Add(New CLS_FieldValues("num_doc", .Id, eBOOK.DataLayer.ModEnums.FieldType.ftNumeric))
            list.Add(New CLS_FieldValues("HotelCode", .HotelCode))
            list.Add(New CLS_FieldValues("UniqueID", .UniqueID))
            list.Add(New CLS_FieldValues("MessageId", .MessageId))
            list.Add(New CLS_FieldValues("Version", .Version))
            list.Add(New CLS_FieldValues("Target", .Target))
            list.Add(New CLS_FieldValues("Start", .Start))
            list.Add(New CLS_FieldValues("Endd", .Endd))
            list.Add(New CLS_FieldValues("InvTypeCode", .InvTypeCode))
            list.Add(New CLS_FieldValues("Count4", .Count4))
            list.Add(New CLS_FieldValues("Estatus", .Estatus, eBOOK.DataLayer.ModEnums.FieldType.ftNumeric))
            list.Add(New CLS_FieldValues("MultiId", .MultiId, eBOOK.DataLayer.ModEnums.FieldType.ftNumeric))

            Return eBOOK.DataLayer.Functions.UpdateinBook(BookName, list, Nothing, EntityObject.Id, CONFIG.SystemConnectionString)
          End With
        Else
          ' As in Insert, a Nothing entity raises here and reaches the caller wrapped with the
          ' "CLS_InventarioTCDAL.Update:" prefix.
          Throw New Exception("No recibí el parámetro de .")
        End If
      Catch ex As Exception
        Dim msg As String = String.Format("CLS_InventarioTCDAL.Update: {0}", ex.Message)
        Console.WriteLine(msg)
        Throw New Exception(msg)
      End Try
    End Function
#End Region

  End Class

End Namespace
