Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore.DataLayer
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore.EntityObjects
Imports LORVAVEX.PROCNASA
Namespace BusinessLayer
    ''' <summary>
    ''' Amounts for additional guests of each rate (book RateAdic).
    ''' </summary>
    Public Class CLS_RateAdicTCBAL
        ''' <summary>
        ''' The name follows CLS_RateAdicTCDAL.BookName, keeping this layer and the DAL on one book.
        ''' </summary>
        Public Const BookName As String = CLS_RateAdicTCDAL.BookName
        Public Const SubSetName As String = "SubSet-" & BookName
        Public Const TemplateVersion As String = "1.0.0.0"
#Region "Construtores"
        ''' <summary>
        ''' This DAL is initialized before the constructor body, and GetRateAdicionales reads
        ''' through it.
        ''' </summary>
        Private m_EntityObjectDAL As New CLS_RateAdicTCDAL
        Public Sub New()
            ' The shared CONFIG is created and read only when it is missing or its system
            ' connection string is blank. The connection strings are then copied and the system
            ' key is set.
            If [GLOBAL].CONFIG Is Nothing OrElse [GLOBAL].CONFIG.SystemConnectionString.Trim = "" Then
                [GLOBAL].CONFIG = New PROCNASA.BusinessLayer.CLS_Config99("Lorvavex")
                With [GLOBAL].CONFIG
                    .Read()
                    .CONN_STRING_SIST = .EstuderConnectionString
                    .CONN_STRING_PASS = .PassConnectionString
                    .CONN_STRING_BOOK = .SystemConnectionString
                    .CLAVE_SISTEMA = "Interfase_eRevMax"
                End With
            End If

            ' The service user lookup is skipped when a user with a login is already set. It is
            ' also left undone when ExistUsuario_ rejects the My.Settings credentials.
            If [GLOBAL].gUsuario Is Nothing OrElse [GLOBAL].gUsuario.Login.Trim = "" Then
                If PROCNASA.Classes.CLS_USUARIO.ExistUsuario_(My.Settings.ServiceLogin, My.Settings.ServicePassword) Then
                    [GLOBAL].gUsuario = PROCNASA.Classes.CLS_USUARIO.GetUsuaurioByLogin_(My.Settings.ServiceLogin)
                End If
            End If
        End Sub
#End Region
#Region "Book"
        Public Function GetTemplateFieldCollection() As CLS_Template_Field_Collection
            ' RateId is the only NUMERO field, matching the Integer that GetRateAdicionales takes.
            ' Amount and AgeQualifyingCode are stored as TEXTO.
            Return BookFields("RateId", "NUMERO", "Amount", "TEXTO", "AgeQualifyingCode", "TEXTO")
        End Function

        Public Function GetBookStructure(AssemblyName As String) As CLS_BookStructure
            Try
                Return BookStructureOf(AssemblyName, BookName, TemplateVersion, "Book para el registro de tarifas adicionales", GetTemplateFieldCollection())
            Catch ex As Exception
                Throw New Exception(String.Format("CLS_RateAdicTCBAL.GetBookStructure: {0}", ex.Message), ex)
            End Try
        End Function

        ''' <summary>
        ''' Returns the DAL's list of additional-guest amounts for one rate id. Any failure is
        ''' rethrown via BookError with this class and method name.
        ''' </summary>
        Public Function GetRateAdicionales(RateId As Integer) As List(Of CLS_RateAdicTCINFO)
            Try
                Return m_EntityObjectDAL.GetRateAdicionales(RateId)
            Catch ex As Exception
                Throw BookError("CLS_RateAdicTCBAL.GetRateAdicionales", ex)
            End Try
        End Function
#End Region
    End Class
End Namespace
