Namespace EntityObjects

    ''' <summary>
    ''' Represents a RestrictionTypeTC Information / Data.
    ''' </summary>
    Public Class CLS_RestrictionTypeTCINFO
        ''' <summary>
        ''' Id maps to the column "num_doc", not "Id"; Clave and Descripcion map to columns of the
        ''' same name.
        ''' </summary>
        Public Class FieldNames
            '        num_doc
            Public Const Id As String = "num_doc"
            Public Const Clave As String = "Clave"
            Public Const Descripcion As String = "Descripcion"

        End Class
        ''' <summary>
        ''' Gets or sets a Id row in the  database.
        ''' <remarks>
        ''' Primary key.
        ''' </remarks>
        ''' </summary>
        ''' <value>integer.</value>
        Public Property Id As Integer
        Public Property Clave As Integer
        Public Property Descripcion As String
    End Class

    ''' <summary>
    ''' Same shape and column names as the restriction type class, so a mapper for one fits the
    ''' other.
    ''' </summary>
    Public Class CLS_RestrictionStatusTCINFO
        Public Class FieldNames
            '        num_doc
            Public Const Id As String = "num_doc"
            Public Const Clave As String = "Clave"
            Public Const Descripcion As String = "Descripcion"

        End Class
        ''' <summary>
        ''' Gets or sets a Id row in the  database.
        ''' <remarks>
        ''' Primary key.
        ''' </remarks>
        ''' </summary>
        ''' <value>integer.</value>
        Public Property Id As Integer
        Public Property Clave As Integer
        Public Property Descripcion As String
    End Class
End Namespace
