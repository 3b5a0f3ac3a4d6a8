Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports StandIns

''' <summary>
''' xUnit never runs tests of one collection in parallel. That matters here because each constructor
''' in the "db" collection rebuilds the same database.
''' </summary>
<Collection("db")>
Public Class InstallTests
    ''' <summary>
    ''' The installer is handed the module's assembly, reached through one of its types.
    ''' </summary>
    Private Shared ReadOnly Asm As Reflection.Assembly = GetType(LORVAVEX.MINETRA.Satelites.eRevMaxCore.BusinessLayer.CLS_ProcessBAL).Assembly

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts from a freshly reset
    ''' database with one install already applied.
    ''' </summary>
    Public Sub New()
        TestDb.Fresh()
        ModuleInstaller.Install(Asm)
    End Sub

    ''' <summary>
    ''' Runs raw SQL on the system connection and returns the rows as a list, so tests can project
    ''' and compare them.
    ''' </summary>
    Private Shared Function Rows(sql As String) As List(Of DataRow)
        Return SqlHelper.ExecuteDatatable(sql, [GLOBAL].CONFIG.SystemConnectionString).Rows.Cast(Of DataRow).ToList
    End Function

    ''' <summary>
    ''' Procedures are stored under the prefix "Procedure_Process_", so Procedure("Delta") looks up
    ''' Procedure_Process_Delta.
    ''' </summary>
    Private Shared Function Procedure(name As String) As CLS_ProceduresDbInfo
        Return New CLS_ProceduresDbBAL().GetEntityObjects("Procedure_Process_" & name)
    End Function

    <Fact>
    Public Sub Install_CreatesTheSubsetsAndPointsTheirButtonsAtTheProcedures()
        ' Each of the seven books must get a subset coded "SubSet-" plus the book name, and that
        ' subset's SourceId must be the book's id.
        For Each book In {"Inventario", "dbOcup", "Restriction", "LOS", "Rate", "RatePlan", "Reservaciones"}
            Dim s = New CLS_SubSet().GetSubSetConfiguration("SubSet-" & book)
            Assert.True(s IsNot Nothing, book)
            Assert.Equal(New CLS_Book().GetId(book), s.SourceId)
        Next
        ' Buttons are flattened to "Code|Description|OptionTypeId" strings in button id order. The
        ' assertion below therefore checks both content and insertion order.
        Dim buttons = Rows("SELECT s.Code, b.Description, b.OptionTypeId FROM EB_Button b JOIN EB_Subset s ON s.Id = b.IdConfiguracion ORDER BY b.Id").
            Select(Function(r) $"{r!Code}|{r!Description}|{r!OptionTypeId}")
        ' Exactly five buttons may exist: four on the RatePlan subset and one on Restriction. Each
        ' OptionTypeId must equal the id of its matching procedure.
        Assert.Equal({$"SubSet-RatePlan|Envia con Overlay RatePlan Seleccionados|{Procedure("Overlay").Id}",
                      $"SubSet-RatePlan|Envia con Delta RatePlan Seleccionados|{Procedure("Delta").Id}",
                      $"SubSet-RatePlan|Envia con Remove RatePlan Seleccionados|{Procedure("Remove").Id}",
                      $"SubSet-RatePlan|Sincronizar RatePlan|{Procedure("Sync").Id}",
                      $"SubSet-Restriction|Sincronizar Restriciones|{Procedure("SyncRestriction").Id}"}, buttons)
        ' No button may carry an OptionTypeId of exactly 0, which its string would show as a
        ' trailing "|0".
        Assert.DoesNotContain(buttons, Function(b) b.EndsWith("|0"))
    End Sub

    <Fact>
    Public Sub Install_LinksInventarioFieldsToTheHotelAndRoomTypeHelps()
        ' Fields come from the Inventario book's template. Single below fails if a field name
        ' appears zero times or more than once.
        Dim fields = CLS_Template_Fields.FindBy(New CLS_Template_Fields With {.TemplateId = New CLS_Book().GetBook("Inventario").TemplateId})
        Dim helps = New CLS_HELP()
        ' Each help is found by its description and must be unique. The HotelCode and InvTypeCode
        ' fields must point at those helps' ids.
        Assert.Equal(helps.FindBy(New LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_TabEstInfo With {.Description = "AYUDA-Hoteles"}).Single.Id, fields.Single(Function(f) f.FieldName = "HotelCode").HelpId)
        Assert.Equal(helps.FindBy(New LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_TabEstInfo With {.Description = "AYUDA-InvTypeCode"}).Single.Id, fields.Single(Function(f) f.FieldName = "InvTypeCode").HelpId)
    End Sub

    <Fact>
    Public Sub Install_BuildsTheProceduresWithTheirParameters()
        ' Each entry is "procedure:parameters in id order". For example, "Sync:@FI,@FF" expects
        ' @FI then @FF for Procedure_Process_Sync.
        For Each p In {"Overlay:@FOLIOS", "Delta:@FOLIOS", "Remove:@FOLIOS", "Sync:@FI,@FF", "SyncRestriction:@FI,@FF"}
            Dim name = p.Split(":"c)(0), info = Procedure(name)
            ' The expected string is rebuilt from the name and the stored parameter names, so a
            ' missing, extra or reordered parameter fails the comparison.
            Assert.Equal(p, name & ":" & String.Join(",", Rows($"SELECT Name FROM EB_ProgramParameters WHERE ProcedureId = {info.Id} ORDER BY Id").Select(Function(r) r!Name)))
            ' Every definition must begin with its CREATE PROCEDURE header and a first parameter
            ' starting "@F".
            Assert.StartsWith($"CREATE PROCEDURE [Procedure_Process_{name}] @F", info.Definition)
        Next
        ' The Delta body must set the notification type to Delta and status to 1. Remove's
        ' definition must not declare @NotifType.
        Assert.Contains("RatePlanNotifType = 'Delta', Estatus = 1", Procedure("Delta").StoredProcedure)
        Assert.DoesNotContain("@NotifType", Procedure("Remove").Definition)
    End Sub

    <Fact>
    Public Sub Install_RecordsTheTriggersOnTheirBooks()
        Dim bal = New CLS_TriggersSQL_BAL
        ' Triggers are looked up by code. The check covers table, event and the line break right
        ' after the header.
        Assert.StartsWith("CREATE TRIGGER [Trigger_Delta] ON [RateENC] AFTER UPDATE" & vbCrLf, bal.GetEntityObjectsByCode("Trigger_Delta").Definition)
        Assert.StartsWith("CREATE TRIGGER [Trigger_NewRatePlan] ON [RatePlanENC] AFTER INSERT" & vbCrLf, bal.GetEntityObjectsByCode("Trigger_NewRatePlan").Definition)
    End Sub

    <Fact>
    Public Sub Install_GivesTheRateIntegratorItsSubsetAndTabs()
        ' The rate integrator must be tied to the Rate book and to the schedule that
        ' GetOrCreateDefaultSchedule returns.
        Dim integ = New CLS_IntegradorConfigBAL().GetEntityObject("eIntegradorRate")
        Assert.Equal(New CLS_Book().GetId("Rate"), integ.BookId)
        Assert.Equal(New DefaultBooks.Client().GetOrCreateDefaultSchedule().Id, integ.ScheduleId)
        ' Exactly one subset link row may exist for the integrator, and it must point at
        ' SubSet-Rate.
        Assert.Equal(New CLS_SubSet().GetSubSetConfiguration("SubSet-Rate").Id, CInt(Rows($"SELECT SubconjuntoId FROM EB_SubConjuntosIntegrador WHERE IntegradorId = {integ.Id}").Single()(0)))
        Dim tabs = New CLS_IntegradorPestanasBAL().FindBy(New CLS_IntegradorPestanasInfo With {.IdConfiguracion = integ.Id})
        ' Tabs render as "order page bookId". RateBase must be tab 1 and RateAdic tab 2, in that
        ' order.
        Assert.Equal({"1 RateBase " & New CLS_Book().GetId("RateBase"), "2 RateAdic " & New CLS_Book().GetId("RateAdic")},
                     tabs.Select(Function(t) $"{t.OrderIndex} {t.PageName} {t.BookId}"))
    End Sub

    <Fact>
    Public Sub Install_RunTwice_AddsNoRecord()
        ' count maps every SQLite table whose name matches 'EB%' to its row count as text.
        ' Comparing two such dictionaries shows whether a second install added a row anywhere.
        Dim count = Function() Rows("SELECT name FROM sqlite_master WHERE type = 'table' AND name LIKE 'EB%'").
            ToDictionary(Function(r) r!name.ToString, Function(r) Rows($"SELECT COUNT(*) FROM [{r!name}]")(0)(0).ToString)
        Dim before = count()
        ' The constructor already ran one install, so this is the second run on the same data.
        ModuleInstaller.Install(Asm)
        Assert.Equal(before, count())
    End Sub
End Class
