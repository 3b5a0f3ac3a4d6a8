' Pairs an Integer Clave with a text Descripcion, plus an Id, as bare auto-properties. FieldNames
' gives their key strings, with Id mapped to "num_doc".
Namespace EntityObjects
Public Class CLS_MinMaxTCINFO

#Region "Constructors"

    Public Sub New()

    End Sub

#End Region

#Region "Public Properties"
    Public Property Id As Integer
    Public Property Clave As Integer
    Public Property Descripcion As String
#End Region


#Region "FieldNames"
    Public Class FieldNames
        Public Const Id As String = "num_doc"
        Public Const Clave As String = "Clave"
        Public Const Descripcion As String = "Descripcion"
    End Class
#End Region

End Class
End Namespace
