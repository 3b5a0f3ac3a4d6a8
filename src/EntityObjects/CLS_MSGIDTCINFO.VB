Namespace EntityObjects
Public Class CLS_MsgIdTCINFO

#Region "Contructors"

    Public Sub New()

    End Sub

#End Region

#Region "Public Properties"

    Public Property Id As Integer
    Public Property Origen As String
#End Region

#Region "FieldNames"

    Public Class FieldNames
        Public Const Id As String = "num_doc"
        Public Const Origen As String = "Origen"
    End Class

#End Region

End Class
End Namespace
