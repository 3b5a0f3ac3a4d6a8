Imports System.IO
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore.BusinessLayer
Imports LORVAVEX.PROCNASA.DataAccess

''' <summary>The jobs that need no stand-in server: checksum, key encryption, message log and trace files.</summary>
<Collection("db")>
Public Class ModuleTests
    Public Sub New()
        TestDb.Fresh()
    End Sub

    <Fact>
    Public Sub CheckSum_AddsCharacterCodes()
        ' Sum of character codes: 'A' 65 + 'B' 66 + space 32 + '1' 49 = 212.
        Assert.Equal(65 + 66 + 32 + 49, New CLS_ReservacionesTCBAL().CheckSum("AB 1"))
    End Sub

    <Fact>
    Public Sub ServiceUser_IsTheConfiguredLogin()
        ' Settings are changed in memory only. Reload in Finally restores the saved values so
        ' later tests don't inherit the service login.
        Dim settings = Global.LORVAVEX.MINETRA.Satelites.eRevMaxCore.My.MySettings.Default
        Dim cs = LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString
        ' A user row must exist for the configured login to be found.
        SqlHelper.ExecuteNonQuery("INSERT INTO USUARIOS (LOGIN, PASSWORD) VALUES ('SERVICIO', 'clave')", cs)
        settings.ServiceLogin = "SERVICIO" : settings.ServicePassword = "clave"
        Try
            ' Constructing the BAL alone must set the global user to the configured service login.
            Dim bal As New CLS_RatePlanTCBAL
            Assert.Equal("SERVICIO", LORVAVEX.PROCNASA.[GLOBAL].gUsuario.Login)
        Finally
            settings.Reload()
        End Try
    End Sub

    <Fact>
    Public Sub EncryptString_DecryptGivesTheTextBack()
        Dim bal As New CLS_ReservacionesTCBAL
        ' Mode 1 encrypts and mode 2 decrypts with the same key. Any other mode, such as 3, must
        ' give Nothing.
        Dim secret = bal.EncryptString("clave", "Reserva 123", 1)
        Assert.NotEqual("Reserva 123", secret)
        Assert.Equal("Reserva 123", bal.EncryptString("clave", secret, 2))
        Assert.Null(bal.EncryptString("clave", "x", 3))
    End Sub

    <Fact>
    Public Sub MessageLog_InMemoryClearedOnlyPast2500Rows()
        ' Rows 1 to 2500 fill the table to the limit, and IdRow must point at the last row
        ' written.
        MOD_Interfase.InitMessageLogTable()
        For i = 1 To 2500
            MOD_Interfase.SetNewMensaje("m" & i, False)
        Next
        Assert.Equal("m2500", MOD_Interfase.dtMENSAJES.Rows(MOD_Interfase.IdRow)("Proceso"))
        ' At exactly 2500 rows ClearMessageTable leaves the table and returns False. One row more
        ' and it empties the table and returns True.
        Assert.False(MOD_Interfase.ClearMessageTable())
        MOD_Interfase.SetNewMensaje("one more", False)
        Assert.True(MOD_Interfase.ClearMessageTable())
        Assert.Equal(0, MOD_Interfase.dtMENSAJES.Rows.Count)
    End Sub

    <Fact>
    Public Sub MessageLog_ServiceModeGoesToTheBitacoraBook()
        ' With the second argument True, the message must land in BitacoraENC with a non-empty
        ' date.
        MOD_Interfase.SetNewMensaje("servicio iniciado", True)
        Dim dt = SqlHelper.ExecuteDatatable("select Process, Fecha from BitacoraENC", LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString)
        Assert.Equal("servicio iniciado", dt.Rows(0)("Process"))
        Assert.False(String.IsNullOrEmpty(dt.Rows(0)("Fecha").ToString))
    End Sub

    <Fact>
    Public Sub TraceFiles_SaveXMLAndLogWriteTheirFiles()
        ' Files from earlier runs may remain, so the count before the call is taken first; the
        ' folder may not exist yet.
        Dim before = If(Directory.Exists("Temp"), Directory.GetFiles("Temp", "unit_*.txt").Length, 0)
        Assert.True(MOD_Interfase.SaveXML("unit", Text.Encoding.ASCII.GetBytes("<a/>")))
        Dim saved = Directory.GetFiles("Temp", "unit_*.txt")
        Assert.Equal(before + 1, saved.Length)
        ' The saved file must hold the given bytes as text; all unit_ files are then removed.
        Assert.Equal("<a/>", File.ReadAllText(saved.Last))
        For Each f In saved : File.Delete(f) : Next

        ' A unique marker keeps the check independent of what today's log file already holds.
        Dim marker = "log " & Guid.NewGuid.ToString("N")
        Call New CLS_ProcessBAL().Log(marker)
        Dim logFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LOG", "LOG_" & Now.ToString("yyyyMMdd") & ".txt")
        Assert.Contains(marker, File.ReadAllText(logFile))
    End Sub
End Class
