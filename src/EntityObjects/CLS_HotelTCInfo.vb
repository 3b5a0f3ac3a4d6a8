' Holds one hotel's settings as plain auto-properties, with no logic or validation. The nested
' FieldNames class pairs each property with a string constant whose text matches the property
' name, except for Id.
Namespace EntityObjects
Public Class CLS_HotelTCInfo

#Region "Constructors"

    ''' <summary>
    ''' The empty constructor leaves every String property Nothing and Id at zero until callers
    ''' assign them.
    ''' </summary>
    Public Sub New()

    End Sub

#End Region

#Region "Public Properties"
    Public Property Id As Integer
    Public Property HotelCode As String
    Public Property Descripcion As String
    Public Property UserName As String
    Public Property Password As String
    Public Property HostServer1 As String
    Public Property PortServer1 As String
    Public Property TimeOutServer1 As String
    Public Property DefaultRoom As String
    Public Property DefaultRatePlan As String
    Public Property IdProyectoFront As String
    Public Property ConnStringFront As String
#End Region


#Region "FieldNames"
    Public Class FieldNames
        ''' <summary>
        ''' Id is the only constant whose text differs from its property name, so any code keyed by
        ''' these constants must use "num_doc", not "Id", for this value.
        ''' </summary>
        Public Const Id As String = "num_doc"
        Public Const HotelCode As String = "HotelCode"
        Public Const Descripcion As String = "Descripcion"
        Public Const UserName As String = "UserName"
        Public Const Password As String = "Password"
        Public Const HostServer1 As String = "HostServer1"
        Public Const PortServer1 As String = "PortServer1"
        Public Const TimeOutServer1 As String = "TimeOutServer1"
        Public Const DefaultRoom As String = "DefaultRoom"
        Public Const DefaultRatePlan As String = "DefaultRatePlan"
        Public Const IdProyectoFront As String = "IdProyectoFront"
        Public Const ConnStringFront As String = "ConnStringFront"
    End Class
#End Region

End Class
End Namespace
