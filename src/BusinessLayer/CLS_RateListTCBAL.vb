Namespace BusinessLayer
    ''' <summary>
    ''' Catalog book RateList (Clave, Descripcion), offered as a help to the fields that take its codes.
    ''' </summary>
    Public Class CLS_RateListTCBAL
        Inherits CLS_CatalogTCBAL
        Public Const BookName As String = "RateList"

        Public Sub New()
            MyBase.New(BookName, "Book para el registro de listas de tarifas")
        End Sub
    End Class
End Namespace
