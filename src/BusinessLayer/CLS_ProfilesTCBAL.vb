Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore.DataLayer
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore.EntityObjects
Imports LORVAVEX.PROCNASA
Namespace BusinessLayer
    ''' <summary>
    ''' Guest and company profiles of the reservations (book Profiles).
    ''' </summary>
    Public Class CLS_ProfilesTCBAL
        ''' <summary>
        ''' The name is taken from CLS_ProfilesTCDAL, so the structure and the reads below use the
        ''' same book.
        ''' </summary>
        Public Const BookName As String = CLS_ProfilesTCDAL.BookName
        Public Const SubSetName As String = "SubSet-" & BookName
        Public Const TemplateVersion As String = "1.0.0.0"
#Region "Construtores"
        ''' <summary>
        ''' The initializer constructs this before the constructor body checks the global
        ''' configuration.
        ''' </summary>
        Private m_EntityObjectDAL As New CLS_ProfilesTCDAL
        Public Sub New()
            ' This is the shared global setup. If any earlier constructor in this layer has filled
            ' CONFIG, this block does nothing.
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

            ' The service user named in My.Settings is loaded only after ExistUsuario_ confirms
            ' the login and password. Otherwise gUsuario is left as found.
            If [GLOBAL].gUsuario Is Nothing OrElse [GLOBAL].gUsuario.Login.Trim = "" Then
                If PROCNASA.Classes.CLS_USUARIO.ExistUsuario_(My.Settings.ServiceLogin, My.Settings.ServicePassword) Then
                    [GLOBAL].gUsuario = PROCNASA.Classes.CLS_USUARIO.GetUsuaurioByLogin_(My.Settings.ServiceLogin)
                End If
            End If
        End Sub
#End Region
#Region "Book"
        Public Function GetTemplateFieldCollection() As CLS_Template_Field_Collection
            ' Fourteen TEXTO fields. ResId is the same field name the Enhancements book uses and
            ' the key both lookups below take, and UniqueID and Type are shared with the
            ' ProfilesF4 book.
            Return BookFields("ResId", "TEXTO", "UniqueID", "TEXTO", "Type", "TEXTO", "ID_Context", "TEXTO", "ProfileType", "TEXTO", "CompanyName", "TEXTO", "AddressLine", "TEXTO", "CityName", "TEXTO", "PostalCode", "TEXTO", "StateProv", "TEXTO", "CountryName", "TEXTO", "TelephoneInfo", "TEXTO", "TelephoneInfo2", "TEXTO", "Email", "TEXTO")
        End Function

        Public Function GetBookStructure(AssemblyName As String) As CLS_BookStructure
            Try
                Return BookStructureOf(AssemblyName, BookName, TemplateVersion, "Book para el registro de perfiles", GetTemplateFieldCollection())
            Catch ex As Exception
                Throw New Exception(String.Format("CLS_ProfilesTCBAL.GetBookStructure: {0}", ex.Message), ex)
            End Try
        End Function

        ''' <summary>
        ''' Returns the DAL's list of profiles for the reservation id. Failures are wrapped by
        ''' BookError.
        ''' </summary>
        Public Function GetProfiles(ResId As String) As List(Of CLS_ProfilesTCINFO)
            Try
                Return m_EntityObjectDAL.GetProfiles(ResId)
            Catch ex As Exception
                Throw BookError("CLS_ProfilesTCBAL.GetProfiles", ex)
            End Try
        End Function

        ''' <summary>
        ''' The input is the same ResId as GetProfiles, but the result is a single
        ''' CLS_ProfilesTCINFO. Which record that is, and what comes back when none matches, is up
        ''' to the DAL.
        ''' </summary>
        Public Function GetProfile(ResId As String) As CLS_ProfilesTCINFO
            Try
                Return m_EntityObjectDAL.GetProfile(ResId)
            Catch ex As Exception
                Throw BookError("CLS_ProfilesTCBAL.GetProfile", ex)
            End Try
        End Function
#End Region
    End Class
End Namespace
