Imports MinetraLogic.v5._2._4._3.Framework.Business

Namespace EntityObjects

    ''' <summary>
    ''' Holds one row with an amount and an age code, carrying a RateId. Values are stored as given.
    ''' </summary>
    Public Class CLS_RateAdicTCINFO

        'tabla TCINFO

#Region " Properties "

        Private _Id As Int32

        ''' <summary>
        ''' RateId reads 0 until set, and nothing here checks it.
        ''' </summary>
        Private _RateId As Int32

        ''' <summary>
        ''' Amount is text. A value that is not a number is kept and only fails where it is parsed.
        ''' </summary>
        Private _Amount As String
        Private _AgeQualifyingCode As String

        Public Property Id() As Int32
            Get
                Return _Id
            End Get
            Set(ByVal value As Int32)
                _Id = value
            End Set
        End Property

        Public Property RateId() As Int32
            Get
                Return _RateId
            End Get
            Set(ByVal value As Int32)
                _RateId = value
            End Set
        End Property

        Public Property Amount() As String
            Get
                Return _Amount
            End Get
            Set(ByVal value As String)
                _Amount = value
            End Set
        End Property

        Public Property AgeQualifyingCode() As String
            Get
                Return _AgeQualifyingCode
            End Get
            Set(ByVal value As String)
                _AgeQualifyingCode = value
            End Set
        End Property

        ' Clase que contiene los nombres de los atributos
        ' de la entidad de negocios en la tabla del datasource
        ' Se usa para facilitar el acceso
        ' y evitar errores al refactorizar nombres
        '
        Public Class FieldNames
            ''' <summary>
            ''' Id maps to num_doc.
            ''' </summary>
            Public Const Id As String = "num_doc"
            Public Const RateId As String = "RateId"
            Public Const Amount As String = "Amount"
            Public Const AgeQualifyingCode As String = "AgeQualifyingCode"
        End Class

#End Region '   Properties

    End Class

End Namespace
