' Defines three data-holder classes that carry record values between the code that reads or writes
' named fields and the rest of the program. None of them does anything beyond storing and
' returning what was assigned. Each class pairs private backing fields with read-write properties
' and nests a FieldNames class that gives the string name under which each property's value is
' looked up. Because a property and its FieldNames constant share a member name, callers can use
' item.Total and FieldNames.Total side by side. No setter validates, converts or trims its value,
' and calls need no fixed order: any property may be set or read at any time.
Namespace EntityObjects
''' <summary>
''' Holds one record with an integer Id, an integer Total and the text values HotelCode, Clave,
''' Descripcion and ClaveFront. A new instance starts with both integers at 0 and every string
''' Nothing, so a reader cannot tell a Total that was never set from a real zero.
''' </summary>
Public Class CLS_InvTypeCodeTCINFO

#Region "Declaración de variables"
    ''' <summary>
    ''' These backing fields are reached only through the matching properties below. Each setter
    ''' stores the value exactly as given, so Nothing, an empty string or surrounding spaces pass
    ''' straight through.
    ''' </summary>
    Private _Id As Integer
    Private _HotelCode As String
    Private _Clave As String
    Private _Descripcion As String
    ''' <summary>
    ''' Total is a 32-bit Integer, so any value converted into it from a wider type must fall
    ''' between -2,147,483,648 and 2,147,483,647; VB's conversion raises an overflow at the caller
    ''' before the setter is reached.
    ''' </summary>
    Private _Total As Integer
    Private _ClaveFront As String

#End Region

#Region "Propiedades"
    ''' <summary>
    ''' Id is published in FieldNames under num_doc rather than Id. Code that maps values by
    ''' property name and code that maps them by FieldNames constant therefore see different keys
    ''' for this one member.
    ''' </summary>
    Public Property Id() As Integer
        Get
            Return _Id
        End Get
        Set(ByVal Valor As Integer)
            _Id = Valor
        End Set
    End Property


    Public Property HotelCode() As String
        Get
            Return _HotelCode
        End Get
        Set(ByVal Valor As String)
            _HotelCode = Valor
        End Set
    End Property

    Public Property Clave() As String
        Get
            Return _Clave
        End Get
        Set(ByVal Valor As String)
            _Clave = Valor
        End Set
    End Property

    Public Property Descripcion() As String
        Get
            Return _Descripcion
        End Get
        Set(ByVal Valor As String)
            _Descripcion = Valor
        End Set
    End Property


    Public Property Total() As Integer
        Get
            Return _Total
        End Get
        Set(ByVal Valor As Integer)
            _Total = Valor
        End Set
    End Property
    ''' <summary>
    ''' ClaveFront is a separate string from Clave, and nothing here keeps the two in step, so a
    ''' caller that changes one must set the other itself.
    ''' </summary>
    Public Property ClaveFront() As String
        Get
            Return _ClaveFront
        End Get
        Set(ByVal Valor As String)
            _ClaveFront = Valor
        End Set
    End Property
#End Region

#Region "Nombre de campos y propiedades"
    ''' <summary>
    ''' Const strings are copied into calling code when that code is compiled, so a changed value
    ''' here reaches another assembly only after that assembly is rebuilt. Every constant except Id
    ''' equals its member name.
    ''' </summary>
    Public Class FieldNames

        ''' <summary>
        ''' Example: reading a row through FieldNames.Id looks up the name num_doc, not Id.
        ''' </summary>
        Public Const Id As String = "num_doc"
        Public Const HotelCode As String = "HotelCode"
        Public Const Clave As String = "Clave"
        Public Const Descripcion As String = "Descripcion"
        Public Const Total As String = "Total"
        Public Const ClaveFront As String = "ClaveFront"
    End Class

#End Region
End Class
''' <summary>
''' Smaller record following the same pattern, with an integer Id, an integer Clave and text
''' Descripcion. Unlike CLS_InvTypeCodeTCINFO, Clave here is an Integer. Text such as "12" must be
''' converted before assignment, a non-numeric key cannot be stored at all, and code handling both
''' classes cannot share one Clave variable type.
''' </summary>
Public Class CLS_RateListTCINFO

#Region "Declaración de variables"
    Private _Id As Integer
    Private _Clave As Integer
    Private _Descripcion As String

