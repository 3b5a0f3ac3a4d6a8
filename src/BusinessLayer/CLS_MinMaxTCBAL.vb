Namespace BusinessLayer
    ''' <summary>
    ''' Catalog book MinMax (Clave, Descripcion), offered as a help to the fields that take its codes.
    ''' </summary>
    Public Class CLS_MinMaxTCBAL
        Inherits CLS_CatalogTCBAL
        Public Const BookName As String = "MinMax"

        Public Sub New()
            MyBase.New(BookName, "Book para el registro de tipos de mensaje MinMax")
        End Sub
    End Class
End Namespace
