' Stands in for the front-office library (FrontCore): reservations (CLS_DB_DATOS_*), the front-office
' configuration (CLS_CONFI_*) and occupancy (CLS_DB_OCUP_BAL, from its rooms and the reservations it holds) in the
' front-office SQLite file named by each class's ConnectionString; the tables are created when missing.
Imports System.Globalization
Imports System.Reflection
Imports FrontCore.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace FrontCore.EntityObjects
    Public Class CLS_DB_DATOS_Info
        Public Property Id As Integer
        Public Property numresda As Decimal
        Public Property numregstrda As String
        Public Property numregda As Decimal
        Public Property nombr_da As String
        Public Property appat_da As String
        Public Property nombreda As String
        Public Property statusda As String
        Public Property ciudadda As String
        Public Property fhaentda As String
        Public Property fhasalda As String
        Public Property numhabda As Decimal
        Public Property observda2 As String
        Public Property dirda As String
        Public Property telda As String
        Public Property paisda As String
        Public Property nomciada As String
        Public Property tarifada As Double
        Public Property numcuada As Decimal
        Public Property fharesda As String
        Public Property fechresda As String
        Public Property paseda As String
        Public Property cveestda1 As String
        Public Property cveestda2 As String
        Public Property cveestda3 As String
        Public Property cveestda4 As String
        Public Property cveestda5 As String
        Public Property cveestda6 As String
        Public Property cveestda7 As String
        Public Property cveestda8 As String
        Public Property cveestda9 As String
        Public Property creditoda As String
        Public Property numperda As Decimal
        Public Property numninda As Decimal
        Public Property fharegda As String
        Public Property email_da As String
        Public Property iniresda As String
        Public Property origenda As String
        Public Property tiptarda As String
        Public Property garantiada As String
        Public Property horamovda As String
        Public Property numvipda As Decimal
        Public Property observda4 As String
        Public Property observda5 As String
        Public Property codposda As String
        Public Property estadoda As String
        Public Property tpocam1da As String
        Public Property telefoda As String
        Public Property tarj_num As String
        Public Property tarj_fha As String
        Public Property tarj_cod As String
        Public Property horaresda As String
    End Class

    Public Class CLS_CONFI_Info
        Public Property urlapi As String
        Public Property idprojectapi As Integer
        Public Property userapi As String
        Public Property passapi As String
    End Class
End Namespace

