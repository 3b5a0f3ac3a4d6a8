Imports MinetraLogic.v5._2._4._3.Framework.Business

Namespace EntityObjects

    ''' <summary>
    ''' One code-list row. Values are stored as given, and nothing here checks Clave for duplicates.
    ''' </summary>
    Public Class CLS_AgeCodeTCINFO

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
        ''' Clave is an Int32 and reads 0 when unset, so an unset Clave looks the same as a stored
        ''' 0.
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
            ''' Id maps to num_doc. Every code-list class here uses the same three column names.
            ''' </summary>
            Public Const Id As String = "num_doc"
            Public Const Clave As String = "Clave"
            Public Const Descripcion As String = "Descripcion"
        End Class

#End Region '   Properties

    End Class

End Namespace
