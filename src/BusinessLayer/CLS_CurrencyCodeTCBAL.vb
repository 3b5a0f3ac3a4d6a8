Namespace BusinessLayer
    ''' <summary>
    ''' Catalog book CurrencyCode (Clave, Descripcion), offered as a help to the fields that take its codes.
    ''' </summary>
    Public Class CLS_CurrencyCodeTCBAL
        Inherits CLS_CatalogTCBAL
        Public Const BookName As String = "CurrencyCode"

        Public Sub New()
            MyBase.New(BookName, "Book para el registro de códigos de moneda")
        End Sub
    End Class
End Namespace
