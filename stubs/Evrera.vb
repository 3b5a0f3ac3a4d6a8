' Stands in for the platform's EVRERA library: its CONFIG and SqlHelper hand on to PROCNASA's.
Namespace LORVAVEX.EVRERA
    Public Module [GLOBAL]
        Public ReadOnly Property CONFIG As PROCNASA.BusinessLayer.CLS_Config99
            Get
                Return PROCNASA.[GLOBAL].CONFIG
            End Get
        End Property
    End Module
End Namespace

Namespace LORVAVEX.EVRERA.DataAccess
    Public Class SqlHelper
        Public Shared Function ExecuteDatatable(sql As String, connectionString As String) As DataTable
            Return PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(sql, connectionString)
        End Function
    End Class
End Namespace
