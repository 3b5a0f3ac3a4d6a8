Namespace BusinessLayer
    ''' <summary>
    ''' Catalog book MessageContentCode (Clave, Descripcion), offered as a help to the fields that take its codes.
    ''' </summary>
    Public Class CLS_MessageContentCodeTCBAL
        Inherits CLS_CatalogTCBAL
        Public Const BookName As String = "MessageContentCode"

        Public Sub New()
            MyBase.New(BookName, "Book para el registro de códigos de contenido de mensaje")
        End Sub
    End Class
End Namespace
