' Holds one profile's identifiers, company, address and contact data as auto-properties without
' behavior. A FieldNames class holds constants that repeat each property name, except Id, which
' maps to "num_doc". Every property except Id is a String.
Namespace EntityObjects
Public Class CLS_ProfilesTCINFO

#Region "Constructors"

    Public Sub New()

    End Sub

#End Region

#Region "Public Properties"
    Public Property Id As Integer
    ''' <summary>
    ''' The empty parentheses after these property names declare ordinary scalar String properties,
    ''' not arrays or indexers. They behave like properties declared without parentheses.
    ''' </summary>
    Public Property ResId() As String
    Public Property UniqueID() As String
    Public Property Type() As String
    Public Property ID_Context() As String
    Public Property ProfileType() As String
    Public Property CompanyName() As String
    Public Property AddressLine() As String
    Public Property CityName() As String
    Public Property PostalCode() As String
    Public Property StateProv() As String
    Public Property CountryName() As String
    Public Property TelephoneInfo() As String
    ''' <summary>
    ''' TelephoneInfo2 is a second, independent phone slot; nothing links it to TelephoneInfo or
    ''' requires the first one to be filled.
    ''' </summary>
    Public Property TelephoneInfo2() As String
    Public Property Email() As String
#End Region


#Region "FieldNames"
    Public Class FieldNames
        Public Const Id As String = "num_doc"
        Public Const ResId As String = "ResId"
        Public Const UniqueID As String = "UniqueID"
        Public Const Type As String = "Type"
        Public Const ID_Context As String = "ID_Context"
        Public Const ProfileType As String = "ProfileType"
        Public Const CompanyName As String = "CompanyName"
        Public Const AddressLine As String = "AddressLine"
        Public Const CityName As String = "CityName"
        Public Const PostalCode As String = "PostalCode"
        Public Const StateProv As String = "StateProv"
        Public Const CountryName As String = "CountryName"
        Public Const TelephoneInfo As String = "TelephoneInfo"
        Public Const TelephoneInfo2 As String = "TelephoneInfo2"
        Public Const Email As String = "Email"
    End Class
#End Region

End Class
End Namespace
