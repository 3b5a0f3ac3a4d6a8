Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore.DataLayer
Namespace BusinessLayer
    ''' <summary>
    ''' Structure of the ProfilesF4 book (F4 number of each profile) that CLS_ProfilesF4TCDAL reads.
    ''' </summary>
    Public Class CLS_ProfilesF4TCBAL
        ''' <summary>
        ''' The class has no constructor and no DAL field, so creating it leaves [GLOBAL].CONFIG and
        ''' gUsuario untouched; it only describes the book.
        ''' </summary>
        Public Const BookName As String = CLS_ProfilesF4TCDAL.BookName
        Public Const SubSetName As String = "SubSet-" & BookName
        Public Const TemplateVersion As String = "1.0.0.0"
#Region "Book"
        ''' <summary>
        ''' Three TEXTO fields: UniqueID and Type, as in the Profiles book, plus the F4 value.
        ''' </summary>
        Public Function GetTemplateFieldCollection() As CLS_Template_Field_Collection
            Return BookFields("UniqueID", "TEXTO", "Type", "TEXTO", "F4", "TEXTO")
        End Function

        ''' <summary>
        ''' Any failure is wrapped with this class and method name, keeping the original as
        ''' InnerException.
        ''' </summary>
        Public Function GetBookStructure(AssemblyName As String) As CLS_BookStructure
            Try
                Return BookStructureOf(AssemblyName, BookName, TemplateVersion, "Book para el registro de perfiles F4", GetTemplateFieldCollection())
            Catch ex As Exception
                Throw New Exception(String.Format("CLS_ProfilesF4TCBAL.GetBookStructure: {0}", ex.Message), ex)
            End Try
        End Function
#End Region
    End Class
End Namespace
