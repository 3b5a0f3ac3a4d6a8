Namespace EntityObjects
Public Class cls_ProfilesF4TCInfo

#Region "Constructors"

    Public Sub New()

    End Sub

#End Region

#Region "Public Properties"
    Public Property Id As Integer
    Public Property UniqueID() As String
    Public Property [Type]() As String
    Public Property F4() As String
#End Region


#Region "FieldNames"
    Public Class FieldNames
        Public Const Id As String = "num_doc"
        Public Const UniqueID As String = "UniqueID"
        Public Const [Type] As String = "Type"
        Public Const F4 As String = "F4"
    End Class
#End Region

End Class
End Namespace
