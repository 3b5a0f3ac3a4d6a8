' Stands in for the platform's eBook data layer (Functions, ModEnums.FieldType) and Common.DataLayer.CLS_FieldValues:
' book rows are written into the header tables that CLS_Book.Register creates in the system database.
Imports LORVAVEX.PROCNASA.DataAccess

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
    Public Module ModEnums
        Public Enum FieldType
            typeString
            VarChar
            Text
            [Char]
            TextField
            ftString
            Numeric
            NumericField
            Numerico
            Number
            ftNumber
            ftNumeric
            ftInteger
            typeNumber
            DoubleField
            BooleanField
            Fecha
            [Date]
            DateField
            DateTime
            [ReadOnly]
        End Enum
    End Module

    ''' <summary>The book registry tables (EB_BOOKS, EB_TEMPLATES, EB_TEMPLATE_FIELDS, EB_HELPS) of a system database.</summary>
    Friend Module BookStore
        Private ReadOnly Ready As New HashSet(Of String)

        Friend Function Cs(Optional connectionString As String = Nothing) As String
            If connectionString Is Nothing Then connectionString = PROCNASA.[GLOBAL].CONFIG?.SystemConnectionString
            If String.IsNullOrEmpty(connectionString) Then Throw New InvalidOperationException("eBook: CONFIG.SystemConnectionString is not set")
            SyncLock Ready
                If Ready.Add(connectionString) Then SqlHelper.Execute(
                    "CREATE TABLE IF NOT EXISTS EB_BOOKS (ID INTEGER PRIMARY KEY AUTOINCREMENT, NAME TEXT NOT NULL UNIQUE COLLATE NOCASE, DESCRIPTION TEXT, HEADER_TABLE TEXT, DETAIL_TABLE TEXT, TEMPLATE_ID INTEGER, MODULE_NAME TEXT);" &
                    "CREATE TABLE IF NOT EXISTS EB_TEMPLATES (ID INTEGER PRIMARY KEY AUTOINCREMENT, DESCRIPTION TEXT, VERSION TEXT);" &
                    "CREATE TABLE IF NOT EXISTS EB_TEMPLATE_FIELDS (ID INTEGER PRIMARY KEY AUTOINCREMENT, TEMPLATE_ID INTEGER, FIELD_NAME TEXT COLLATE NOCASE, DESCRIPTION TEXT, FIELD_TYPE TEXT, SECTION_TYPE TEXT, LENGTH INTEGER, DEFAULT_VALUE TEXT, HELP_ID INTEGER);" &
                    "CREATE TABLE IF NOT EXISTS EB_HELPS (ID INTEGER PRIMARY KEY AUTOINCREMENT, DESCRIPTION TEXT COLLATE NOCASE, CODE TEXT, TABLE_NAME TEXT, FIELD1 TEXT, FIELD2 TEXT, FIELD3 TEXT, HEADER1 TEXT, HEADER2 TEXT, HEADER3 TEXT, STATUS INTEGER)", connectionString)
            End SyncLock
            Return connectionString
        End Function
    End Module

    Public Module Functions
        Public Function GetHeaderTableName(BookName As String, ConnectionString As String) As String
            Dim dt = SqlHelper.Query("SELECT HEADER_TABLE FROM EB_BOOKS WHERE NAME = @p0", Cs(ConnectionString), BookName)
            If dt.Rows.Count = 0 Then Throw New Exception("eBook: book " & BookName & " is not registered")
            Return dt.Rows(0)(0)
        End Function

        ''' <summary>Inserts a header row, sets its NUM_DOC to the new CVE_ENC and returns it.</summary>
        Public Function InsertinBook(BookName As String, Header As List(Of Common.DataLayer.CLS_FieldValues), Detail As Object, ConnectionString As String) As Integer
            ConnectionString = Cs(ConnectionString)
            Dim table = GetHeaderTableName(BookName, ConnectionString)
            Dim fields = Header.Where(Function(f) Not f.FieldName.Equals("NUM_DOC", StringComparison.OrdinalIgnoreCase)).ToList
            Dim cols = String.Join(", ", fields.Select(Function(f) "[" & f.FieldName & "]"))
            Dim pars = String.Join(", ", fields.Select(Function(f, i) "@p" & i))
            Dim sql = If(fields.Count = 0, $"INSERT INTO [{table}] DEFAULT VALUES", $"INSERT INTO [{table}] ({cols}) VALUES ({pars})")
            Return SqlHelper.Query(sql & $"; UPDATE [{table}] SET NUM_DOC = CVE_ENC WHERE CVE_ENC = last_insert_rowid(); SELECT last_insert_rowid()",
                                   ConnectionString, Values(table, fields, ConnectionString)).Rows(0)(0)
        End Function

        ''' <summary>The fields' values; "True"/"False" become 1/0 in yes/no (BOOLEAN) columns, as a bit column takes them.</summary>
        Private Function Values(table As String, fields As List(Of Common.DataLayer.CLS_FieldValues), cs As String) As Object()
            Dim bits = SqlHelper.Query("SELECT UPPER(name) FROM pragma_table_info(@p0) WHERE type = 'BOOLEAN'", cs, table).Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString).ToList
            Return fields.Select(Function(f) If(bits.Contains(f.FieldName.ToUpperInvariant) AndAlso TypeOf f.Value Is String AndAlso Boolean.TryParse(f.Value, Nothing), CObj(If(CBool(f.Value), 1, 0)), f.Value)).ToArray
        End Function

        ''' <summary>Updates the header row whose NUM_DOC is Id; returns the rows affected.</summary>
        Public Function UpdateinBook(BookName As String, Header As List(Of Common.DataLayer.CLS_FieldValues), Detail As Object, Id As Integer, ConnectionString As String) As Integer
            ConnectionString = Cs(ConnectionString)
            Dim table = GetHeaderTableName(BookName, ConnectionString)
            Dim fields = Header.Where(Function(f) Not f.FieldName.Equals("NUM_DOC", StringComparison.OrdinalIgnoreCase)).ToList
            If fields.Count = 0 Then Return 0
            Dim sets = String.Join(", ", fields.Select(Function(f, i) $"[{f.FieldName}] = @p{i}"))
            Dim args = Values(table, fields, ConnectionString).ToList
            args.Add(Id)
            Return SqlHelper.Execute($"UPDATE [{table}] SET {sets} WHERE NUM_DOC = @p{fields.Count}", ConnectionString, args.ToArray)
        End Function
    End Module
End Namespace

Namespace LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
    Public Class CLS_FieldValues
        Friend ReadOnly FieldName As String
        Friend ReadOnly Value As Object

        Public Sub New(FieldName As String, Value As Object, Optional Type As eBook.DataLayer.ModEnums.FieldType = eBook.DataLayer.ModEnums.FieldType.typeString)
            Me.FieldName = FieldName
            Me.Value = SqlHelper.DbValue(Value)
        End Sub
    End Class
End Namespace
