' Stands in for the front-office library (FrontCore): reservations (CLS_DB_DATOS_*), the front-office
' configuration (CLS_CONFI_*) and occupancy (CLS_DB_OCUP_BAL) in the front-office database.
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
    Public Class CLS_DB_DATOS_BAL
        Public Property ConnectionString As String

        Public Function FindBy(Example As EntityObjects.CLS_DB_DATOS_Info, Optional Transaction As Object = Nothing) As List(Of EntityObjects.CLS_DB_DATOS_Info)
            Throw New NotImplementedException("issue 7")
        End Function

        Public Function Guardar_Reserva(Reserva As EntityObjects.CLS_DB_DATOS_Info, Original As EntityObjects.CLS_DB_DATOS_Info, NumVersion As Integer, Optional Transaction As Object = Nothing, Optional Flag As Boolean = False) As String
            Throw New NotImplementedException("issue 7")
        End Function
    End Class

    Public Class CLS_CONFI_BAL
        Public Property ConnectionString As String

        Public Function GetConfiConfig(Optional Transaction As Object = Nothing) As EntityObjects.CLS_CONFI_Info
            Throw New NotImplementedException("issue 7")
        End Function
    End Class

    Public Class CLS_DB_OCUP_BAL
        Public Property ConnectionString As String

        Public Function GetOcupByFecha(FechaInicial As Date, FechaFinal As Date) As DataTable
            Throw New NotImplementedException("issue 7")
        End Function
    End Class
End Namespace
