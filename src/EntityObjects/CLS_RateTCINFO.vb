' Holds one rate row for a rate plan code and inventory type code over a date range, with a text
' value for each weekday, plus the column names for each property. Every property stores and
' returns its backing field as given, with no validation, conversion or defaults beyond the
' language's own. Amounts, multipliers, flags and per-day values are all strings, so parsing and
' checks are left to whoever fills or reads the object. FieldNames maps each property to a column
' of the same name, except Id, which maps to num_doc.
Imports MinetraLogic.v5._2._4._3.Framework.Business

Namespace EntityObjects

    Public Class CLS_RateTCINFO

        'tabla TCINFO

#Region " Properties "

        ''' <summary>
        ''' Paired with num_doc in FieldNames; reads 0 on a new instance.
        ''' </summary>
        Private _Id As Int32

        ''' <summary>
        ''' A string, as RatePlanCode is in the rate plan class, so the two compare without
        ''' conversion.
        ''' </summary>
        Private _RatePlanCode As String

        Private _InvTypeCode As String

        ''' <summary>
        ''' Start and Endd bound the row with no ordering check; on an unfilled object both read
        ''' Date.MinValue, so a range test compares against that value.
        ''' </summary>
        Private _Start As Date

        Private _Endd As Date

        ''' <summary>
        ''' The seven day fields are declared in the order Weds, Tue, Thur, Sun, Sat, Mon, Fri, and
        ''' each is a separate member, so code that walks the days has to name them one by one.
        ''' </summary>
        Private _Weds As String

        Private _Tue As String

        Private _Thur As String

        Private _Sun As String

        Private _Sat As String

        Private _Mon As String

        Private _Fri As String

        ''' <summary>
        ''' Text here, unlike the Int32 Clave of the currency code class.
        ''' </summary>
        Private _CurrencyCode As String

        ''' <summary>
        ''' UnitMultiplier and RateTimeUnit are strings; any arithmetic with them needs a parse by
        ''' the caller.
        ''' </summary>
        Private _UnitMultiplier As String

        Private _RateTimeUnit As String

        ''' <summary>
        ''' Remove and Delta are plain strings, so what counts as set or unset rests on the values
        ''' the caller writes.
        ''' </summary>
        Private _Remove As String

        Private _Delta As String

        ''' <summary>
        ''' Tarifa1P, Tarifa2P, Extra and Child are four separate string amounts; this class neither
        ''' parses them nor relates one to another.
        ''' </summary>
        Private _Tarifa1P As String
        Private _Tarifa2P As String
        Private _Extra As String
        Private _Child As String

        Public Property Id() As Int32
            Get
                Return _Id
            End Get
            Set(ByVal value As Int32)
                _Id = value
            End Set
        End Property

        Public Property RatePlanCode() As String
            Get
                Return _RatePlanCode
            End Get
            Set(ByVal value As String)
                _RatePlanCode = value
            End Set
        End Property

        Public Property InvTypeCode() As String
            Get
                Return _InvTypeCode
            End Get
            Set(ByVal value As String)
                _InvTypeCode = value
            End Set
        End Property

        Public Property Start() As Date
            Get
                Return _Start
            End Get
            Set(ByVal value As Date)
                _Start = value
            End Set
        End Property

        Public Property Endd() As Date
            Get
                Return _Endd
            End Get
            Set(ByVal value As Date)
                _Endd = value
            End Set
        End Property

        ''' <summary>
        ''' Weds keeps that spelling in the field, the property and its column name.
        ''' </summary>
        Public Property Weds() As String
            Get
                Return _Weds
            End Get
            Set(ByVal value As String)
                _Weds = value
            End Set
        End Property

        Public Property Tue() As String
            Get
                Return _Tue
            End Get
            Set(ByVal value As String)
                _Tue = value
            End Set
        End Property

        Public Property Thur() As String
            Get
                Return _Thur
            End Get
            Set(ByVal value As String)
                _Thur = value
            End Set
        End Property

        Public Property Sun() As String
            Get
                Return _Sun
            End Get
            Set(ByVal value As String)
                _Sun = value
            End Set
        End Property

        Public Property Sat() As String
            Get
                Return _Sat
            End Get
            Set(ByVal value As String)
                _Sat = value
            End Set
        End Property

        Public Property Mon() As String
            Get
                Return _Mon
            End Get
            Set(ByVal value As String)
                _Mon = value
            End Set
        End Property

        Public Property Fri() As String
            Get
                Return _Fri
            End Get
            Set(ByVal value As String)
                _Fri = value
            End Set
        End Property

        Public Property CurrencyCode() As String
            Get
                Return _CurrencyCode
            End Get
            Set(ByVal value As String)
                _CurrencyCode = value
            End Set
        End Property

        Public Property UnitMultiplier() As String
            Get
                Return _UnitMultiplier
            End Get
            Set(ByVal value As String)
                _UnitMultiplier = value
            End Set
        End Property

        Public Property RateTimeUnit() As String
            Get
                Return _RateTimeUnit
            End Get
            Set(ByVal value As String)
                _RateTimeUnit = value
            End Set
        End Property

        Public Property Remove() As String
            Get
                Return _Remove
            End Get
            Set(ByVal value As String)
                _Remove = value
            End Set
        End Property

        Public Property Delta() As String
            Get
                Return _Delta
            End Get
            Set(ByVal value As String)
                _Delta = value
            End Set
        End Property

        Public Property Tarifa1P() As String
            Get
                Return _Tarifa1P
            End Get
            Set(ByVal value As String)
                _Tarifa1P = value
            End Set
        End Property

        Public Property Tarifa2P() As String
            Get
                Return _Tarifa2P
            End Get
            Set(ByVal value As String)
                _Tarifa2P = value
            End Set
        End Property

        Public Property Extra() As String
            Get
                Return _Extra
            End Get
            Set(ByVal value As String)
                _Extra = value
            End Set
        End Property

        Public Property Child() As String
            Get
                Return _Child
            End Get
            Set(ByVal value As String)
                _Child = value
            End Set
        End Property

        ' Clase que contiene los nombres de los atributos
        ' de la entidad de negocios en la tabla del datasource
        ' Se usa para facilitar el acceso
        ' y evitar errores al refactorizar nombres
        '
        Public Class FieldNames
            ''' <summary>
            ''' Only Id departs from its property name here.
            ''' </summary>
            Public Const Id As String = "num_doc"
            Public Const RatePlanCode As String = "RatePlanCode"
            Public Const InvTypeCode As String = "InvTypeCode"
            Public Const Start As String = "Start"
            Public Const Endd As String = "Endd"
            Public Const Weds As String = "Weds"
            Public Const Tue As String = "Tue"
            Public Const Thur As String = "Thur"
            Public Const Sun As String = "Sun"
            Public Const Sat As String = "Sat"
            Public Const Mon As String = "Mon"
            Public Const Fri As String = "Fri"
            Public Const CurrencyCode As String = "CurrencyCode"
            Public Const UnitMultiplier As String = "UnitMultiplier"
            Public Const RateTimeUnit As String = "RateTimeUnit"
            Public Const Remove As String = "Remove"
            Public Const Delta As String = "Delta"
            Public Const Tarifa1P As String = "Tarifa1P"
            Public Const Tarifa2P As String = "Tarifa2P"
            Public Const Extra As String = "Extra"
            ''' <summary>
            ''' A new property needs a matching constant added here by hand, since nothing produces
            ''' these names from the properties.
            ''' </summary>
            Public Const Child As String = "Child"
        End Class

#End Region '   Properties

    End Class

End Namespace
