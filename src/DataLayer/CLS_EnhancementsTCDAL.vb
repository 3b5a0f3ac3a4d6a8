' Reads, inserts, updates and soft-deletes rows of the "Enhancements" book by building SQL strings
' and calling the shared eBOOK helper functions against CONFIG.SystemConnectionString. The
' physical table name is looked up at run time from BookName, and every table column is copied to
' or from a CLS_EnhancementsTCINFO property by the same column name. Delete marks rows by negating
' NUM_DOC, and GetEnhancements skips rows whose NUM_DOC is not positive. Each method wraps any
' failure in a new Exception whose message is prefixed with the class and method name.
Imports System
Imports LORVAVEX.PROCNASA.DataAccess
Imports System.Data
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.[GLOBAL]
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore.EntityObjects

Namespace DataLayer

''' <summary>
''' Keeps no instance state, so one instance can serve any number of calls.
''' </summary>
Public Class CLS_EnhancementsTCDAL

#Region "Constants"

    ''' <summary>
    ''' BookName is the key that the eBOOK helpers use to resolve the table, and it is also the root
    ''' of the three derived names below.
    ''' </summary>
    Public Const BookName As String = "Enhancements"
    ''' <summary>
    ''' Evaluates to "SubSet-Enhancements".
    ''' </summary>
    Public Const SubSetName As String = "SubSet-" & BookName
    ''' <summary>
    ''' Evaluates to "EnhancementsENC". The queries in this class get their table name from
    ''' GetHeaderTableName rather than from this constant.
    ''' </summary>
    Public Const HeaderTableName As String = BookName & "ENC"
    ''' <summary>
    ''' Evaluates to "EnhancementsDET". Insert and Update pass Nothing for detail values, so they
    ''' write no detail rows.
    ''' </summary>
    Public Const DetailTableName As String = BookName & "DET"

#End Region

