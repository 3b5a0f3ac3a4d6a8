Namespace EntityObjects
''' <summary>
''' Plain data holder with three settable properties and no behavior of its own.
''' </summary>
Public Class CLS_BitacoraINFO

#Region "Public Properties"
    Public Property Id As Integer
    Public Property Process As String
    ''' <summary>
    ''' Fecha is a String rather than a date type, so its format is never checked here.
    ''' </summary>
    Public Property Fecha As String
#End Region

#Region "FieldNames"
    Public Class FieldNames
        ''' <summary>
        ''' Id's field name is num_doc, not Id, unlike the other two constants, which match their
        ''' property names.
        ''' </summary>
        Public Const Id As String = "num_doc"
        Public Const Process As String = "Process"
        Public Const Fecha As String = "Fecha"
    End Class
#End Region

End Class
End Namespace