#End Region

#Region "Propiedades"
    Public Property Id() As Integer
        Get
            Return _Id
        End Get
        Set(ByVal Valor As Integer)
            _Id = Valor
        End Set
    End Property

    ''' <summary>
    ''' An instance that never had Clave assigned returns 0, which looks the same as an explicit key
    ''' of 0.
    ''' </summary>
    Public Property Clave() As Integer
        Get
            Return _Clave
        End Get
        Set(ByVal Valor As Integer)
            _Clave = Valor
        End Set
    End Property

    Public Property Descripcion() As String
        Get
            Return _Descripcion
        End Get
        Set(ByVal Valor As String)
            _Descripcion = Valor
        End Set
    End Property




#End Region

#Region "Nombre de campos y propiedades"
    ''' <summary>
    ''' Uses the same mapping rule as the FieldNames class above: Id maps to num_doc and the others
    ''' map to their own names. The nested classes are distinct types, so the two Clave constants
    ''' are separate members that merely hold equal text.
    ''' </summary>
    Public Class FieldNames

        Public Const Id As String = "num_doc"
        Public Const Clave As String = "Clave"
        Public Const Descripcion As String = "Descripcion"
    End Class
#End Region
End Class
''' <summary>
''' Flat record of one reservation's values: identifiers, rate and room details, guest counts, stay
''' dates, guarantee and card data, guest name and contact, address, reservation references,
''' comments and two numeric values. Id is an Integer and Estatus and IdPMS are Doubles; every other
''' member is a String. Amounts, dates, counts and flags are therefore kept as text, and any
''' parsing, formatting or culture handling happens in the code that fills or reads the object.
''' </summary>
Public Class CLS_ReservacionesTCINFO

