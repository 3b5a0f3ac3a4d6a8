Namespace BusinessLayer
    ''' <summary>
    ''' Catalog book RatePlanNotifType (Clave, Descripcion), offered as a help to the fields that take its codes.
    ''' </summary>
    Public Class CLS_RatePlanNotifTypeTCBAL
        Inherits CLS_CatalogTCBAL
        Public Const BookName As String = "RatePlanNotifType"

        Public Sub New()
            MyBase.New(BookName, "Book para el registro de tipos de notificación de Rate Plan")
        End Sub
    End Class
End Namespace
