Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.PROCNASA
Namespace BusinessLayer
    ''' <summary>
    ''' A catalog book (Clave, Descripcion), offered as a help to the fields that take its codes.
    ''' Each catalog class names its book and description.
    ''' </summary>
    Public MustInherit Class CLS_CatalogTCBAL
        ''' <summary>
        ''' Every catalog subclass uses this constant, since none declares its own version; it is
        ''' the version passed to BookStructureOf.
        ''' </summary>
        Public Const TemplateVersion As String = "1.0.0.0"
        ''' <summary>
        ''' The protected constructor sets this once from the subclass's BookName constant, for
        ''' example "CurrencyCode". Both GetBookStructure and GetHelpId read it.
        ''' </summary>
        Private ReadOnly m_BookName As String
        Private ReadOnly m_Description As String
#Region "Construtores"
        Protected Sub New(BookName As String, Description As String)
            m_BookName = BookName
            m_Description = Description
            ' OrElse short-circuits, so the connection string is read only when CONFIG exists.
            ' Once any constructor has filled CONFIG, later ones skip this block.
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

            ' This check runs after the configuration step. If the service login in My.Settings is
            ' not found, gUsuario stays as it was and the constructor just goes on.
            If [GLOBAL].gUsuario Is Nothing OrElse [GLOBAL].gUsuario.Login.Trim = "" Then
                If PROCNASA.Classes.CLS_USUARIO.ExistUsuario_(My.Settings.ServiceLogin, My.Settings.ServicePassword) Then
                    [GLOBAL].gUsuario = PROCNASA.Classes.CLS_USUARIO.GetUsuaurioByLogin_(My.Settings.ServiceLogin)
                End If
            End If
        End Sub
#End Region
#Region "Book"
        Public Function GetTemplateFieldCollection() As CLS_Template_Field_Collection
            Return BookFields("Clave", "TEXTO", "Descripcion", "TEXTO")
        End Function

        Public Function GetBookStructure(AssemblyName As String) As CLS_BookStructure
            Try
                Return BookStructureOf(AssemblyName, m_BookName, TemplateVersion, m_Description, GetTemplateFieldCollection())
            Catch ex As Exception
                ' Me.GetType.Name names the concrete subclass, so a failure in CLS_RateListTCBAL
                ' reads "CLS_RateListTCBAL.GetBookStructure: " followed by the message. The
                ' original exception is kept as InnerException.
                Throw New Exception(String.Format("{0}.GetBookStructure: {1}", Me.GetType.Name, ex.Message), ex)
            End Try
        End Function

        Public Function GetHelpId() As Integer
            Try
                Return BookHelpId(m_BookName, "Clave", "Descripcion")
            Catch ex As Exception
                Throw BookError(Me.GetType.Name & ".GetHelpId", ex)
            End Try
        End Function
#End Region
    End Class
End Namespace
