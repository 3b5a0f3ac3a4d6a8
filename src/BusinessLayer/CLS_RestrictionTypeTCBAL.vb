Namespace BusinessLayer
    ''' <summary>
    ''' Catalog book RestrictionType (Clave, Descripcion), offered as a help to the fields that take its codes.
    ''' </summary>
    Public Class CLS_RestrictionTypeTCBAL
        Inherits CLS_CatalogTCBAL
        Public Const BookName As String = "RestrictionType"

        Public Sub New()
            MyBase.New(BookName, "Book para el registro de tipos de restricción")
        End Sub
    End Class
End Namespace
