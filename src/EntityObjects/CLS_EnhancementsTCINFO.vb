Namespace EntityObjects
''' <summary>
''' Holds one enhancement of a reservation. Every value except Id is kept as a String, so callers
''' parse amounts, quantities and dates themselves.
''' </summary>
Public Class CLS_EnhancementsTCINFO

#Region "Public Properties"
    Public Property Id As Integer
    Public Property ResId As String
    Public Property ServiceInventoryCode As String
    Public Property Inclusive As String
    Public Property Quantity As String
    Public Property ServicePricingType As String
    Public Property AmountBeforeTax As String
    Public Property AmountAfterTax As String
    Public Property CurrencyCode As String
    Public Property Start As String
    ''' <summary>
    ''' The property and its column are both spelled "Endd" and are used as they stand.
    ''' </summary>
    Public Property Endd As String
    Public Property Name As String
    Public Property GuestViewable As String
    Public Property Text As String
    Public Property AgeQualifyingCode10 As String
    Public Property AgeQualifyingCode8 As String
#End Region

#Region "FieldNames"
    ''' <summary>
    ''' These are the book column names for each property, used as field names when reading or
    ''' writing the book. A property and its constant share the same name.
    ''' </summary>
    Public Class FieldNames
        ''' <summary>
        ''' Id is stored as num_doc, the book's record number, not as a column named Id.
        ''' </summary>
        Public Const Id As String = "num_doc"
        Public Const ResId As String = "ResId"
        Public Const ServiceInventoryCode As String = "ServiceInventoryCode"
        Public Const Inclusive As String = "Inclusive"
        Public Const Quantity As String = "Quantity"
        Public Const ServicePricingType As String = "ServicePricingType"
        Public Const AmountBeforeTax As String = "AmountBeforeTax"
        Public Const AmountAfterTax As String = "AmountAfterTax"
        Public Const CurrencyCode As String = "CurrencyCode"
        Public Const Start As String = "Start"
        Public Const Endd As String = "Endd"
        Public Const Name As String = "Name"
        Public Const GuestViewable As String = "GuestViewable"
        Public Const Text As String = "Text"
        Public Const AgeQualifyingCode10 As String = "AgeQualifyingCode10"
        Public Const AgeQualifyingCode8 As String = "AgeQualifyingCode8"
    End Class
#End Region

End Class
End Namespace
