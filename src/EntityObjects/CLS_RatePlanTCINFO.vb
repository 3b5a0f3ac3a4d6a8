' Carries one rate plan record as a flat set of read/write properties, plus the column names used
' for it in the data source. No property checks or converts its value: codes, indicators and
' amounts are kept as String, the four range ends as Date, and Estatus and Sync as Double. Unset
' strings stay Nothing, unset dates stay at Date.MinValue and numbers stay at zero, so code that
' reads a partly filled object must allow for those defaults. FieldNames gives one constant per
' property, each equal to its property name except Id.
Imports MinetraLogic.v5._2._4._3.Framework.Business

Namespace EntityObjects

    Public Class CLS_RatePlanTCINFO

        'tabla TCINFO

#Region " Properties "

        ''' <summary>
        ''' Zero until assigned; FieldNames pairs it with the column num_doc.
        ''' </summary>
        Private _Id As Int32
        Private _HotelCode As String
        Private _MessageId As String
        Private _Version As String
        ''' <summary>
        ''' MessageContentCode, RatePlanNotifType, RatePlanCategory and RatePlanStatusType are held
        ''' as String here, while the classes named after these codes in this namespace keep Clave
        ''' as Int32, so matching one against the other takes a conversion.
        ''' </summary>
        Private _MessageContentCode As String
        Private _RatePlanNotifType As String
        Private _RestrictedDisplayIndicator As String
        Private _RatePlanCode As String
        Private _RatePlanCategory As String
        ''' <summary>
        ''' Start and Endd are set independently, and nothing keeps Start on or before Endd; either
        ''' one stays at Date.MinValue if it is never set.
        ''' </summary>
        Private _Start As Date
        Private _Endd As Date
        ''' <summary>
        ''' Text here as well, whereas the currency code class in this namespace stores its Clave as
        ''' Int32.
        ''' </summary>
        Private _CurrencyCode As String
        Private _RatePlanStatusType As String
        Private _MarketCode As String
        ''' <summary>
        ''' IsCommissionable and IsPercent are plain strings rather than Boolean, so this class
        ''' accepts any text for them and gives no meaning to particular values.
        ''' </summary>
        Private _IsCommissionable As String
        Private _RatePlanQualifier As String
        ''' <summary>
        ''' Amount and IsPercent are separate strings; nothing here ties one to the other or parses
        ''' either.
        ''' </summary>
        Private _Amount As String
        Private _IsPercent As String
        ''' <summary>
        ''' The descriptions come in pairs, DescriptionS with DescriptionSText and DescriptionL with
        ''' DescriptionLText, and each of the four has its own column in FieldNames.
        ''' </summary>
        Private _DescriptionS As String
        Private _DescriptionSText As String
        Private _DescriptionL As String
        Private _DescriptionLText As String
        ''' <summary>
        ''' Estatus and Sync are Double, not Int32 or Boolean, so a test against a fixed value
        ''' depends on the exact number stored; both read 0 on a new instance.
        ''' </summary>
        Private _Estatus As Double
        ''' <summary>
        ''' One string; any list structure inside it is up to the code that builds or reads it.
        ''' </summary>
        Private _RateList As String
        Private _Sync As Double
        ''' <summary>
        ''' SyncStart and SyncEndd form a second date range, kept apart from Start and Endd and just
        ''' as unchecked.
        ''' </summary>
        Private _SyncStart As Date
        Private _SyncEndd As Date
        ''' <summary>
        ''' CveAge and CveCia are free text, each paired in FieldNames with a column of the same
        ''' name.
        ''' </summary>
        Private _CveAge As String
        Private _CveCia As String ''Cia 03042025

        Public Property Id() As Int32
            Get
                Return _Id
            End Get
            Set(ByVal value As Int32)
                _Id = value
            End Set
        End Property

        Public Property HotelCode() As String
            Get
                Return _HotelCode
            End Get
            Set(ByVal value As String)
                _HotelCode = value
            End Set
        End Property

        Public Property MessageId() As String
            Get
                Return _MessageId
            End Get
            Set(ByVal value As String)
                _MessageId = value
            End Set
        End Property

        Public Property Version() As String
            Get
                Return _Version
            End Get
            Set(ByVal value As String)
                _Version = value
            End Set
        End Property

        Public Property MessageContentCode() As String
            Get
                Return _MessageContentCode
            End Get
            Set(ByVal value As String)
                _MessageContentCode = value
            End Set
        End Property

        Public Property RatePlanNotifType() As String
            Get
                Return _RatePlanNotifType
            End Get
            Set(ByVal value As String)
                _RatePlanNotifType = value
            End Set
        End Property

        Public Property RestrictedDisplayIndicator() As String
            Get
                Return _RestrictedDisplayIndicator
            End Get
            Set(ByVal value As String)
                _RestrictedDisplayIndicator = value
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

        Public Property RatePlanCategory() As String
            Get
                Return _RatePlanCategory
            End Get
            Set(ByVal value As String)
                _RatePlanCategory = value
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

        ''' <summary>
        ''' The property, its field and its column all use the spelling Endd, so renaming the
        ''' property alone would leave FieldNames.Endd pointing at the old column name.
        ''' </summary>
        Public Property Endd() As Date
            Get
                Return _Endd
            End Get
            Set(ByVal value As Date)
                _Endd = value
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

        Public Property RatePlanStatusType() As String
            Get
                Return _RatePlanStatusType
            End Get
            Set(ByVal value As String)
                _RatePlanStatusType = value
            End Set
        End Property

        Public Property MarketCode() As String
            Get
                Return _MarketCode
            End Get
            Set(ByVal value As String)
                _MarketCode = value
            End Set
        End Property

        Public Property IsCommissionable() As String
            Get
                Return _IsCommissionable
            End Get
            Set(ByVal value As String)
                _IsCommissionable = value
            End Set
        End Property

        Public Property RatePlanQualifier() As String
            Get
                Return _RatePlanQualifier
            End Get
            Set(ByVal value As String)
                _RatePlanQualifier = value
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

        Public Property IsPercent() As String
            Get
                Return _IsPercent
            End Get
            Set(ByVal value As String)
                _IsPercent = value
            End Set
        End Property

        Public Property DescriptionS() As String
            Get
                Return _DescriptionS
            End Get
            Set(ByVal value As String)
                _DescriptionS = value
            End Set
        End Property

        Public Property DescriptionSText() As String
            Get
                Return _DescriptionSText
            End Get
            Set(ByVal value As String)
                _DescriptionSText = value
            End Set
        End Property

        Public Property DescriptionL() As String
            Get
                Return _DescriptionL
            End Get
            Set(ByVal value As String)
                _DescriptionL = value
            End Set
        End Property

        Public Property DescriptionLText() As String
            Get
                Return _DescriptionLText
            End Get
            Set(ByVal value As String)
                _DescriptionLText = value
            End Set
        End Property

        ''' <summary>
        ''' An integer assigned here widens to Double, so reading it back gives a Double, for
        ''' example 1 comes back as 1.0.
        ''' </summary>
        Public Property Estatus() As Double
            Get
                Return _Estatus
            End Get
            Set(ByVal value As Double)
                _Estatus = value
            End Set
        End Property

        Public Property RateList() As String
            Get
                Return _RateList
            End Get
            Set(ByVal value As String)
                _RateList = value
            End Set
        End Property

        ''' <summary>
        ''' Same Double handling as Estatus; a new object reports 0.
        ''' </summary>
        Public Property Sync() As Double
            Get
                Return _Sync
            End Get
            Set(ByVal value As Double)
                _Sync = value
            End Set
        End Property

        Public Property SyncStart() As Date
            Get
                Return _SyncStart
            End Get
            Set(ByVal value As Date)
                _SyncStart = value
            End Set
        End Property

        Public Property SyncEndd() As Date
            Get
                Return _SyncEndd
            End Get
            Set(ByVal value As Date)
                _SyncEndd = value
            End Set
        End Property

        Public Property CveAge() As String
            Get
                Return _CveAge
            End Get
            Set(ByVal value As String)
                _CveAge = value
            End Set
        End Property

        ''Cia 03042025
        Public Property CveCia() As String
            Get
                Return _CveCia
            End Get
            Set(ByVal value As String)
                _CveCia = value
            End Set
        End Property

        ' Clase que contiene los nombres de los atributos
        ' de la entidad de negocios en la tabla del datasource
        ' Se usa para facilitar el acceso
        ' y evitar errores al refactorizar nombres
        '
        Public Class FieldNames
            ''' <summary>
            ''' The only entry that differs from its property name.
            ''' </summary>
            Public Const Id As String = "num_doc"
            Public Const HotelCode As String = "HotelCode"
            Public Const MessageId As String = "MessageId"
            Public Const Version As String = "Version"
            Public Const MessageContentCode As String = "MessageContentCode"
            Public Const RatePlanNotifType As String = "RatePlanNotifType"
            Public Const RestrictedDisplayIndicator As String = "RestrictedDisplayIndicator"
            Public Const RatePlanCode As String = "RatePlanCode"
            Public Const RatePlanCategory As String = "RatePlanCategory"
            Public Const Start As String = "Start"
            Public Const Endd As String = "Endd"
            Public Const CurrencyCode As String = "CurrencyCode"
            Public Const RatePlanStatusType As String = "RatePlanStatusType"
            Public Const MarketCode As String = "MarketCode"
            Public Const IsCommissionable As String = "IsCommissionable"
            Public Const RatePlanQualifier As String = "RatePlanQualifier"
            Public Const Amount As String = "Amount"
            Public Const IsPercent As String = "IsPercent"
            Public Const DescriptionS As String = "DescriptionS"
            Public Const DescriptionSText As String = "DescriptionSText"
            Public Const DescriptionL As String = "DescriptionL"
            Public Const DescriptionLText As String = "DescriptionLText"
            Public Const Estatus As String = "Estatus"
            Public Const RateList As String = "RateList"
            Public Const Sync As String = "Sync"
            Public Const SyncStart As String = "SyncStart"
            Public Const SyncEndd As String = "SyncEndd"
            Public Const CveAge As String = "CveAge"
            ''' <summary>
            ''' Nothing derives these names from the properties, so a new property needs a matching
            ''' constant added here by hand.
            ''' </summary>
            Public Const CveCia As String = "CveCia" ''Cia 03042025
        End Class

#End Region '   Properties

    End Class

End Namespace
