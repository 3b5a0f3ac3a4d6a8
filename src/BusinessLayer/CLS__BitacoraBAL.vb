Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore.DataLayer
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore.EntityObjects
Imports LORVAVEX.PROCNASA
Namespace BusinessLayer
    ''' <summary>
    ''' Log of the messages the service writes (book Bitacora).
    ''' </summary>
    Public Class CLS__BitacoraBAL
        ''' <summary>
        ''' CLS_BitacoraTCDAL's name differs from this class's name, so the book name comes from the
        ''' DAL, not from this class name.
        ''' </summary>
        Public Const BookName As String = CLS_BitacoraTCDAL.BookName
        Public Const SubSetName As String = "SubSet-" & BookName
        Public Const TemplateVersion As String = "1.0.0.0"
#Region "Construtores"
        ''' <summary>
        ''' The initializer creates this ahead of the constructor body, and Save writes through it.
        ''' </summary>
        Private m_EntityObjectDAL As New CLS_BitacoraTCDAL
        Public Sub New()
            ' This makes sure the process-wide CONFIG exists before any log record is saved. It is
            ' built and read only when it is missing or its system connection string is blank.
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

            ' The service user is loaded from My.Settings once ExistUsuario_ accepts it, unless a
            ' user with a login is already set.
            If [GLOBAL].gUsuario Is Nothing OrElse [GLOBAL].gUsuario.Login.Trim = "" Then
                If PROCNASA.Classes.CLS_USUARIO.ExistUsuario_(My.Settings.ServiceLogin, My.Settings.ServicePassword) Then
                    [GLOBAL].gUsuario = PROCNASA.Classes.CLS_USUARIO.GetUsuaurioByLogin_(My.Settings.ServiceLogin)
                End If
            End If
        End Sub
#End Region
#Region "Book"
        Public Function GetTemplateFieldCollection() As CLS_Template_Field_Collection
            ' Two fields; Fecha is declared TEXTO, like Process.
            Return BookFields("Process", "TEXTO", "Fecha", "TEXTO")
        End Function

        Public Function GetBookStructure(AssemblyName As String) As CLS_BookStructure
            Try
                Return BookStructureOf(AssemblyName, BookName, TemplateVersion, "Book para el registro de la bitácora", GetTemplateFieldCollection())
            Catch ex As Exception
                ' The error message names CLS__BitacoraBAL with its double underscore, so it
                ' matches the class name.
                Throw New Exception(String.Format("CLS__BitacoraBAL.GetBookStructure: {0}", ex.Message), ex)
            End Try
        End Function

        ''' <summary>
        ''' Id 0 inserts and returns the new number; any other Id updates that record and returns it.
        ''' </summary>
        Public Function Save(EntityObject As CLS_BitacoraINFO) As Integer
            Try
                ' A Nothing argument is thrown inside the Try, so it reaches the caller wrapped by
                ' BookError, like an Insert or Update failure.
                If EntityObject Is Nothing Then Throw New Exception("No recibí el parámetro correcto para guardar los datos.")
                If EntityObject.Id = 0 Then Return m_EntityObjectDAL.Insert(EntityObject)
                m_EntityObjectDAL.Update(EntityObject)
                Return EntityObject.Id
            Catch ex As Exception
                Throw BookError("CLS__BitacoraBAL.Save", ex)
            End Try
        End Function
#End Region
    End Class
End Namespace
