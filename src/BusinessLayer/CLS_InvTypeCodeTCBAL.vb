Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore.DataLayer
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore.EntityObjects
Imports LORVAVEX.PROCNASA
Namespace BusinessLayer
    ''' <summary>
    ''' Room types of each hotel, with their front-office key (book InvTypeCode).
    ''' </summary>
    Public Class CLS_InvTypeCodeTCBAL
        ''' <summary>
        ''' The name comes from CLS_InvTypeCodeTCDAL, so both layers address one book. SubSetName is
        ''' built from it at compile time as "SubSet-" followed by that name.
        ''' </summary>
        Public Const BookName As String = CLS_InvTypeCodeTCDAL.BookName
        Public Const SubSetName As String = "SubSet-" & BookName
        Public Const TemplateVersion As String = "1.0.0.0"
#Region "Construtores"
        ''' <summary>
        ''' This DAL is initialized before the constructor body, and every lookup method below calls
        ''' it.
        ''' </summary>
        Private m_EntityObjectDAL As New CLS_InvTypeCodeTCDAL
        Public Sub New()
            ' This is the same global setup as the other classes here. It is skipped once CONFIG
            ' holds a non-blank system connection string.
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

            ' The service account from My.Settings is signed in only when no user with a login is
            ' present. A failed ExistUsuario_ check leaves gUsuario as it was.
            If [GLOBAL].gUsuario Is Nothing OrElse [GLOBAL].gUsuario.Login.Trim = "" Then
                If PROCNASA.Classes.CLS_USUARIO.ExistUsuario_(My.Settings.ServiceLogin, My.Settings.ServicePassword) Then
                    [GLOBAL].gUsuario = PROCNASA.Classes.CLS_USUARIO.GetUsuaurioByLogin_(My.Settings.ServiceLogin)
                End If
            End If
        End Sub
#End Region
#Region "Book"
        Public Function GetTemplateFieldCollection() As CLS_Template_Field_Collection
            ' Five fields. HotelCode, Clave and ClaveFront are the values the lookups below take,
            ' and Total is the only NUMERO field.
            Return BookFields("HotelCode", "TEXTO", "Clave", "TEXTO", "Descripcion", "TEXTO", "Total", "NUMERO", "ClaveFront", "TEXTO")
        End Function

        Public Function GetBookStructure(AssemblyName As String) As CLS_BookStructure
            Try
                Return BookStructureOf(AssemblyName, BookName, TemplateVersion, "Book para el registro de tipos de habitación", GetTemplateFieldCollection())
            Catch ex As Exception
                Throw New Exception(String.Format("CLS_InvTypeCodeTCBAL.GetBookStructure: {0}", ex.Message), ex)
            End Try
        End Function

        ''' <summary>
        ''' The DAL gets the hotel code and the room-type code as a pair, and its answer is
        ''' returned. DAL errors come back wrapped by BookError.
        ''' </summary>
        Public Function InvTypeCodeExists(HotelCode As String, InvTypeCode As String) As Boolean
            Try
                Return m_EntityObjectDAL.InvTypeCodeExists(HotelCode, InvTypeCode)
            Catch ex As Exception
                Throw BookError("CLS_InvTypeCodeTCBAL.InvTypeCodeExists", ex)
            End Try
        End Function

        ''' <summary>
        ''' This lookup uses Clave alone, with no hotel code, and returns whatever the DAL gives.
        ''' </summary>
        Public Function GetEntityObjectByClave(Clave As String) As CLS_InvTypeCodeTCINFO
            Try
                Return m_EntityObjectDAL.GetEntityObjectByClave(Clave)
            Catch ex As Exception
                Throw BookError("CLS_InvTypeCodeTCBAL.GetEntityObjectByClave", ex)
            End Try
        End Function

        ''' <summary>
        ''' This is the counterpart of GetEntityObjectByClave for the front-office key ClaveFront,
        ''' so a front code can be turned into this book's record.
        ''' </summary>
        Public Function GetEntityObjectByClaveFront(ClaveFront As String) As CLS_InvTypeCodeTCINFO
            Try
                Return m_EntityObjectDAL.GetEntityObjectByClaveFront(ClaveFront)
            Catch ex As Exception
                Throw BookError("CLS_InvTypeCodeTCBAL.GetEntityObjectByClaveFront", ex)
            End Try
        End Function

        ''' <summary>
        ''' Returns the DAL's list for one hotel code, wrapping any failure with BookError.
        ''' </summary>
        Public Function GetEntityObjectByHotelCode(HotelCode As String) As List(Of CLS_InvTypeCodeTCINFO)
            Try
                Return m_EntityObjectDAL.GetEntityObjectByHotelCode(HotelCode)
            Catch ex As Exception
                Throw BookError("CLS_InvTypeCodeTCBAL.GetEntityObjectByHotelCode", ex)
            End Try
        End Function

        Public Function GetHelpId() As Integer
            Try
                ' Unlike the two-field catalogs, this passes HotelCode as a fourth argument after
                ' Clave and Descripcion. All three are fields of the template.
                Return BookHelpId(BookName, "Clave", "Descripcion", "HotelCode")
            Catch ex As Exception
                Throw BookError("CLS_InvTypeCodeTCBAL.GetHelpId", ex)
            End Try
        End Function
#End Region
    End Class
End Namespace
