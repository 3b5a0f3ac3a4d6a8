Namespace BusinessLayer
    ''' <summary>
    ''' Catalog book RatePlanCategory (Clave, Descripcion), offered as a help to the fields that take its codes.
    ''' </summary>
    Public Class CLS_RatePlanCategoryTCBAL
        Inherits CLS_CatalogTCBAL
        Public Const BookName As String = "RatePlanCategory"

        Public Sub New()
            MyBase.New(BookName, "Book para el registro de categorías de Rate Plan")
        End Sub
    End Class
End Namespace
