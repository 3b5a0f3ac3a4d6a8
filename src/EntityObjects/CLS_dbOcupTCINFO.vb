Namespace EntityObjects
''' <summary>
''' Holds one occupancy row for a date, with its counts kept as Double values. HotelCode tells the
''' rows of different hotels apart.
''' </summary>
Public Class CLS_dbOcupTCINFO

#Region "Public Properties"
    Public Property Id As Integer
    Public Property Fecha As Date
    Public Property Hab As String
    Public Property Gpo As String
    Public Property TotHab As Double
    Public Property Inic As Double
    Public Property Entr As Double
    Public Property Sali As Double
    Public Property Cier As Double
    Public Property Disp As Double
    Public Property Ocup As Double
    Public Property Bloq As Double
    Public Property HotelCode As String
#End Region

#Region "FieldNames"
    ''' <summary>
    ''' These are the book column names matching each property by name.
    ''' </summary>
    Public Class FieldNames
        ''' <summary>
        ''' Id maps to num_doc, the book's own record number.
        ''' </summary>
        Public Const Id As String = "num_doc"
        Public Const Fecha As String = "Fecha"
        Public Const Hab As String = "Hab"
        Public Const Gpo As String = "Gpo"
        Public Const TotHab As String = "TotHab"
        Public Const Inic As String = "Inic"
        Public Const Entr As String = "Entr"
        Public Const Sali As String = "Sali"
        Public Const Cier As String = "Cier"
        Public Const Disp As String = "Disp"
        Public Const Ocup As String = "Ocup"
        Public Const Bloq As String = "Bloq"
        Public Const HotelCode As String = "HotelCode"
    End Class
#End Region

End Class
End Namespace
