' Holds one rate row as a set of read/write properties, along with the column names it uses in the
' data source. Each property stores and returns its backing field as given, with no validation or
' conversion, so callers fill and read the object directly. The nested FieldNames constants give
' one column name per property, and each matches its property name except Id.
Imports MinetraLogic.v5._2._4._3.Framework.Business

Namespace EntityObjects

    Public Class CLS_RateBaseTCINFO

        'tabla TCINFO

#Region " Properties "

        ''' <summary>
        ''' Reads 0 on a new instance; FieldNames pairs it with the column num_doc rather than a
        ''' column called Id.
        ''' </summary>
        Private _Id As Int32

        Private _RateId As Int32

        Private _AgeQualifyingCode As String

        Private _NumberOfGuests As String

        ''' <summary>
        ''' Kept as text, like NumberOfGuests and AgeQualifyingCode, so any numeric parsing or
        ''' formatting falls to the code that reads it.
        ''' </summary>
        Private _AmountBeforeTax As String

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

        Public Property AgeQualifyingCode() As String
            Get
                Return _AgeQualifyingCode
            End Get
            Set(ByVal value As String)
                _AgeQualifyingCode = value
            End Set
        End Property

        Public Property NumberOfGuests() As String
            Get
                Return _NumberOfGuests
            End Get
            Set(ByVal value As String)
                _NumberOfGuests = value
            End Set
        End Property

        Public Property AmountBeforeTax() As String
            Get
                Return _AmountBeforeTax
            End Get
            Set(ByVal value As String)
                _AmountBeforeTax = value
            End Set
        End Property

        ' Clase que contiene los nombres de los atributos
        ' de la entidad de negocios en la tabla del datasource
        ' Se usa para facilitar el acceso
        ' y evitar errores al refactorizar nombres
        '
        Public Class FieldNames
            ''' <summary>
            ''' Maps Id to num_doc, so code that builds column references from these names gets
            ''' num_doc for this property, not Id.
            ''' </summary>
            Public Const Id As String = "num_doc"
            Public Const RateId As String = "RateId"
            Public Const AgeQualifyingCode As String = "AgeQualifyingCode"
            Public Const NumberOfGuests As String = "NumberOfGuests"
            Public Const AmountBeforeTax As String = "AmountBeforeTax"
        End Class

#End Region '   Properties

    End Class

End Namespace
