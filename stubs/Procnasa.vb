' Stands in for the platform's PROCNASA library: the global CONFIG/gUsuario, the config reader, the event
' log, the user lookup and SqlHelper, which here runs the module's SQL on SQLite files.
Imports System.IO
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace LORVAVEX.PROCNASA
    Public Module [GLOBAL]
        Public CONFIG As BusinessLayer.CLS_Config99
        Public gUsuario As Classes.CLS_USUARIO
    End Module
End Namespace

Namespace LORVAVEX.PROCNASA.BusinessLayer
    Public Class CLS_Config99
        Private ReadOnly _File As String
        Public Property SystemConnectionString As String = ""
        Public Property EstuderConnectionString As String = ""
        Public Property WelraviaConnectionString As String = ""
        Public Property PassConnectionString As String = ""
        Public Property CONN_STRING_SIST As String
        Public Property CONN_STRING_PASS As String
        Public Property CONN_STRING_BOOK As String
        Public Property CLAVE_SISTEMA As String

        Public Sub New(appName As String, Optional path As String = Nothing)
            _File = IO.Path.Combine(If(String.IsNullOrEmpty(path), AppDomain.CurrentDomain.BaseDirectory, path), appName & ".config")
        End Sub

        ''' <summary>Loads the key=value lines of the config file.</summary>
        Public Sub Read()
            If Not File.Exists(_File) Then Throw New FileNotFoundException("CLS_Config99.Read: no config file " & _File, _File)
            For Each line In File.ReadAllLines(_File)
                Dim i = line.IndexOf("="c)
                If i <= 0 Then Continue For
                Dim v = line.Substring(i + 1).Trim
                Select Case line.Substring(0, i).Trim.ToUpperInvariant
                    Case "SYSTEMCONNECTIONSTRING" : SystemConnectionString = v
                    Case "ESTUDERCONNECTIONSTRING" : EstuderConnectionString = v
                    Case "WELRAVIACONNECTIONSTRING" : WelraviaConnectionString = v
                    Case "PASSCONNECTIONSTRING" : PassConnectionString = v
                End Select
            Next
        End Sub
    End Class

    Public Class CLS_EventLog
        Public Shared Function WriteToEventLog(entry As String, Optional appName As String = "", Optional eventType As EventLogEntryType = EventLogEntryType.Information, Optional logName As String = "Application") As Boolean
            Return AppendToLogFile(String.Format("[{0}] {1}/{2}: {3}", eventType, logName, appName, entry))
        End Function

        ''' <summary>Appends a line to EventLog.log beside the program; never throws.</summary>
        Public Shared Function AppendToLogFile(message As String) As Boolean
            Try
                File.AppendAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "EventLog.log"), Now.ToString("yyyy-MM-dd HH:mm:ss ") & message & Environment.NewLine)
                Return True
            Catch
                Return False
            End Try
        End Function
    End Class
End Namespace