#Region "Selects"

    ''' <summary>
    ''' Loads the single row whose NUM_DOC equals Id and maps it onto a new entity.
    ''' </summary>
    Public Function GetEntityObject(ByVal Id As Integer) As CLS_EnhancementsTCINFO

        Try
            Dim TableName As String = CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
            ' Id is an Integer, so the formatted value holds only digits and an optional minus
            ' sign. There is no NUM_DOC > 0 filter, so a row soft-deleted from 15 to -15 is found
            ' only by passing -15.
            Dim SQL As String = String.Format("Select * from {0} where NUM_DOC = {1}", TableName, Id)
            Dim dt As DataTable = SqlHelper.ExecuteDatatable(SQL, CONFIG.SystemConnectionString)
            Dim oEntity As New CLS_EnhancementsTCINFO

            ' When no row matches, the method returns a freshly constructed entity rather than
            ' Nothing, so callers must check its fields to detect a miss. Only the first row is
            ' read.
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                ' Each IIf replaces DBNull with a default before assignment. ResId and
                ' ServiceInventoryCode default to 0, and every other column defaults to "".
                oEntity.Id = IIf(IsDBNull(dt.Rows(0).Item("num_doc")), "", dt.Rows(0).Item("num_doc"))
                oEntity.ResId = IIf(IsDBNull(dt.Rows(0).Item("ResId")), 0, dt.Rows(0).Item("ResId"))
                oEntity.ServiceInventoryCode = IIf(IsDBNull(dt.Rows(0).Item("ServiceInventoryCode")), 0, dt.Rows(0).Item("ServiceInventoryCode"))
                oEntity.Inclusive = IIf(IsDBNull(dt.Rows(0).Item("Inclusive")), "", dt.Rows(0).Item("Inclusive"))
                oEntity.Quantity = IIf(IsDBNull(dt.Rows(0).Item("Quantity")), "", dt.Rows(0).Item("Quantity"))
                oEntity.ServicePricingType = IIf(IsDBNull(dt.Rows(0).Item("ServicePricingType")), "", dt.Rows(0).Item("ServicePricingType"))
                oEntity.AmountBeforeTax = IIf(IsDBNull(dt.Rows(0).Item("AmountBeforeTax")), "", dt.Rows(0).Item("AmountBeforeTax"))
                oEntity.AmountAfterTax = IIf(IsDBNull(dt.Rows(0).Item("AmountAfterTax")), "", dt.Rows(0).Item("AmountAfterTax"))
                oEntity.CurrencyCode = IIf(IsDBNull(dt.Rows(0).Item("CurrencyCode")), "", dt.Rows(0).Item("CurrencyCode"))
                oEntity.Start = IIf(IsDBNull(dt.Rows(0).Item("Start")), "", dt.Rows(0).Item("Start"))
                oEntity.Endd = IIf(IsDBNull(dt.Rows(0).Item("Endd")), "", dt.Rows(0).Item("Endd"))
                oEntity.Name = IIf(IsDBNull(dt.Rows(0).Item("Name")), "", dt.Rows(0).Item("Name"))
                oEntity.GuestViewable = IIf(IsDBNull(dt.Rows(0).Item("GuestViewable")), "", dt.Rows(0).Item("GuestViewable"))
                oEntity.Text = IIf(IsDBNull(dt.Rows(0).Item("Text")), "", dt.Rows(0).Item("Text"))
                oEntity.AgeQualifyingCode10 = IIf(IsDBNull(dt.Rows(0).Item("AgeQualifyingCode10")), "", dt.Rows(0).Item("AgeQualifyingCode10"))
                oEntity.AgeQualifyingCode8 = IIf(IsDBNull(dt.Rows(0).Item("AgeQualifyingCode8")), "", dt.Rows(0).Item("AgeQualifyingCode8"))
            End If

            Return oEntity

        Catch ex As Exception
            ' The rethrown exception carries only this message text. The original exception's type
            ' and stack trace are not attached as an inner exception.
            Dim msg As String = String.Format("CLS_EnhancementsTCDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(msg)
#If DEBUG Then
            ' In DEBUG builds, Stop breaks into an attached debugger before the rethrow.
            Stop
#End If
            Throw New Exception(msg)
        End Try

    End Function

    ''' <summary>
    ''' Returns every live row for one ResId, in whatever order the database returns them. When
    ''' nothing matches, the result is an empty list, never Nothing.
    ''' </summary>
    Public Function GetEnhancements(ByVal ResId As String) As List(Of CLS_EnhancementsTCINFO)

        Try
            Dim TableName As String = CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
            ' NUM_DOC > 0 hides rows that Delete has negated. Nothing becomes "", and single
            ' quotes are doubled, so O'Brien is sent as 'O''Brien'.
            Dim SQL As String = String.Format("Select * from {0} where NUM_DOC > 0 AND ResId = '{1}'", TableName, If(ResId, "").Replace("'", "''"))
            Dim dt As DataTable = SqlHelper.ExecuteDatatable(SQL, CONFIG.SystemConnectionString)
            Dim Lista As New List(Of CLS_EnhancementsTCINFO)

            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                For Each dr As DataRow In dt.Rows
                    Dim oEntity As New CLS_EnhancementsTCINFO
                    ' This uses the same column-to-property mapping and DBNull defaults as
                    ' GetEntityObject, applied to each row in turn.
                    oEntity.Id = IIf(IsDBNull(dr.Item("num_doc")), "", dr.Item("num_doc"))
                    oEntity.ResId = IIf(IsDBNull(dr.Item("ResId")), 0, dr.Item("ResId"))
                    oEntity.ServiceInventoryCode = IIf(IsDBNull(dr.Item("ServiceInventoryCode")), 0, dr.Item("ServiceInventoryCode"))
                    oEntity.Inclusive = IIf(IsDBNull(dr.Item("Inclusive")), "", dr.Item("Inclusive"))
                    oEntity.Quantity = IIf(IsDBNull(dr.Item("Quantity")), "", dr.Item("Quantity"))
                    oEntity.ServicePricingType = IIf(IsDBNull(dr.Item("ServicePricingType")), "", dr.Item("ServicePricingType"))
                    oEntity.AmountBeforeTax = IIf(IsDBNull(dr.Item("AmountBeforeTax")), "", dr.Item("AmountBeforeTax"))
                    oEntity.AmountAfterTax = IIf(IsDBNull(dr.Item("AmountAfterTax")), "", dr.Item("AmountAfterTax"))
                    oEntity.CurrencyCode = IIf(IsDBNull(dr.Item("CurrencyCode")), "", dr.Item("CurrencyCode"))
                    oEntity.Start = IIf(IsDBNull(dr.Item("Start")), "", dr.Item("Start"))
                    oEntity.Endd = IIf(IsDBNull(dr.Item("Endd")), "", dr.Item("Endd"))
                    oEntity.Name = IIf(IsDBNull(dr.Item("Name")), "", dr.Item("Name"))
                    oEntity.GuestViewable = IIf(IsDBNull(dr.Item("GuestViewable")), "", dr.Item("GuestViewable"))
                    oEntity.Text = IIf(IsDBNull(dr.Item("Text")), "", dr.Item("Text"))
                    oEntity.AgeQualifyingCode10 = IIf(IsDBNull(dr.Item("AgeQualifyingCode10")), "", dr.Item("AgeQualifyingCode10"))
                    oEntity.AgeQualifyingCode8 = IIf(IsDBNull(dr.Item("AgeQualifyingCode8")), "", dr.Item("AgeQualifyingCode8"))
                    Lista.Add(oEntity)
                Next
            End If

            Return Lista

        Catch ex As Exception
            Dim msg As String = String.Format("CLS_EnhancementsTCDAL.GetEnhancements: {0}", ex.Message)
            Console.WriteLine(msg)
#If DEBUG Then
            Stop
#End If
            Throw New Exception(msg)
        End Try

    End Function

#End Region

#Region " Insert, Update, Delete "

    ''' <summary>
    ''' Sends every property except Id to InsertinBook as Text fields and returns whatever Integer
    ''' that helper returns. num_doc is not supplied here.
    ''' </summary>
    Public Function Insert(ByVal EntityObject As CLS_EnhancementsTCINFO) As Integer
        Try
            If Not (EntityObject Is Nothing) Then
                ' Each CLS_FieldValues pairs a column name with its value and FieldType. The
                ' column names must match those that GetEntityObject reads back.
                Dim oHeaderFieldValues As New List(Of CLS_FieldValues)
                'Datos del Modelo
                With EntityObject
                    oHeaderFieldValues.Add(New CLS_FieldValues("ResId", .ResId, FieldType.Text))
                    oHeaderFieldValues.Add(New CLS_FieldValues("ServiceInventoryCode", .ServiceInventoryCode, FieldType.Text))
                    oHeaderFieldValues.Add(New CLS_FieldValues("Inclusive", .Inclusive, FieldType.Text))
                    oHeaderFieldValues.Add(New CLS_FieldValues("Quantity", .Quantity, FieldType.Text))
                    oHeaderFieldValues.Add(New CLS_FieldValues("ServicePricingType", .ServicePricingType, FieldType.Text))
                    oHeaderFieldValues.Add(New CLS_FieldValues("AmountBeforeTax", .AmountBeforeTax, FieldType.Text))
                    oHeaderFieldValues.Add(New CLS_FieldValues("AmountAfterTax", .AmountAfterTax, FieldType.Text))
                    oHeaderFieldValues.Add(New CLS_FieldValues("CurrencyCode", .CurrencyCode, FieldType.Text))
                    oHeaderFieldValues.Add(New CLS_FieldValues("Start", .Start, FieldType.Text))
                    oHeaderFieldValues.Add(New CLS_FieldValues("Endd", .Endd, FieldType.Text))
                    oHeaderFieldValues.Add(New CLS_FieldValues("Name", .Name, FieldType.Text))
                    oHeaderFieldValues.Add(New CLS_FieldValues("GuestViewable", .GuestViewable, FieldType.Text))
                    oHeaderFieldValues.Add(New CLS_FieldValues("Text", .Text, FieldType.Text))
                    oHeaderFieldValues.Add(New CLS_FieldValues("AgeQualifyingCode10", .AgeQualifyingCode10, FieldType.Text))
                    oHeaderFieldValues.Add(New CLS_FieldValues("AgeQualifyingCode8", .AgeQualifyingCode8, FieldType.Text))
                End With

                ' Nothing is passed as the detail field list, so only the header table receives
                ' values.
                Return CoreFoundation.eBOOK.DataLayer.Functions.InsertinBook(BookName, oHeaderFieldValues, Nothing, CONFIG.SystemConnectionString)
            Else
                ' A Nothing entity raises this exception, which the Catch below rewraps with the
                ' "CLS_EnhancementsTCDAL.Insert:" prefix.
                Throw New Exception("No recibí el parámetro de .")
            End If
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_EnhancementsTCDAL.Insert: {0}", ex.Message)
            Console.WriteLine(msg)
#If DEBUG Then
            Stop
#End If
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Rewrites all mapped columns of the row identified by EntityObject.Id through UpdateinBook
    ''' and returns that helper's Integer result.
    ''' </summary>
    Public Function Update(ByVal EntityObject As CLS_EnhancementsTCINFO) As Integer
        Try
            If Not (EntityObject Is Nothing) Then
                With EntityObject
                    Dim oHeaderFieldValues As New List(Of CLS_FieldValues)
                    ' num_doc is placed first and flagged ReadOnly, which marks it as the row key
                    ' rather than a column to overwrite. The same Id is also passed separately to
                    ' UpdateinBook below.
                    oHeaderFieldValues.Add(New CLS_FieldValues("num_doc", .Id, FieldType.ReadOnly))
                    'Datos del Modelo
                    With EntityObject
                        oHeaderFieldValues.Add(New CLS_FieldValues("ResId", .ResId, FieldType.Text))
                        oHeaderFieldValues.Add(New CLS_FieldValues("ServiceInventoryCode", .ServiceInventoryCode, FieldType.Text))
                        oHeaderFieldValues.Add(New CLS_FieldValues("Inclusive", .Inclusive, FieldType.Text))
                        oHeaderFieldValues.Add(New CLS_FieldValues("Quantity", .Quantity, FieldType.Text))
                        oHeaderFieldValues.Add(New CLS_FieldValues("ServicePricingType", .ServicePricingType, FieldType.Text))
                        oHeaderFieldValues.Add(New CLS_FieldValues("AmountBeforeTax", .AmountBeforeTax, FieldType.Text))
                        oHeaderFieldValues.Add(New CLS_FieldValues("AmountAfterTax", .AmountAfterTax, FieldType.Text))
                        oHeaderFieldValues.Add(New CLS_FieldValues("CurrencyCode", .CurrencyCode, FieldType.Text))
                        oHeaderFieldValues.Add(New CLS_FieldValues("Start", .Start, FieldType.Text))
                        oHeaderFieldValues.Add(New CLS_FieldValues("Endd", .Endd, FieldType.Text))
                        oHeaderFieldValues.Add(New CLS_FieldValues("Name", .Name, FieldType.Text))
                        oHeaderFieldValues.Add(New CLS_FieldValues("GuestViewable", .GuestViewable, FieldType.Text))
                        oHeaderFieldValues.Add(New CLS_FieldValues("Text", .Text, FieldType.Text))
                        oHeaderFieldValues.Add(New CLS_FieldValues("AgeQualifyingCode10", .AgeQualifyingCode10, FieldType.Text))
                        oHeaderFieldValues.Add(New CLS_FieldValues("AgeQualifyingCode8", .AgeQualifyingCode8, FieldType.Text))
                    End With
                    ' As in Insert, Nothing is passed for detail values, and all header columns
                    ' from the entity are sent, so any property left at its default overwrites the
                    ' stored value.
                    Return CoreFoundation.eBOOK.DataLayer.Functions.UpdateinBook(BookName, oHeaderFieldValues, Nothing, .Id, CONFIG.SystemConnectionString)
                End With
            Else
                Throw New Exception("No recibí el parámetro de .")
            End If
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_EnhancementsTCDAL.Update: {0}", ex.Message)
            Console.WriteLine(msg)
#If DEBUG Then
            Stop
#End If
            Throw New Exception(msg)
        End Try

    End Function

    ''' <summary>
    ''' ResId is matched against the ResId column, not NUM_DOC.
    ''' </summary>
    Public Function Delete(ByVal ResId As String) As Integer

        Try
            Dim TableName As String = CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
            ' Soft-deletes by negating NUM_DOC, so 42 becomes -42 and the row stays in the table.
            ' The NUM_DOC > 0 guard keeps a second call from flipping it back to positive. Every
            ' live row with this ResId is affected, and quotes are doubled as in GetEnhancements.
            Dim SQL As String = String.Format("UPDATE {0} SET NUM_DOC = NUM_DOC * -1 WHERE NUM_DOC > 0 AND ResId = '{1}'", TableName, If(ResId, "").Replace("'", "''"))
            ' Returns the Integer count from SqlHelper.ExecuteNonQuery, so 0 means no live row
            ' matched the ResId.
            Return SqlHelper.ExecuteNonQuery(SQL, CONFIG.SystemConnectionString)

        Catch ex As Exception
            Dim msg As String = String.Format("CLS_EnhancementsTCDAL.Delete: {0}", ex.Message)
            Console.WriteLine(msg)
#If DEBUG Then
            Stop
#End If
            Throw New Exception(msg)
        End Try

    End Function

#End Region

End Class


End Namespace
