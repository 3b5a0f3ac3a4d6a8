Namespace BusinessLayer
    ''' <summary>
    ''' Catalog book RestrictionStatus (Clave, Descripcion), offered as a help to the fields that take its codes.
    ''' </summary>
    Public Class CLS_RestrictionStatusTCBAL
        Inherits CLS_CatalogTCBAL
        Public Const BookName As String = "RestrictionStatus"

        Public Sub New()
            MyBase.New(BookName, "Book para el registro de estatus de restricción")
        End Sub
    End Class
End Namespace
