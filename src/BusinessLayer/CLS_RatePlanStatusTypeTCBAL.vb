Namespace BusinessLayer
    ''' <summary>
    ''' Catalog book RatePlanStatusType (Clave, Descripcion), offered as a help to the fields that take its codes.
    ''' </summary>
    Public Class CLS_RatePlanStatusTypeTCBAL
        Inherits CLS_CatalogTCBAL
        Public Const BookName As String = "RatePlanStatusType"

        Public Sub New()
            MyBase.New(BookName, "Book para el registro de estatus de Rate Plan")
        End Sub
    End Class
End Namespace
