' Entity classes for restriction records. Each class pairs its properties with a nested FieldNames
' class of string constants that give the column name for each property. Property names and column
' names match except for Id, which maps to the num_doc column. The classes hold values only and
' have no behaviour.
Namespace EntityObjects

    ''' <summary>
    ''' Represents a RestrictionTC Information / Data.
    ''' </summary>
    Public Class CLS_RestrictionTCINFO
        ''' <summary>
        ''' Column-name constants for this entity, kept in step with the properties below; renaming
        ''' a property here does not rename its column.
        ''' </summary>
        Public Class FieldNames
            '        num_doc,valor Id,
            Public Const Id As String = "num_doc"
            Public Const HotelCode As String = "HotelCode"
            Public Const UniqueID As String = "UniqueID"
            Public Const MessageId As String = "MessageId"
            Public Const Version As String = "Version"
            Public Const TransactionIdentifier As String = "TransactionIdentifier"
            Public Const MessageContentCode As String = "MessageContentCode"
            Public Const Start As String = "Start"
            ''' <summary>
            ''' Named Endd, not End, because End is a reserved word in Visual Basic, and the column
            ''' keeps the same spelling.
            ''' </summary>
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
            Public Const Restriction As String = "Restriction"
            Public Const Status As String = "Status"
            Public Const Estatus As String = "Estatus"
            Public Const Sync As String = "Sync"
            Public Const SyncStart As String = "SyncStart"
            Public Const SyncEndd As String = "SyncEndd"
        End Class

        ''' <summary>
        ''' Gets or sets a valor row in the  database.
        ''' <remarks>
        ''' Primary key.
        ''' </remarks>
        ''' </summary>
        ''' <value>integer.</value>

        Public Property Id As Integer
        Public Property HotelCode As String
        Public Property UniqueID As String
        Public Property MessageId As String
        Public Property Version As String
        Public Property TransactionIdentifier As String
        Public Property MessageContentCode As String

        ''' <summary>
        ''' Start and Endd are non-nullable DateTime values, so an unset value reads as
        ''' DateTime.MinValue rather than Nothing.
        ''' </summary>
        Public Property Start As DateTime
        Public Property Endd As DateTime
        Public Property RatePlanCode As String
        Public Property InvTypeCode As String

        ''' <summary>
        ''' Each weekday is held as a String, and its allowed values are not checked here.
        ''' </summary>
        Public Property Mon As String
        Public Property Tue As String
        Public Property Weds As String
        Public Property Thur As String
        Public Property Fri As String
        Public Property Sat As String
        Public Property Sun As String
        Public Property Restriction As String
        ''' <summary>
        ''' Status is a String while Estatus and Sync are Doubles, so the two status-like fields
        ''' cannot be compared or copied without conversion.
        ''' </summary>
        Public Property Status As String
        Public Property Estatus As Double
        Public Property Sync As Double
        ''' <summary>
        ''' SyncStart and SyncEndd are non-nullable like Start and Endd and default to
        ''' DateTime.MinValue.
        ''' </summary>
        Public Property SyncStart As DateTime
        Public Property SyncEndd As DateTime

    End Class
End Namespace
