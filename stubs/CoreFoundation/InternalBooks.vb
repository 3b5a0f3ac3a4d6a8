' Stands in for the platform book layer's internal books (subsets, buttons, stored procedures and their
' parameters, SQL triggers, integrators and their schedules, links and tabs). Each record kind is kept in its
' own EB_<Kind> table of the system database, a column per property; procedure and trigger scripts are stored
' with the T-SQL definition the platform would build from them, and are not run.
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks.InternalStore
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.PROCNASA.DataAccess

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
    Public Class CLS_SubsetInfo
        Public Enum eSubSetSourceType
            Book
            eBook
            CustomerRecordDef
        End Enum
        Public Property Id As Integer
        Public Property Code As String
        Public Property Title As String
        Public Property SourceId As Integer
        Public Property SourceType As eSubSetSourceType
        Public Property AllowEdit As Boolean
        Public Property AllowNew As Boolean
        Public Property AllowEditOnGrid As Boolean
        Public Property MultiSelect As Boolean
        Public Property DisplayEmailButton As Boolean
        Public Property DisplayExcelButton As Boolean
        Public Property DisplayPreviewButton As Boolean
    End Class

    Public Class CLS_ButtonInfo
        Public Enum eProgramName
            ROOM_TIPE
            Custom
        End Enum
        Public Enum eSectionProgramName
            btn_Sincronizar
            Bd
        End Enum
        Public Enum eType
            Procedure
            Process
        End Enum
        Public Property ProgramName As String
        Public Property ProgramSectionName As String
        Public Property Prompt As String
        Public Property Description As String
        Public Property MinetraOptionType As Integer
        Public Property ProcessType As eType
        Public Property OptionTypeId As Integer
        Public Property IdConfiguracion As Integer
        Public Property MinetraParameters As String
    End Class

    Public Class CLS_ProceduresDbInfo
        Public Property Id As Integer
        Public Property Name As String
        Public Property Description As String
        Public Property Code As String
        Public Property StoredProcedure As String
        Public Property Definition As String
    End Class

    Public Class CLS_ProgramParametersInfo
        Public Property Id As Integer
        Public Property ProcedureId As Integer
        Public Property Name As String
        Public Property Description As String
        Public Property Comparator As String
        Public Property Type As String
        Public Property FieldType As String
    End Class

    Public Class CLS_TriggersSQL_Info
        Public Property Id As Integer
        Public Property Name As String
        Public Property Code As String
        Public Property Description As String
        Public Property TriggerScript As String
        Public Property BookNameTrigger As String
        Public Property IsTriggerInserted As Integer
        Public Property IsTriggerUpdated As Integer
        Public Property IsTriggerDeleted As Integer
        Public Property Definition As String
    End Class

    Public Class CLS_IntegradorConfigInfo
        Public Property Id As Integer
        Public Property BookId As Integer
        Public Property Clave As String
        Public Property Descripcion As String
        Public Property Nombre As String
        Public Property ScheduleId As Integer
        Public Property UsarAgenda As Boolean
    End Class

    Public Class CLS_ScheduleConfigInfo
        Public Property Id As Integer
    End Class

    Public Class CLS_SubConjuntosIntegradorInfo
        Public Property IntegradorId As Integer
        Public Property SubconjuntoId As Integer
        Public Property SubconjuntoName As String
    End Class

    Public Class CLS_IntegradorPestanasInfo
        Public Enum eRelationType
            Detail
        End Enum
        Public Property BookId As Integer
        Public Property IdConfiguracion As Integer
        Public Property OrderIndex As Integer
        Public Property PageDescription As String
        Public Property PageName As String
        Public Property RelationFieldName As String
        Public Property RelationType As eRelationType
    End Class
End Namespace

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks
    ''' <summary>Each record class is kept in the table EB_&lt;class name without CLS_ and Info&gt;, Id first.</summary>
    Friend Module InternalStore
        Private ReadOnly Ready As New HashSet(Of String)

        Private Function Props(t As Type) As PropertyInfo()
            Return t.GetProperties.Where(Function(p) p.Name <> "Id").ToArray
        End Function

        Private Function Table(t As Type) As String
            Dim name = "EB_" & Regex.Replace(t.Name, "^CLS_|_?Info$", ""), cs = DataLayer.BookStore.Cs
            SyncLock Ready
                If Ready.Add(cs & "|" & name) Then SqlHelper.Execute($"CREATE TABLE IF NOT EXISTS [{name}] (Id INTEGER PRIMARY KEY AUTOINCREMENT{String.Concat(Props(t).Select(Function(p) ", [" & p.Name & "]"))})", cs)
            End SyncLock
            Return name
        End Function

        ''' <summary>The stored records matching the example's non-empty strings and positive integers (Id included).</summary>
        Friend Function Find(Of T As New)(example As T) As List(Of T)
            Dim conds As New List(Of String), values As New List(Of Object)
            For Each p In GetType(T).GetProperties
                Dim v = p.GetValue(example)
                If (TypeOf v Is String AndAlso v <> "") OrElse (TypeOf v Is Integer AndAlso v > 0) Then
                    conds.Add($"[{p.Name}] = @p{values.Count}")
                    values.Add(v)
                End If
            Next
            Dim sql = $"SELECT * FROM [{Table(GetType(T))}]" & If(conds.Count = 0, "", " WHERE " & String.Join(" AND ", conds)) & " ORDER BY Id"
            Dim found As New List(Of T)
            For Each r As DataRow In SqlHelper.Query(sql, DataLayer.BookStore.Cs, values.ToArray).Rows
                Dim o As New T
                For Each p In GetType(T).GetProperties.Where(Function(x) Not IsDBNull(r(x.Name)))
                    p.SetValue(o, If(p.PropertyType.IsEnum, [Enum].ToObject(p.PropertyType, CInt(r(p.Name))), Convert.ChangeType(r(p.Name), p.PropertyType)))
                Next
                found.Add(o)
            Next
            Return found
        End Function

        Friend Function First(Of T As New)(example As T) As T
            Return Find(example).FirstOrDefault
        End Function

        ''' <summary>Updates the record when its Id is above 0, inserts it otherwise (setting its Id); returns the Id.</summary>
        Friend Function Save(info As Object) As Integer
            Dim t = info.GetType, name = Table(t), ps = Props(t), idProp = t.GetProperty("Id")
            Dim values = ps.Select(Function(p) p.GetValue(info)).Select(Function(v) If(TypeOf v Is [Enum], CInt(v), v)).ToList
            Dim id As Integer = If(idProp Is Nothing, 0, idProp.GetValue(info))
            If id > 0 Then
                values.Add(id)
                SqlHelper.Execute($"UPDATE [{name}] SET {String.Join(", ", ps.Select(Function(p, i) $"[{p.Name}] = @p{i}"))} WHERE Id = @p{ps.Length}", DataLayer.BookStore.Cs, values.ToArray)
                Return id
            End If
            Dim sql = If(ps.Length = 0, $"INSERT INTO [{name}] DEFAULT VALUES", $"INSERT INTO [{name}] ({String.Join(", ", ps.Select(Function(p) "[" & p.Name & "]"))}) VALUES ({String.Join(", ", ps.Select(Function(p, i) "@p" & i))})")
            id = SqlHelper.Query(sql & "; SELECT last_insert_rowid()", DataLayer.BookStore.Cs, values.ToArray).Rows(0)(0)
            idProp?.SetValue(info, id)
            Return id
        End Function
    End Module

    Public Class CLS_SubSet
        ''' <summary>The subset stored under the code; Nothing when there is none.</summary>
        Public Function GetSubSetConfiguration(Code As String) As CLS_SubsetInfo
            Return If(String.IsNullOrEmpty(Code), Nothing, First(New CLS_SubsetInfo With {.Code = Code}))
        End Function

        Public Function Save(Info As CLS_SubsetInfo) As Integer
            Return InternalStore.Save(Info)
        End Function
    End Class

    Public Class CLS_Button
        Public Function Save(Info As CLS_ButtonInfo) As Integer
            Return InternalStore.Save(Info)
        End Function
    End Class

    Public Class CLS_ProceduresDbBAL
        ''' <summary>The procedure stored under the code; a new record (Id 0) when there is none.</summary>
        Public Function GetEntityObjects(Code As String) As CLS_ProceduresDbInfo
            Return If(First(New CLS_ProceduresDbInfo With {.Code = Code}), New CLS_ProceduresDbInfo)
        End Function

        ''' <summary>The procedure with this Id; Nothing when there is none.</summary>
        Public Function GetEntityObjects(Id As Integer) As CLS_ProceduresDbInfo
            Return If(Id > 0, First(New CLS_ProceduresDbInfo With {.Id = Id}), Nothing)
        End Function

        Public Function Save(Info As CLS_ProceduresDbInfo) As Integer
            Return InternalStore.Save(Info)
        End Function

        ''' <summary>Builds the procedure's CREATE statement from its script and stored parameters and keeps it in Definition (it is not run here).</summary>
        Public Sub UpdateBaseStoredProcedure(Info As CLS_ProceduresDbInfo)
            Dim pars = Find(New CLS_ProgramParametersInfo With {.ProcedureId = Info.Id}).Select(
                Function(p) p.Name & " " & If(p.FieldType = "FECHA", "DATETIME", If(p.FieldType = "NUMERO", "FLOAT", "VARCHAR(MAX)")))
            Info.Definition = $"CREATE PROCEDURE [{Info.Code}] {String.Join(", ", pars)}{vbCrLf}AS{vbCrLf}BEGIN{vbCrLf}{Info.StoredProcedure}{vbCrLf}END"
            InternalStore.Save(Info)
        End Sub
    End Class

    Public Class CLS_ProgramParametersBAL
        ''' <summary>The procedure's parameter of this name; a new record (Id 0) when there is none.</summary>
        Public Function GetEntityObjects(Name As String, ProcedureId As Integer) As CLS_ProgramParametersInfo
            Return If(First(New CLS_ProgramParametersInfo With {.Name = Name, .ProcedureId = ProcedureId}), New CLS_ProgramParametersInfo)
        End Function

        Public Function Save(Info As CLS_ProgramParametersInfo) As Integer
            Return InternalStore.Save(Info)
        End Function
    End Class

    Public Class CLS_TriggersSQL_BAL
        ''' <summary>The trigger stored under the code; a new record (Id 0) when there is none.</summary>
        Public Function GetEntityObjectsByCode(Code As String) As CLS_TriggersSQL_Info
            Return If(First(New CLS_TriggersSQL_Info With {.Code = Code}), New CLS_TriggersSQL_Info)
        End Function

        ''' <summary>The trigger with this Id; Nothing when there is none.</summary>
        Public Function GetEntityObjects(Id As Integer) As CLS_TriggersSQL_Info
            Return If(Id > 0, First(New CLS_TriggersSQL_Info With {.Id = Id}), Nothing)
        End Function

        Public Function Save(Info As CLS_TriggersSQL_Info) As Integer
            Return InternalStore.Save(Info)
        End Function

        ''' <summary>Builds the CREATE TRIGGER statement on the book's header table and keeps it in Definition (it is not run here).</summary>
        Public Sub UpdateSQLBDD_Trigger(Info As CLS_TriggersSQL_Info)
            Dim book = New CLS_Book().GetBook(Info.BookNameTrigger)
            If book Is Nothing Then Throw New Exception("eBook: book " & Info.BookNameTrigger & " is not registered")
            Dim events = {"INSERT", "UPDATE", "DELETE"}.Where(Function(e, i) {Info.IsTriggerInserted, Info.IsTriggerUpdated, Info.IsTriggerDeleted}(i) <> 0).ToList
            If events.Count = 0 Then Throw New Exception("eBook: trigger " & Info.Code & " fires on no event")
            Info.Definition = $"CREATE TRIGGER [{Info.Code}] ON [{book.HeaderTableName}] AFTER {String.Join(", ", events)}{vbCrLf}AS{vbCrLf}BEGIN{vbCrLf}{Info.TriggerScript}{vbCrLf}END"
            InternalStore.Save(Info)
        End Sub
    End Class

    Public Class CLS_IntegradorConfigBAL
        ''' <summary>The integrator stored under the key; a new record (Id 0) when there is none.</summary>
        Public Function GetEntityObject(Clave As String) As CLS_IntegradorConfigInfo
            Return If(First(New CLS_IntegradorConfigInfo With {.Clave = Clave}), New CLS_IntegradorConfigInfo)
        End Function

        Public Function Save(Info As CLS_IntegradorConfigInfo) As Integer
            Return InternalStore.Save(Info)
        End Function
    End Class

    Public Class CLS_SubConjuntosIntegradorBAL
        Public Function Save(Info As CLS_SubConjuntosIntegradorInfo) As Integer
            Return InternalStore.Save(Info)
        End Function
    End Class

    Public Class CLS_IntegradorPestanasBAL
        ''' <summary>The tabs matching the example's non-empty texts and positive numbers.</summary>
        Public Function FindBy(Example As CLS_IntegradorPestanasInfo) As List(Of CLS_IntegradorPestanasInfo)
            Return Find(Example)
        End Function

        Public Function Save(Info As CLS_IntegradorPestanasInfo) As Integer
            Return InternalStore.Save(Info)
        End Function
    End Class
End Namespace

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
    Public Class Client
        ''' <summary>The platform's default schedule (the first one stored), created when there is none.</summary>
        Public Function GetOrCreateDefaultSchedule() As CLS_ScheduleConfigInfo
            Dim schedule = InternalBooks.First(New CLS_ScheduleConfigInfo)
            If schedule Is Nothing Then
                schedule = New CLS_ScheduleConfigInfo
                InternalBooks.Save(schedule)
            End If
            Return schedule
        End Function
    End Class
End Namespace
