' Stands in for the front-office utilities (FrontWinForms.Classes.CLS_Utilerias): the front-office
' connection string and the encoding of the values stored with it.
Namespace FrontWinForms.Classes
    Public Class CLS_Utilerias
        Public Function GetConnectionString(Externo As Boolean, IdProyectoFront As String) As String
            Throw New NotImplementedException("issue 7")
        End Function

        Public Function Codifica_(Texto As String) As String
            Throw New NotImplementedException("issue 7")
        End Function

        Public Function Decodifica_(Texto As String) As String
            Throw New NotImplementedException("issue 7")
        End Function
    End Class
End Namespace