Namespace LORVAVEX.PROCNASA.Classes
    ''' <summary>Users kept in the table USUARIOS of the system database.</summary>
    Public Class CLS_USUARIO
        Public Property Login As String = ""

        Private Shared Function Cs() As String
            Dim c = [GLOBAL].CONFIG?.SystemConnectionString
            If String.IsNullOrEmpty(c) Then Throw New InvalidOperationException("CLS_USUARIO: CONFIG.SystemConnectionString is not set")
            DataAccess.SqlHelper.Execute("CREATE TABLE IF NOT EXISTS USUARIOS (LOGIN TEXT PRIMARY KEY COLLATE NOCASE, PASSWORD TEXT)", c)
            Return c
        End Function

        Public Shared Function ExistUsuario_(login As String, password As String) As Boolean
            Return DataAccess.SqlHelper.Query("SELECT 1 FROM USUARIOS WHERE LOGIN = @p0 AND PASSWORD = @p1", Cs(), login, password).Rows.Count > 0
        End Function

        Public Shared Function GetUsuaurioByLogin_(login As String) As CLS_USUARIO
            Dim dt = DataAccess.SqlHelper.Query("SELECT LOGIN FROM USUARIOS WHERE LOGIN = @p0", Cs(), login)
            Return If(dt.Rows.Count = 0, Nothing, New CLS_USUARIO With {.Login = dt.Rows(0)(0)})
        End Function
    End Class
End Namespace

Namespace LORVAVEX.PROCNASA.DataAccess
    Public Class SqlHelper
        Public Shared Function ExecuteDatatable(sql As String, connectionString As String) As DataTable
            Return Run(ToSqlite(sql), connectionString, True, {})
        End Function

        Public Shared Function ExecuteNonQuery(sql As String, connectionString As String) As Integer
            Return Run(ToSqlite(sql), connectionString, False, {})
        End Function

        ''' <summary>SQLite has no server or login: the database is the file named database in the folder server.</summary>
        Public Shared Function BuildSQLConnectionString(server As String, user As String, password As String, database As String) As String
            Return "Data Source=" & Path.Combine(server, database)
        End Function

        ''' <summary>The stand-ins' own SQLite SQL; values bound as @p0, @p1, …</summary>
        Friend Shared Function Query(sql As String, cs As String, ParamArray values() As Object) As DataTable
            Return Run(sql, cs, True, values)
        End Function

        Friend Shared Function Execute(sql As String, cs As String, ParamArray values() As Object) As Integer
            Return Run(sql, cs, False, values)
        End Function

        ''' <summary>How a value is stored: dates as ISO text, booleans as 1/0, Nothing as NULL.</summary>
        Friend Shared Function DbValue(v As Object) As Object
            If v Is Nothing Then Return DBNull.Value
            If TypeOf v Is Date Then Return CDate(v).ToString(If(CDate(v).TimeOfDay = TimeSpan.Zero, "yyyy-MM-dd", "yyyy-MM-dd HH:mm:ss"))
            If TypeOf v Is Boolean Then Return If(CBool(v), 1, 0)
            Return v
        End Function

        Private Shared Function Run(sql As String, cs As String, asTable As Boolean, values() As Object) As Object
            Using cn As New SqliteConnection(cs), cmd = cn.CreateCommand()
                cn.Open()
                cmd.CommandText = sql
                For i = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, DbValue(values(i)))
                Next
                If Not asTable Then Return cmd.ExecuteNonQuery()
                Dim dt As New DataTable
                Using r = cmd.ExecuteReader()
                    For i = 0 To r.FieldCount - 1
                        dt.Columns.Add(r.GetName(i), GetType(Object))
                    Next
                    While r.Read()
                        Dim row(r.FieldCount - 1) As Object
                        r.GetValues(row)
                        dt.Rows.Add(row)
                    End While
                End Using
                Return dt
            End Using
        End Function

        ''' <summary>Rewrites the T-SQL forms the module sends into SQLite's.</summary>
        Private Shared Function ToSqlite(sql As String) As String
            Const IC = RegexOptions.IgnoreCase
            sql = Regex.Replace(sql, "dateadd\s*\(\s*dd\s*,\s*datediff\s*\(\s*dd\s*,\s*0\s*,\s*([^()]+?)\s*\)\s*,\s*0\s*\)", "date($1)", IC)
            sql = Regex.Replace(sql, "\bisnull\s*\(", "ifnull(", IC)
            sql = Regex.Replace(sql, "^\s*select\s+top\s+(\d+)\s+(.*?)[\s;]*$", "SELECT $2 LIMIT $1", IC Or RegexOptions.Singleline)
            ' XACT_ABORT: a failing statement throws and closing the connection rolls the open transaction back.
            sql = Regex.Replace(sql, "^\s*set\s+xact_abort\s+on\s+", "", IC)
            ' Statements joined without ";": close each one before the next INSERT/UPDATE/DELETE/COMMIT outside quotes.
            Dim masked = Regex.Replace(sql, "'[^']*'|\[[^\]]*\]", Function(m) New String("x"c, m.Length))
            For Each m In Regex.Matches(masked, "(?<=[^;\s]\s+)\b(insert|update|delete|commit)\b", IC).Cast(Of Match).Reverse()
                sql = sql.Insert(m.Index, ";")
            Next
            Return sql
        End Function
    End Class
End Namespace
