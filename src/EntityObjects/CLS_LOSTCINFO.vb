' Holds one record as auto-properties with no behavior, plus a nested FieldNames class with a
' string constant for each property. Unlike the inventory entity, Start and Endd are typed as Date
' here, while the seven weekday values, Time and TimeUnit stay as strings.
Namespace EntityObjects
Public Class CLS_LOSTCINFO

#Region "Constructors"

    ''' <summary>
    ''' On a new instance the strings are Nothing, Id and Estatus are 0, and Start and Endd hold
    ''' Date.MinValue.
    ''' </summary>
    Public Sub New()

    End Sub

#End Region

#Region "Public Properties"
    Public Property Id As Integer
    Public Property HotelCode As String
    Public Property UniqueID As String
    Public Property MessageId As String
    Public Property Version As String
    Public Property TransactionIdentifier As String
    Public Property MessageContentCode As String
    ''' <summary>
    ''' A Date cannot hold a null, so assigning Nothing stores Date.MinValue, and an unset period
    ''' cannot be told apart from one set to MinValue.
    ''' </summary>
    Public Property Start() As Date
    Public Property Endd() As Date
    Public Property RatePlanCode As String
    Public Property InvTypeCode As String
    ''' <summary>
    ''' Each weekday is a separate String property rather than a Boolean, so any text is accepted
    ''' and nothing here checks its content; the constants spell Weds and Thur exactly as the
    ''' properties do.
    ''' </summary>
    Public Property Mon As String
    Public Property Tue As String
    Public Property Weds As String
    Public Property Thur As String
    Public Property Fri As String
    Public Property Sat As String
    Public Property Sun As String
    Public Property ArrivalDateBased As String
    Public Property MinMaxMessageType As String
    Public Property Time As String
    Public Property TimeUnit As String
    ''' <summary>
    ''' Estatus is a Double, although its FieldNames constant is text, because the constant holds
    ''' the name of the value, not the value itself.
    ''' </summary>
    Public Property Estatus As Double
#End Region


#Region "FieldNames"
    Public Class FieldNames
        ''' <summary>
        ''' Id pairs with "num_doc", while every other constant repeats its property name exactly.
        ''' </summary>
        Public Const Id As String = "num_doc"
        Public Const HotelCode As String = "HotelCode"
        Public Const UniqueID As String = "UniqueID"
        Public Const MessageId As String = "MessageId"
        Public Const Version As String = "Version"
        Public Const TransactionIdentifier As String = "TransactionIdentifier"
        Public Const MessageContentCode As String = "MessageContentCode"
        Public Const Start As String = "Start"
        Public Const Endd As String = "Endd"
        Public Const RatePlanCode As String = "RatePlanCode"
        Public Const InvTypeCode As String = "InvTypeCode"
        Public Const Mon As String = "Mon"
        Public Const Tue As String = "Tue"
        Public Const Weds As String = "Weds"
        Public Const Thur As String = "Thur"
        Public Const Fri As String = "Fri"
        Public Const Sat As String = "Sat"
        Public Const Sun As String = "Sun"
        Public Const ArrivalDateBased As String = "ArrivalDateBased"
        Public Const MinMaxMessageType As String = "MinMaxMessageType"
        Public Const Time As String = "Time"
        Public Const TimeUnit As String = "TimeUnit"
        Public Const Estatus As String = "Estatus"
    End Class
#End Region

End Class
End Namespace
