Imports System.IO
Imports LORVAVEX.PROCNASA

''' <summary>A fresh SQLite system database with the module's books registered, set as the global CONFIG.</summary>
Public Module TestDb
    Private _Last As String

    ''' <summary>Returns the folder holding Lorvavex.config and system.db.</summary>
    Public Function Fresh() As String
        If _Last IsNot Nothing Then
            Try : Directory.Delete(_Last, True) : Catch : End Try
        End If
        _Last = Path.Combine(Path.GetTempPath(), "erevmax-test-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(_Last)
        File.WriteAllText(Path.Combine(_Last, "Lorvavex.config"), "SystemConnectionString=Data Source=" & Path.Combine(_Last, "system.db") & vbLf)
        [GLOBAL].CONFIG = New BusinessLayer.CLS_Config99("Lorvavex", _Last)
        [GLOBAL].CONFIG.Read()
        [GLOBAL].gUsuario = Nothing
        StandIns.ModuleInstaller.RegisterBooks(GetType(LORVAVEX.MINETRA.Satelites.eRevMaxCore.BusinessLayer.CLS_ProcessBAL).Assembly)
        Return _Last
    End Function
End Module
