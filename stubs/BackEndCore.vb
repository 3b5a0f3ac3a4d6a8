' Stands in for the platform's back-end API client (BackEndCore.CLS_BackEndMinetra): an in-process back end over the
' system database (CONFIG.SystemConnectionString) that connects nowhere. Login, the module's named reports, the
' registered books and their rows; each row a Hashtable with case-insensitive keys, where NULL reads as Nothing.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports System.Threading.Tasks
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess

Namespace BackEndCore
    Public Class CLS_BackEndMinetra
        ''' <summary>The reports by id (1, 2, …): name and SQL, where {Book} is that book's header table and @NAME a parameter.</summary>
        Private Shared ReadOnly Reports As String(,) = {
            {"GetInventarioPendiente", "SELECT * FROM {Inventario} WHERE NUM_DOC > 0 AND Estatus > 0 AND HotelCode = @HOTELCODE ORDER BY NUM_DOC"},
            {"GetHotelInfo", "SELECT * FROM {Hoteles} WHERE NUM_DOC > 0 AND HotelCode = @HOTELCODE"},
            {"GetReservasPendientes", "SELECT * FROM {Reservaciones} WHERE NUM_DOC > 0 AND Estatus > 0 AND HotelCode = @HOTELCODE ORDER BY NUM_DOC"},
            {"GetProfileF4", "SELECT F.NUM_DOC, P.UniqueID, F.Type, F.F4 FROM {Profiles} P JOIN {ProfilesF4} F ON P.UniqueID = F.UniqueID WHERE P.ResId = @RESID AND F.NUM_DOC > 0"},
            {"InventarioGetLastEntity", "SELECT * FROM {Inventario} WHERE UniqueID = @UNIQUEID ORDER BY CVE_ENC DESC LIMIT 1"}}

        Public Property Uri As String
        Public Property Token As String

        ''' <summary>Answers on a pool thread, as the API's HTTP call does.</summary>
        Public Function LoginAsync(IdProject As Integer, User As String, Password As String) As Task(Of Boolean)
            Return Task.Run(Function()
                                If String.IsNullOrEmpty(Password) Then Throw New UnauthorizedAccessException(String.Format("Back end: login of {0} to project {1} refused.", User, IdProject))
                                Token = Guid.NewGuid.ToString("N")
                                Return True
                            End Function)
        End Function

        Public Function GetReportsAsync(Filter As String) As Task(Of List(Of Hashtable))
            Cs()
            Dim dt As New DataTable
            dt.Columns.Add("id", GetType(Integer))
            dt.Columns.Add("nombre", GetType(String))
            For i = 0 To Reports.GetLength(0) - 1
                dt.Rows.Add(i + 1, Reports(i, 0))
            Next
            Return Task.FromResult(Where(dt, Filter))
        End Function

        Public Function GetBooksAsync(Filter As String) As Task(Of List(Of Hashtable))
            Return Task.FromResult(Where(SqlHelper.Query("SELECT ID AS cve_bloq, DESCRIPTION AS desc_doc, NAME AS nombre, HEADER_TABLE AS tabla FROM EB_BOOKS ORDER BY ID", Cs()), Filter))
        End Function

        ''' <summary>The report's rows, or Nothing when there are none.</summary>
        Public Function ExecReportAsync(IdReport As Integer, Parameters As List(Of Hashtable), Flag As Boolean) As Task(Of List(Of Hashtable))
            Dim c = Cs()
            If IdReport < 1 OrElse IdReport > Reports.GetLength(0) Then Throw New ArgumentException("Back end: no report " & IdReport)
            Dim values As New List(Of Object)
            Dim sql = Regex.Replace(Reports(IdReport - 1, 1), "\{(\w+)\}", Function(m) "[" & Functions.GetHeaderTableName(m.Groups(1).Value, c) & "]")
            sql = Regex.Replace(sql, "@\w+", Function(m)
                                                Dim p = If(Parameters, New List(Of Hashtable)).FirstOrDefault(Function(h) String.Equals(h("name"), m.Value, StringComparison.OrdinalIgnoreCase))
                                                If p Is Nothing Then Throw New ArgumentException(String.Format("Back end: report {0} needs {1}", Reports(IdReport - 1, 0), m.Value))
                                                values.Add(p("value"))
                                                Return "@p" & (values.Count - 1)
                                            End Function)
            Dim rows = Where(SqlHelper.Query(sql, c, values.ToArray), "")
            Return Task.FromResult(If(rows.Count = 0, Nothing, rows))
        End Function

        ''' <summary>The book's rows that pass the filter, by NUM_DOC; never Nothing.</summary>
        Public Function GetBookRowsAsync(IdBook As Integer, Filter As String, Extra As String) As Task(Of List(Of Hashtable))
            If Not String.IsNullOrEmpty(Extra) Then Throw New NotSupportedException("Back end: order " & Extra)
            Dim c = Cs()
            Return Task.FromResult(Where(SqlHelper.Query($"SELECT * FROM [{Functions.GetHeaderTableName(BookName(IdBook), c)}] WHERE NUM_DOC > 0 ORDER BY NUM_DOC", c), Filter))
        End Function

        ''' <summary>True when the book's row whose NUM_DOC is Id was updated.</summary>
        Public Function UpdateRowAsync(IdBook As Integer, Id As Integer, Row As List(Of Hashtable), Fields As List(Of Hashtable)) As Task(Of Boolean)
            Dim c = Cs()
            Return Task.FromResult(Functions.UpdateinBook(BookName(IdBook), Values(Row), Nothing, Id, c) > 0)
        End Function

        ''' <summary>The new row's NUM_DOC.</summary>
        Public Function CreateRowAsync(IdBook As Integer, Row As List(Of Hashtable), Fields As List(Of Hashtable)) As Task(Of Integer)
            Dim c = Cs()
            Return Task.FromResult(Functions.InsertinBook(BookName(IdBook), Values(Row), Nothing, c))
        End Function

        Private Function Cs() As String
            If String.IsNullOrEmpty(Token) Then Throw New UnauthorizedAccessException("Back end: not logged in.")
            Return BookStore.Cs()
        End Function

        Private Shared Function BookName(IdBook As Integer) As String
            Dim dt = SqlHelper.Query("SELECT NAME FROM EB_BOOKS WHERE ID = @p0", BookStore.Cs(), IdBook)
            If dt.Rows.Count = 0 Then Throw New ArgumentException("Back end: no book " & IdBook)
            Return dt.Rows(0)(0)
        End Function

        ''' <summary>Row fields {field, value, type}: a NUMERO value must be a number.</summary>
        Private Shared Function Values(Row As List(Of Hashtable)) As List(Of CLS_FieldValues)
            Return Row.Select(Function(f) New CLS_FieldValues(f("field"), If(String.Equals(f("type"), "NUMERO"), CDec(f("value")), f("value")))).ToList
        End Function

        ''' <summary>The rows that pass the filter, the back end's query language: conditions "column = value" or
        ''' "column like 'pattern'" (% and _) joined by "and"; a value is quoted ('' for ') or a number. Text compares
        ''' without regard to case, numbers by value, and NULL matches nothing.</summary>
        Private Shared Function Where(dt As DataTable, Filter As String) As List(Of Hashtable)
            Dim tests As New List(Of Func(Of Hashtable, Boolean))
            If Not String.IsNullOrWhiteSpace(Filter) Then
                For Each part In Regex.Split(Filter.Trim, "\s+and\s+(?=(?:[^']*'[^']*')*[^']*$)", RegexOptions.IgnoreCase)
                    Dim m = Regex.Match(part, "^(\w+)\s*(=|like)\s*(?:'((?:[^']|'')*)'|(-?\d+(?:\.\d+)?))$", RegexOptions.IgnoreCase)
                    If Not m.Success OrElse Not dt.Columns.Contains(m.Groups(1).Value) Then Throw New ArgumentException("Back end: bad filter " & Filter)
                    Dim col = m.Groups(1).Value, quoted = m.Groups(3).Success, lit = If(quoted, m.Groups(3).Value.Replace("''", "'"), m.Groups(4).Value)
                    Dim pattern = If(m.Groups(2).Value = "=", Nothing, New Regex("^" & Regex.Escape(lit).Replace("%", ".*").Replace("_", ".") & "$", RegexOptions.IgnoreCase Or RegexOptions.Singleline))
                    tests.Add(Function(h)
                                  If h(col) Is Nothing Then Return False
                                  Dim s = Convert.ToString(h(col), CultureInfo.InvariantCulture), a, b As Decimal
                                  If pattern IsNot Nothing Then Return pattern.IsMatch(s)
                                  If Not quoted AndAlso Decimal.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, a) AndAlso Decimal.TryParse(lit, NumberStyles.Float, CultureInfo.InvariantCulture, b) Then Return a = b
                                  Return String.Equals(s, lit, StringComparison.OrdinalIgnoreCase)
                              End Function)
                Next
            End If
            Dim rows As New List(Of Hashtable)
            For Each r As DataRow In dt.Rows
                Dim h As New Hashtable(StringComparer.OrdinalIgnoreCase)
                For Each c As DataColumn In dt.Columns
                    h(c.ColumnName) = If(IsDBNull(r(c)), Nothing, r(c))
                Next
                If tests.All(Function(t) t(h)) Then rows.Add(h)
            Next
            Return rows
        End Function
    End Class
End Namespace
