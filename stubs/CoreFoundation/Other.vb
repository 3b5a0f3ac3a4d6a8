' Stands in for the platform's licence service (Chk_Net), the option-type enums of its Welravia and Estuder
' entity libraries, and the namespaces the module imports without using anything from them.
Namespace LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer
    Public Class CLS_LicenseServiceProxy
        Public Enum eActiveService
            BackEnd_Service
        End Enum
        Public Property ActiveService As eActiveService

        ' No licence service can be reached here, so every project request is refused.
        Public Function GetProject(IdProyectoFront As Integer) As EntityObjects.CLS_ProjectInfo
            Throw New InvalidOperationException(String.Format("The licence service refused project {0} ({1}).", IdProyectoFront, ActiveService))
        End Function
    End Class
End Namespace

Namespace LORVAVEX.MINETRA.CoreFoundation.Chk_Net.EntityObjects
    Public Class CLS_ProjectInfo
        Public Property EbookServer As String
        Public Property EbookUser As String
        Public Property EbookPassword As String
        Public Property EbookDatabase As String
    End Class
End Namespace

Namespace LORVAVEX.MINETRA.CoreFoundation.Welravia.EntityObjects
    Public Class CLS_OptionTypeInfo
        Public Enum eMinetraElement
            Proceso
        End Enum
    End Class
End Namespace

Namespace LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
    Public Class CLS_OptionTypeInfo
        Public Enum eMinetraElement
            Button
        End Enum
    End Class
End Namespace

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook
    Friend NotInheritable Class NamespacePlaceholder
    End Class
End Namespace

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.Entities
    Friend NotInheritable Class NamespacePlaceholder
    End Class
End Namespace

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.General
    Friend NotInheritable Class NamespacePlaceholder
    End Class
End Namespace

Namespace LORVAVEX.MINETRA.CoreFoundation.Common
    Friend NotInheritable Class NamespacePlaceholder
    End Class
End Namespace

Namespace MinetraLogic.v5._2._4._3.Framework.Business
    Friend NotInheritable Class NamespacePlaceholder
    End Class
End Namespace