Namespace FrontCore.BusinessLayer
    ''' <summary>The front-office tables: DB_DATOS (reservations, a column per CLS_DB_DATOS_Info member), CONFI and DB_HAB (rooms).</summary>
    Friend Module FrontDb
        Friend ReadOnly Props As PropertyInfo() = GetType(CLS_DB_DATOS_Info).GetProperties().Where(Function(p) p.Name <> "Id").ToArray
        Private ReadOnly Ready As New HashSet(Of String)

        Friend Function Cs(ConnectionString As String) As String
            If String.IsNullOrEmpty(ConnectionString) Then Throw New InvalidOperationException("FrontCore: ConnectionString is not set")
            SyncLock Ready
                If Ready.Add(ConnectionString) Then SqlHelper.Execute(
                    "CREATE TABLE IF NOT EXISTS DB_DATOS (Id INTEGER PRIMARY KEY AUTOINCREMENT, " & String.Join(", ", Props.Select(Function(p) p.Name & If(p.PropertyType Is GetType(String), " TEXT", " NUMERIC"))) & ");" &
                    "CREATE TABLE IF NOT EXISTS CONFI (urlapi TEXT, idprojectapi INTEGER, userapi TEXT, passapi TEXT);" &
                    "CREATE TABLE IF NOT EXISTS DB_HAB (numhab TEXT PRIMARY KEY, clave TEXT NOT NULL)", ConnectionString)
            End SyncLock
            Return ConnectionString
        End Function

        ''' <summary>A member's value as stored (numbers as Double, so they bind as numbers).</summary>
        Friend Function Stored(p As PropertyInfo, Info As CLS_DB_DATOS_Info) As Object
            Dim v = p.GetValue(Info)
            Return If(TypeOf v Is Decimal, CDbl(v), v)
        End Function
    End Module

    Public Class CLS_DB_DATOS_BAL
        Public Property ConnectionString As String

        ''' <summary>The reservations matching the example's set members (not Nothing, "" or 0), by Id.</summary>
        Public Function FindBy(Example As CLS_DB_DATOS_Info, Optional Transaction As Object = Nothing) As List(Of CLS_DB_DATOS_Info)
            Dim given = GetType(CLS_DB_DATOS_Info).GetProperties().Where(Function(p)
                                                                            Dim v = p.GetValue(Example)
                                                                            Return v IsNot Nothing AndAlso Not (If(TypeOf v Is String, v = "", v = 0))
                                                                        End Function).ToList
            Dim sql = "SELECT * FROM DB_DATOS WHERE 1 = 1" & String.Concat(given.Select(Function(p, i) $" AND [{p.Name}] = @p{i}")) & " ORDER BY Id"
            Dim found As New List(Of CLS_DB_DATOS_Info)
            For Each r As DataRow In SqlHelper.Query(sql, FrontDb.Cs(ConnectionString), given.Select(Function(p) FrontDb.Stored(p, Example)).ToArray).Rows
                Dim info As New CLS_DB_DATOS_Info
                For Each p In GetType(CLS_DB_DATOS_Info).GetProperties().Where(Function(x) Not IsDBNull(r(x.Name)))
                    p.SetValue(info, Convert.ChangeType(r(p.Name), p.PropertyType, CultureInfo.InvariantCulture))
                Next
                found.Add(info)
            Next
            Return found
        End Function

        ''' <summary>Version 1 stores a new reservation under the next number; version 2 edits the one with Reserva's Id
        ''' and numresda. Answers "Reservación Generada: N" / "Reservación Editada: N".</summary>
        Public Function Guardar_Reserva(Reserva As CLS_DB_DATOS_Info, Original As CLS_DB_DATOS_Info, NumVersion As Integer, Optional Transaction As Object = Nothing, Optional Flag As Boolean = False) As String
            Dim c = FrontDb.Cs(ConnectionString)
            Select Case NumVersion
                Case 1
                    Reserva.numresda = CDec(SqlHelper.Query("SELECT ifnull(max(numresda), 0) + 1 FROM DB_DATOS", c).Rows(0)(0))
                    Reserva.Id = SqlHelper.Query($"INSERT INTO DB_DATOS ({String.Join(", ", FrontDb.Props.Select(Function(p) p.Name))}) VALUES ({String.Join(", ", FrontDb.Props.Select(Function(p, i) "@p" & i))}); SELECT last_insert_rowid()",
                                                 c, FrontDb.Props.Select(Function(p) FrontDb.Stored(p, Reserva)).ToArray).Rows(0)(0)
                    Return "Reservación Generada: " & Reserva.numresda.ToString(CultureInfo.InvariantCulture)
                Case 2
                    Dim values = FrontDb.Props.Select(Function(p) FrontDb.Stored(p, Reserva)).Concat({Reserva.Id, CDbl(Reserva.numresda)}).ToArray
                    Dim n = FrontDb.Props.Length
                    If SqlHelper.Execute($"UPDATE DB_DATOS SET {String.Join(", ", FrontDb.Props.Select(Function(p, i) $"{p.Name} = @p{i}"))} WHERE Id = @p{n} AND numresda = @p{n + 1}", c, values) = 0 Then Return "No existe la reservación"
                    Return "Reservación Editada: " & Reserva.numresda.ToString(CultureInfo.InvariantCulture)
                Case Else
                    Throw New ArgumentOutOfRangeException(NameOf(NumVersion))
            End Select
        End Function
    End Class

    Public Class CLS_CONFI_BAL
        Public Property ConnectionString As String

        ''' <summary>The configuration row; an empty one when there is none.</summary>
        Public Function GetConfiConfig(Optional Transaction As Object = Nothing) As CLS_CONFI_Info
            Dim dt = SqlHelper.Query("SELECT * FROM CONFI LIMIT 1", FrontDb.Cs(ConnectionString))
            If dt.Rows.Count = 0 Then Return New CLS_CONFI_Info
            Dim r = dt.Rows(0)
            Return New CLS_CONFI_Info With {.urlapi = r!urlapi.ToString, .idprojectapi = If(IsDBNull(r!idprojectapi), 0, r!idprojectapi), .userapi = r!userapi.ToString, .passapi = r!passapi.ToString}
        End Function

        ''' <summary>Loads a sample front office from key=value lines (# starts a comment): urlapi, idprojectapi, userapi,
        ''' passapi (plain in the file, stored with Codifica_) and rooms.TYPE=first-last room numbers.</summary>
        Public Shared Sub Seed(ConnectionString As String, File As String)
            Dim c = FrontDb.Cs(ConnectionString)
            Dim kv = IO.File.ReadAllLines(File).Where(Function(l) l.Contains("=") AndAlso Not l.TrimStart.StartsWith("#")).Select(Function(l) l.Split({"="c}, 2)).
                ToDictionary(Function(a) a(0).Trim, Function(a) a(1).Trim, StringComparer.OrdinalIgnoreCase)
            SqlHelper.Execute("DELETE FROM CONFI; DELETE FROM DB_HAB; INSERT INTO CONFI VALUES (@p0, @p1, @p2, @p3)", c, kv("urlapi"), kv("idprojectapi"), kv("userapi"), New FrontWinForms.Classes.CLS_Utilerias().Codifica_(kv("passapi")))
            For Each k In kv.Keys.Where(Function(x) x.StartsWith("rooms.", StringComparison.OrdinalIgnoreCase))
                Dim range = kv(k).Split("-"c)
                For n = CInt(range(0)) To CInt(range(1))
                    SqlHelper.Execute("INSERT INTO DB_HAB (numhab, clave) VALUES (@p0, @p1)", c, n.ToString, k.Substring(6))
                Next
            Next
        End Sub
    End Class

    Public Class CLS_DB_OCUP_BAL
        Public Property ConnectionString As String

        ''' <summary>Per day and room type (CLAVE, also its Gpo): HAB rooms; INIC rooms taken the night before; ENTR and SALI
        ''' rooms arriving and leaving; OCUP taken that night; DISP = HAB - OCUP. Reservations not cancelled (statusda C)
        ''' count numcuada rooms (at least 1) of the type after cveestda1's "A", from fhaentda to fhasalda.</summary>
        Public Function GetOcupByFecha(FechaInicial As Date, FechaFinal As Date) As DataTable
            Dim c = FrontDb.Cs(ConnectionString)
            Dim rooms = SqlHelper.Query("SELECT clave, count(*) AS hab FROM DB_HAB GROUP BY clave ORDER BY clave", c)
            Dim stays = SqlHelper.Query("SELECT substr(cveestda1, 2) AS clave, substr(fhaentda, 1, 10) AS ent, substr(fhasalda, 1, 10) AS sal, max(ifnull(numcuada, 0), 1) AS n FROM DB_DATOS " &
                                        "WHERE ifnull(statusda, '') <> 'C' AND substr(fhaentda, 1, 10) <= @p1 AND substr(fhasalda, 1, 10) >= @p0", c, FechaInicial.Date, FechaFinal.Date).Rows.Cast(Of DataRow).ToList
            Dim dt As New DataTable
            For Each col In {"fecha", "CLAVE", "Gpo", "HAB", "INIC", "ENTR", "SALI", "CIER", "DISP", "OCUP", "Bloq"}
                dt.Columns.Add(col, If(col = "fecha", GetType(Date), If(col = "CLAVE" OrElse col = "Gpo", GetType(String), GetType(Integer))))
            Next
            For d = 0 To (FechaFinal.Date - FechaInicial.Date).Days
                Dim fecha = FechaInicial.Date.AddDays(d), day = fecha.ToString("yyyy-MM-dd")
                For Each t As DataRow In rooms.Rows
                    Dim mine = stays.Where(Function(s) String.Equals(s!clave.ToString, t!clave.ToString, StringComparison.OrdinalIgnoreCase)).ToList
                    Dim count = Function(f As Func(Of String, String, Boolean)) CInt(mine.Where(Function(s) f(s!ent, s!sal)).Sum(Function(s) CDbl(s!n)))
                    Dim ocup = count(Function(e, s) e <= day AndAlso s > day)
                    dt.Rows.Add(fecha, t!clave, t!clave, t!hab, count(Function(e, s) e < day AndAlso s >= day), count(Function(e, s) e = day), count(Function(e, s) s = day), 0, t!hab - ocup, ocup, 0)
                Next
            Next
            Return dt
        End Function
    End Class
End Namespace
