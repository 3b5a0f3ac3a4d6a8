' Carries one inventory record as auto-properties with no behavior, plus a FieldNames class that
' gives a string constant for each of the twelve properties. Start, Endd and Count4 are kept as
' text, so no date or number parsing happens here.
Namespace EntityObjects
Public Class CLS_InventarioTCINFO

#Region "Constructors"

    Public Sub New()

    End Sub

#End Region

#Region "Public Properties"
    Public Property Id As Integer
    Public Property HotelCode As String
    Public Property UniqueID As String
    Public Property MessageId As String
    Public Property Version As String
    Public Property Target As String
    Public Property Start As String
    Public Property Endd As String
    Public Property InvTypeCode As String
    Public Property Count4 As String
    ''' <summary>
    ''' Estatus and MultiId are Double, so on a new instance they default to 0 rather than Nothing.
    ''' </summary>
    Public Property Estatus As Double
    Public Property MultiId As Double

#End Region


#Region "FieldNames"
    Public Class FieldNames
        ''' <summary>
        ''' As in the other entities here, Id maps to "num_doc" and every other constant repeats its
        ''' property name.
        ''' </summary>
        Public Const Id As String = "num_doc"
        Public Const HotelCode As String = "HotelCode"
        Public Const UniqueID As String = "UniqueID"
        Public Const MessageId As String = "MessageId"
        Public Const Version As String = "Version"
        Public Const Target As String = "Target"
        Public Const Start As String = "Start"
        Public Const Endd As String = "Endd"
        Public Const InvTypeCode As String = "InvTypeCode"
        Public Const Count4 As String = "Count4"
        Public Const Estatus As String = "Estatus"
        Public Const MultiId As String = "MultiId"
    End Class
#End Region

End Class
End Namespace
