' Reads profile F4 records from the header table of the ProfilesF4 book and maps the first
' matching row into a cls_ProfilesF4TCInfo. Each lookup first gets the physical table name from
' Functions.GetHeaderTableName, then runs one SQL query through SqlHelper. When nothing matches,
' callers get a new, unfilled info object rather than Nothing. Failures are written to the console
' and rethrown as a new Exception prefixed with the class and method name.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.Entities
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.General
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
	Public Class CLS_ProfilesF4TCDAL
        Public Const BookName As String = "ProfilesF4"
        Public Const SubSetName As String = "SubSet-ProfilesF4"
        Public Const HeaderTableName As String = "ProfilesF4ENC"
        Public Const DetailTableName As String = "ProfilesF4DET"

        ''' <summary>
        ''' Looks up one record by document number; Id is an Integer, so it goes into the SQL as an
        ''' unquoted numeric literal.
        ''' </summary>
        Public Function GetEntityObject(ByVal Id As Integer) As cls_ProfilesF4TCInfo
            Try
                Dim tableName = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)

                Dim dataTable As DataTable = SqlHelper.ExecuteDatatable($"Select * from {tableName} where NUM_DOC = {Id}", CONFIG.SystemConnectionString)
                Dim result As New cls_ProfilesF4TCInfo
                If Not dataTable Is Nothing AndAlso dataTable.Rows.Count > 0 Then
                    result.Id = CType(IIf(IsDBNull(dataTable.Rows(0)("num_doc")), "", dataTable.Rows(0)("num_doc")), Integer)
                    result.UniqueID = CType(IIf(IsDBNull(dataTable.Rows(0)("UniqueID")), 0, dataTable.Rows(0)("UniqueID")), String)
                    result.Type = CType(IIf(IsDBNull(dataTable.Rows(0)("Type")), "", dataTable.Rows(0)("Type")), String)
                    result.F4 = CType(IIf(IsDBNull(dataTable.Rows(0)("F4")), "", dataTable.Rows(0)("F4")), String)
                End If

                ' Only the first row is read, so any further rows are ignored.
                Return result
            Catch ex As Exception
                Dim message As String = $"CLS_ProfilesF4TCDAL.GetEntityObject: {ex.Message}"
                Console.WriteLine(message)
                Throw New Exception(message)
            End Try
        End Function

        ''' <summary>
        ''' Finds the F4 record linked to a profile through the profile's ResId, joining
        ''' Profiles.UniqueID to the F4 table's UniqueId.
        ''' </summary>
        Public Function GetProfileF4(ByVal ResId As String) As cls_ProfilesF4TCInfo
            Try
                Dim tableNameP = Functions.GetHeaderTableName("Profiles", CONFIG.SystemConnectionString)
                Dim tableName = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
                ' Doubling single quotes keeps the value inside the SQL string literal, so O'Neil
                ' becomes O''Neil; a null ResId searches for the empty string.
                Dim safeResId As String = If(ResId Is Nothing, "", ResId.Replace("'", "''"))
                ' The isnull(PF4.Num_doc,0) > 0 filter drops profiles with no joined F4 row, so
                ' only matched pairs come back.
                Dim dataTable As DataTable = SqlHelper.ExecuteDatatable($"SELECT PF4.Num_doc, P.UniqueID, PF4.F4, PF4.Type FROM {tableNameP} P LEFT OUTER JOIN {tableName} PF4 ON P.UniqueID = PF4.UniqueId WHERE (P.ResId = '{safeResId}') and isnull(PF4.Num_doc,0) > 0", CONFIG.SystemConnectionString)
                Dim result As New cls_ProfilesF4TCInfo

                If Not dataTable Is Nothing AndAlso dataTable.Rows.Count > 0 Then
                    result.Id = CType(IIf(IsDBNull(dataTable.Rows(0)("num_doc")), "", dataTable.Rows(0)("num_doc")), Integer)
                    result.UniqueID = CType(IIf(IsDBNull(dataTable.Rows(0)("UniqueID")), "", dataTable.Rows(0)("UniqueID")), String)
                    result.Type = CType(IIf(IsDBNull(dataTable.Rows(0)("Type")), "", dataTable.Rows(0)("Type")), String)
                    result.F4 = CType(IIf(IsDBNull(dataTable.Rows(0)("F4")), "", dataTable.Rows(0)("F4")), String)
                End If

                Return result
            Catch ex As Exception
                Dim message As String = $"CLS_Profilesf4TCDAL.GetProfiles: {ex.Message}"
                Console.WriteLine(message)
                Throw New Exception(message)
            End Try
        End Function

    End Class
End Namespace
