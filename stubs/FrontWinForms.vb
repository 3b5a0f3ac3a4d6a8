' Stands in for the front-office utilities (FrontWinForms.Classes.CLS_Utilerias): the front-office connection string,
' which comes from the licence service, and the stand-in's own reversible encoding (Base64 of UTF-8) of the values
' stored with it.
Imports LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer

Namespace FrontWinForms.Classes
    Public Class CLS_Utilerias
        Public Function GetConnectionString(Externo As Boolean, IdProyectoFront As String) As String
            Dim proxy As New CLS_LicenseServiceProxy With {.ActiveService = CLS_LicenseServiceProxy.eActiveService.BackEnd_Service}
            Dim project = proxy.GetProject(CInt(Val(IdProyectoFront)))
            Return LORVAVEX.PROCNASA.DataAccess.SqlHelper.BuildSQLConnectionString(project.EbookServer, project.EbookUser, project.EbookPassword, project.EbookDatabase)
        End Function

        Public Function Codifica_(Texto As String) As String
            Return Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(If(Texto, "")))
        End Function

        Public Function Decodifica_(Texto As String) As String
            Return Text.Encoding.UTF8.GetString(Convert.FromBase64String(If(Texto, "")))
        End Function
    End Class
End Namespace
