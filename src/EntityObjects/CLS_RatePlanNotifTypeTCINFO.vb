Imports MinetraLogic.v5._2._4._3.Framework.Business

Namespace EntityObjects

    ''' <summary>
    ''' One code-list row. Values are stored as given, with no checks.
    ''' </summary>
    Public Class CLS_RatePlanNotifTypeTCINFO

        'tabla Complemento

#Region " Properties "

        Private _Id As Int32
        Private _Clave As Int32
        Private _Descripcion As String

        Public Property Id() As Int32
            Get
                Return _Id
            End Get
            Set(ByVal value As Int32)
                _Id = value
            End Set
        End Property

        ''' <summary>
        ''' Clave is an Int32, while RatePlanNotifType on CLS_RatePlanTCINFO is a String, so
        ''' comparing them needs a conversion. Clave reads 0 when unset.
        ''' </summary>
        Public Property Clave() As Int32
            Get
                Return _Clave
            End Get
            Set(ByVal value As Int32)
                _Clave = value
            End Set
        End Property
        Public Property Descripcion() As String
            Get
                Return _Descripcion
            End Get
            Set(ByVal value As String)
                _Descripcion = value
            End Set
        End Property

        ' Clase que contiene los nombres de los atributos
        ' de la entidad de negocios en la tabla del datasource
        ' Se usa para facilitar el acceso
        ' y evitar errores al refactorizar nombres
        '
        Public Class FieldNames
            ''' <summary>
            ''' Id maps to num_doc, not Id.
            ''' </summary>
            Public Const Id As String = "num_doc"
            Public Const Clave As String = "Clave"
            Public Const Descripcion As String = "Descripcion"
        End Class

#End Region '   Properties

    End Class

End Namespace