#Region "Declaración de variables"
    Private _Id As Integer
    Private _UniqueID As String
    Private _MessageId As String
    Private _Version As String
    Private _MarketCode As String
    Private _SourceOfBusiness As String
    Private _RatePlanCode As String
    Private _RoomTypeCode As String
    ''' <summary>
    ''' NumberOfUnits, UnitMultiplier, Count and Count2 are strings. Comparing two of them compares
    ''' text, so "10" sorts before "9" unless the caller converts them to numbers first.
    ''' </summary>
    Private _NumberOfUnits As String
    Private _RatePlanCategory As String
    ''' <summary>
    ''' EffectiveDate, ExpireDate, Start, Endd and CardExpireDate carry no enforced format. A caller
    ''' that needs a DateTime must parse them and decide what to do with text that does not parse.
    ''' </summary>
    Private _EffectiveDate As String
    Private _ExpireDate As String
    Private _RateTimeUnit As String
    Private _UnitMultiplier As String
    ''' <summary>
    ''' AmountBeforeTax, AmountAfterTax and Amount are stored as written. For example, "1,250.50"
    ''' stays exactly that text, and whether the comma is a thousands separator depends on the
    ''' culture used when it is parsed elsewhere.
    ''' </summary>
    Private _AmountBeforeTax As String
    Private _AmountAfterTax As String
    Private _CurrencyCode As String
    Private _Amount As String
    Private _IsPerRoom As String
    ''' <summary>
    ''' Guest ages are held as two flat code/count pairs rather than a list, so one instance holds
    ''' at most two age groups. AgeQualifyingCode pairs with Count, and AgeQualifyingCode2 with
    ''' Count2, only by naming; nothing ties each pair together.
    ''' </summary>
    Private _AgeQualifyingCode As String
    Private _Count As String
    Private _AgeQualifyingCode2 As String
    Private _Count2 As String
    Private _Start As String
    Private _Endd As String
    Private _GuaranteeCode As String
    Private _GuaranteeType As String
    ''' <summary>
    ''' The card values are plain strings that this class neither formats nor masks; whatever text
    ''' is assigned is returned unchanged.
    ''' </summary>
    Private _CardType As String
    Private _CardCode As String
    Private _CardNumber As String
    Private _CardExpireDate As String
    Private _CardHolderName As String
    Private _HotelCode As String
    Private _RPH As String
    Private _ResGuestRPH As String
    Private _PrimaryIndicator As String
    Private _NamePrefix As String
    Private _GivenName As String
    Private _Surname As String
    Private _PhoneLocationType As String
    Private _PhoneTechType As String
    Private _PhoneNumber As String
    Private _FormattedInd As String
    Private _Email As String
    Private _AddressLine As String
    Private _CityName As String
    Private _PostalCode As String
    Private _StateCode As String
    Private _StateProv As String
    Private _ContryCode As String
    Private _CountryName As String
    Private _ResID_Value As String
    Private _ResID_Type As String
    Private _ResID_Source As String
    Private _Comments As String
    Private _SpecialRq As String
    Private _MembershipID As String
    ''' <summary>
    ''' Estatus and IdPMS are Doubles. Whole numbers above 9,007,199,254,740,992 (2^53) cannot all
    ''' be held exactly, so identifiers beyond that range may come back as a neighbouring value.
    ''' Both start at 0 on a new instance.
    ''' </summary>
    Private _Estatus As Double
    Private _IdPMS As Double
    Private _EchoToken As String

#End Region

#Region "Propiedades"
    ''' <summary>
    ''' Id is the only Integer member. As in the other two classes, FieldNames maps it to num_doc.
    ''' </summary>
    Public Property Id() As Integer
        Get
            Return _Id
        End Get
        Set(ByVal Valor As Integer)
            _Id = Valor
        End Set
    End Property


    Public Property UniqueID() As String
        Get
            Return _UniqueID
        End Get
        Set(ByVal Valor As String)
            _UniqueID = Valor
        End Set
    End Property

    Public Property MessageId() As String
        Get
            Return _MessageId
        End Get
        Set(ByVal Valor As String)
            _MessageId = Valor
        End Set
    End Property


    Public Property Version() As String
        Get
            Return _Version
        End Get
        Set(ByVal Valor As String)
            _Version = Valor
        End Set
    End Property
    Public Property MarketCode() As String
        Get
            Return _MarketCode
        End Get
        Set(ByVal Valor As String)
            _MarketCode = Valor
        End Set
    End Property

    Public Property SourceOfBusiness() As String
        Get
            Return _SourceOfBusiness
        End Get
        Set(ByVal Valor As String)
            _SourceOfBusiness = Valor
        End Set
    End Property

    Public Property RatePlanCode() As String
        Get
            Return _RatePlanCode
        End Get
        Set(ByVal Valor As String)
            _RatePlanCode = Valor
        End Set
    End Property

    Public Property RoomTypeCode() As String
        Get
            Return _RoomTypeCode
        End Get
        Set(ByVal Valor As String)
            _RoomTypeCode = Valor
        End Set
    End Property

    Public Property NumberOfUnits() As String
        Get
            Return _NumberOfUnits
        End Get
        Set(ByVal Valor As String)
            _NumberOfUnits = Valor
        End Set
    End Property

    Public Property RatePlanCategory() As String
        Get
            Return _RatePlanCategory
        End Get
        Set(ByVal Valor As String)
            _RatePlanCategory = Valor
        End Set
    End Property

    Public Property EffectiveDate() As String
        Get
            Return _EffectiveDate
        End Get
        Set(ByVal Valor As String)
            _EffectiveDate = Valor
        End Set
    End Property

    Public Property ExpireDate() As String
        Get
            Return _ExpireDate
        End Get
        Set(ByVal Valor As String)
            _ExpireDate = Valor
        End Set
    End Property

    Public Property RateTimeUnit() As String
        Get
            Return _RateTimeUnit
        End Get
        Set(ByVal Valor As String)
            _RateTimeUnit = Valor
        End Set
    End Property

    Public Property UnitMultiplier() As String
        Get
            Return _UnitMultiplier
        End Get
        Set(ByVal Valor As String)
            _UnitMultiplier = Valor
        End Set
    End Property

    Public Property AmountBeforeTax() As String
        Get
            Return _AmountBeforeTax
        End Get
        Set(ByVal Valor As String)
            _AmountBeforeTax = Valor
        End Set
    End Property
    Public Property AmountAfterTax() As String
        Get
            Return _AmountAfterTax
        End Get
        Set(ByVal Valor As String)
            _AmountAfterTax = Valor
        End Set
    End Property

    Public Property CurrencyCode() As String
        Get
            Return _CurrencyCode
        End Get
        Set(ByVal Valor As String)
            _CurrencyCode = Valor
        End Set
    End Property

    Public Property Amount() As String
        Get
            Return _Amount
        End Get
        Set(ByVal Valor As String)
            _Amount = Valor
        End Set
    End Property

    ''' <summary>
    ''' IsPerRoom, PrimaryIndicator and FormattedInd are stored as text rather than Boolean. Values
    ''' such as "true", "True" and "1" are all kept as given, and the code reading them must decide
    ''' which count as set.
    ''' </summary>
    Public Property IsPerRoom() As String
        Get
            Return _IsPerRoom
        End Get
        Set(ByVal Valor As String)
            _IsPerRoom = Valor
        End Set
    End Property

    Public Property AgeQualifyingCode() As String
        Get
            Return _AgeQualifyingCode
        End Get
        Set(ByVal Valor As String)
            _AgeQualifyingCode = Valor
        End Set
    End Property


    Public Property Count() As String
        Get
            Return _Count
        End Get
        Set(ByVal Valor As String)
            _Count = Valor
        End Set
    End Property
    Public Property AgeQualifyingCode2() As String
        Get
            Return _AgeQualifyingCode2
        End Get
        Set(ByVal Valor As String)
            _AgeQualifyingCode2 = Valor
        End Set
    End Property


    Public Property Count2() As String
        Get
            Return _Count2
        End Get
        Set(ByVal Valor As String)
            _Count2 = Valor
        End Set
    End Property

    Public Property Start() As String
        Get
            Return _Start
        End Get
        Set(ByVal Valor As String)
            _Start = Valor
        End Set
    End Property

    ''' <summary>
    ''' The property and its FieldNames constant both use the spelling Endd, so any lookup by name
    ''' must use exactly that text.
    ''' </summary>
    Public Property Endd() As String
        Get
            Return _Endd
        End Get
        Set(ByVal Valor As String)
            _Endd = Valor
        End Set
    End Property

    Public Property GuaranteeCode() As String
        Get
            Return _GuaranteeCode
        End Get
        Set(ByVal Valor As String)
            _GuaranteeCode = Valor
        End Set
    End Property

    Public Property GuaranteeType() As String
        Get
            Return _GuaranteeType
        End Get
        Set(ByVal Valor As String)
            _GuaranteeType = Valor
        End Set
    End Property
    Public Property CardType() As String
        Get
            Return _CardType
        End Get
        Set(ByVal Valor As String)
            _CardType = Valor
        End Set
    End Property

    Public Property CardCode() As String
        Get
            Return _CardCode
        End Get
        Set(ByVal Valor As String)
            _CardCode = Valor
        End Set
    End Property

    Public Property CardNumber() As String
        Get
            Return _CardNumber
        End Get
        Set(ByVal Valor As String)
            _CardNumber = Valor
        End Set
    End Property

    Public Property CardExpireDate() As String
        Get
            Return _CardExpireDate
        End Get
        Set(ByVal Valor As String)
            _CardExpireDate = Valor
        End Set
    End Property

    Public Property CardHolderName() As String
        Get
            Return _CardHolderName
        End Get
        Set(ByVal Valor As String)
            _CardHolderName = Valor
        End Set
    End Property
    Public Property HotelCode() As String
        Get
            Return _HotelCode
        End Get
        Set(ByVal Valor As String)
            _HotelCode = Valor
        End Set
    End Property


    ''' <summary>
    ''' RPH and ResGuestRPH are independent strings; the class does not check that one refers to the
    ''' other.
    ''' </summary>
    Public Property RPH() As String
        Get
            Return _RPH
        End Get
        Set(ByVal Valor As String)
            _RPH = Valor
        End Set
    End Property

    Public Property ResGuestRPH() As String
        Get
            Return _ResGuestRPH
        End Get
        Set(ByVal Valor As String)
            _ResGuestRPH = Valor
        End Set
    End Property

    Public Property PrimaryIndicator() As String
        Get
            Return _PrimaryIndicator
        End Get
        Set(ByVal Valor As String)
            _PrimaryIndicator = Valor
        End Set
    End Property
    Public Property NamePrefix() As String
        Get
            Return _NamePrefix
        End Get
        Set(ByVal Valor As String)
            _NamePrefix = Valor
        End Set
    End Property

    Public Property GivenName() As String
        Get
            Return _GivenName
        End Get
        Set(ByVal Valor As String)
            _GivenName = Valor
        End Set
    End Property

    Public Property Surname() As String
        Get
            Return _Surname
        End Get
        Set(ByVal Valor As String)
            _Surname = Valor
        End Set
    End Property

    Public Property PhoneLocationType() As String
        Get
            Return _PhoneLocationType
        End Get
        Set(ByVal Valor As String)
            _PhoneLocationType = Valor
        End Set
    End Property

    Public Property PhoneTechType() As String
        Get
            Return _PhoneTechType
        End Get
        Set(ByVal Valor As String)
            _PhoneTechType = Valor
        End Set
    End Property

    Public Property PhoneNumber() As String
        Get
            Return _PhoneNumber
        End Get
        Set(ByVal Valor As String)
            _PhoneNumber = Valor
        End Set
    End Property

    Public Property FormattedInd() As String
        Get
            Return _FormattedInd
        End Get
        Set(ByVal Valor As String)
            _FormattedInd = Valor
        End Set
    End Property

    Public Property Email() As String
        Get
            Return _Email
        End Get
        Set(ByVal Valor As String)
            _Email = Valor
        End Set
    End Property

    Public Property AddressLine() As String
        Get
            Return _AddressLine
        End Get
        Set(ByVal Valor As String)
            _AddressLine = Valor
        End Set
    End Property

    Public Property CityName() As String
        Get
            Return _CityName
        End Get
        Set(ByVal Valor As String)
            _CityName = Valor
        End Set
    End Property

    Public Property PostalCode() As String
        Get
            Return _PostalCode
        End Get
        Set(ByVal Valor As String)
            _PostalCode = Valor
        End Set
    End Property
    Public Property StateCode() As String
        Get
            Return _StateCode
        End Get
        Set(ByVal Valor As String)
            _StateCode = Valor
        End Set
    End Property

    ''' <summary>
    ''' StateCode and StateProv are two independent fields; assigning one leaves the other
    ''' unchanged.
    ''' </summary>
    Public Property StateProv() As String
        Get
            Return _StateProv
        End Get
        Set(ByVal Valor As String)
            _StateProv = Valor
        End Set
    End Property

    ''' <summary>
    ''' The property and its FieldNames constant both use the spelling ContryCode, which is distinct
    ''' from the name CountryName. A lookup by name must use this exact text.
    ''' </summary>
    Public Property ContryCode() As String
        Get
            Return _ContryCode
        End Get
        Set(ByVal Valor As String)
            _ContryCode = Valor
        End Set
    End Property

    Public Property CountryName() As String
        Get
            Return _CountryName
        End Get
        Set(ByVal Valor As String)
            _CountryName = Valor
        End Set
    End Property

    ''' <summary>
    ''' The three ResID_ members are stored separately, so any one can be set while the others stay
    ''' Nothing.
    ''' </summary>
    Public Property ResID_Value() As String
        Get
            Return _ResID_Value
        End Get
        Set(ByVal Valor As String)
            _ResID_Value = Valor
        End Set
    End Property
    Public Property ResID_Type() As String
        Get
            Return _ResID_Type
        End Get
        Set(ByVal Valor As String)
            _ResID_Type = Valor
        End Set
    End Property

    Public Property ResID_Source() As String
        Get
            Return _ResID_Source
        End Get
        Set(ByVal Valor As String)
            _ResID_Source = Valor
        End Set
    End Property
    Public Property Comments() As String
        Get
            Return _Comments
        End Get
        Set(ByVal Valor As String)
            _Comments = Valor
        End Set
    End Property

    Public Property SpecialRq() As String
        Get
            Return _SpecialRq
        End Get
        Set(ByVal Valor As String)
            _SpecialRq = Valor
        End Set
    End Property

    Public Property MembershipID() As String
        Get
            Return _MembershipID
        End Get
        Set(ByVal Valor As String)
            _MembershipID = Valor
        End Set
    End Property
    ''' <summary>
    ''' Estatus is numeric only here; its FieldNames constant is plain text, so a value read from a
    ''' source by that name must be converted to Double before assignment.
    ''' </summary>
    Public Property Estatus() As Double
        Get
            Return _Estatus
        End Get
        Set(ByVal Valor As Double)
            _Estatus = Valor
        End Set
    End Property
    Public Property IdPMS() As Double
        Get
            Return _IdPMS
        End Get
        Set(ByVal Valor As Double)
            _IdPMS = Valor
        End Set
    End Property
    Public Property EchoToken() As String
        Get
            Return _EchoToken
        End Get
        Set(ByVal Valor As String)
            _EchoToken = Valor
        End Set
    End Property

#End Region

#Region "Nombre de campos y propiedades"
    ''' <summary>
    ''' Lists one constant for every property of the class, in the same order as the fields. Every
    ''' value equals its property name except Id, which maps to num_doc. A property that is added
    ''' and must be read or written by name needs a matching constant here, or lookups by FieldNames
    ''' will not find it.
    ''' </summary>
    Public Class FieldNames

        Public Const Id As String = "num_doc"
        Public Const UniqueID As String = "UniqueID"
        Public Const MessageId As String = "MessageId"
        Public Const Version As String = "Version"
        Public Const MarketCode As String = "MarketCode"
        Public Const SourceOfBusiness As String = "SourceOfBusiness"
        Public Const RatePlanCode As String = "RatePlanCode"
        Public Const RoomTypeCode As String = "RoomTypeCode"
        Public Const NumberOfUnits As String = "NumberOfUnits"
        Public Const RatePlanCategory As String = "RatePlanCategory"
        Public Const EffectiveDate As String = "EffectiveDate"
        Public Const ExpireDate As String = "ExpireDate"
        Public Const RateTimeUnit As String = "RateTimeUnit"
        Public Const UnitMultiplier As String = "UnitMultiplier"
        Public Const AmountBeforeTax As String = "AmountBeforeTax"
        Public Const AmountAfterTax As String = "AmountAfterTax"
        Public Const CurrencyCode As String = "CurrencyCode"
        Public Const Amount As String = "Amount"
        Public Const IsPerRoom As String = "IsPerRoom"
        Public Const AgeQualifyingCode As String = "AgeQualifyingCode"
        Public Const Count As String = "Count"
        Public Const AgeQualifyingCode2 As String = "AgeQualifyingCode2"
        Public Const Count2 As String = "Count2"
        Public Const Start As String = "Start"
        Public Const Endd As String = "Endd"
        Public Const GuaranteeCode As String = "GuaranteeCode"
        Public Const GuaranteeType As String = "GuaranteeType"
        Public Const CardType As String = "CardType"
        Public Const CardCode As String = "CardCode"
        Public Const CardNumber As String = "CardNumber"
        Public Const CardExpireDate As String = "CardExpireDate"
        Public Const CardHolderName As String = "CardHolderName"
        Public Const HotelCode As String = "HotelCode"
        Public Const RPH As String = "RPH"
        Public Const ResGuestRPH As String = "ResGuestRPH"
        Public Const PrimaryIndicator As String = "PrimaryIndicator"
        Public Const NamePrefix As String = "NamePrefix"
        Public Const GivenName As String = "GivenName"
        Public Const Surname As String = "Surname"
        Public Const PhoneLocationType As String = "PhoneLocationType"
        Public Const PhoneTechType As String = "PhoneTechType"
        Public Const PhoneNumber As String = "PhoneNumber"
        Public Const FormattedInd As String = "FormattedInd"
        Public Const Email As String = "Email"
        Public Const AddressLine As String = "AddressLine"
        Public Const CityName As String = "CityName"
        Public Const PostalCode As String = "PostalCode"
        Public Const StateCode As String = "StateCode"
        Public Const StateProv As String = "StateProv"
        Public Const ContryCode As String = "ContryCode"
        Public Const CountryName As String = "CountryName"
        Public Const ResID_Value As String = "ResID_Value"
        Public Const ResID_Type As String = "ResID_Type"
        Public Const ResID_Source As String = "ResID_Source"
        Public Const Comments As String = "Comments"
        Public Const SpecialRq As String = "SpecialRq"
        Public Const MembershipID As String = "MembershipID"
        ''' <summary>
        ''' Estatus and IdPMS are named here like any text member; their Double type is not
        ''' reflected in the constant, so a reader must convert them explicitly.
        ''' </summary>
        Public Const Estatus As String = "Estatus"
        Public Const IdPMS As String = "IdPMS"
        Public Const EchoToken As String = "EchoToken"

    End Class

#End Region


End Class

End Namespace
