Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.PROCNASA
Namespace BusinessLayer
    ''' <summary>
    ''' Catalog book RatePlanCategory (Clave, Descripcion), offered as a help to the fields that take its codes.
    ''' </summary>
    Public Class CLS_RatePlanCategoryTCBAL
        Public Const BookName As String = "RatePlanCategory"
        Public Const SubSetName As String = "SubSet-" & BookName
        Public Const TemplateVersion As String = "1.0.0.0"
#Region "Construtores"
        Public Sub New()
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

            If [GLOBAL].gUsuario Is Nothing OrElse [GLOBAL].gUsuario.Login.Trim = "" Then
                If PROCNASA.Classes.CLS_USUARIO.ExistUsuario_("LORVAVEX", "XXXX") Then
                    [GLOBAL].gUsuario = PROCNASA.Classes.CLS_USUARIO.GetUsuaurioByLogin_("LORVAVEX")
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
                Return BookStructureOf(AssemblyName, BookName, TemplateVersion, "Book para el registro de categorías de Rate Plan", GetTemplateFieldCollection())
            Catch ex As Exception
                Throw New Exception(String.Format("CLS_RatePlanCategoryTCBAL.GetBookStructure: {0}", ex.Message), ex)
            End Try
        End Function

        Public Function GetHelpId() As Integer
            Try
                Return BookHelpId(BookName, "Clave", "Descripcion")
            Catch ex As Exception
                Throw BookError("CLS_RatePlanCategoryTCBAL.GetHelpId", ex)
            End Try
        End Function
#End Region
    End Class
End Namespace
