' Stands in for the platform book layer's internal books (subsets, buttons, stored procedures and their
' parameters, SQL triggers, integrators and their schedules, links and tabs).
Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
    Public Class CLS_SubsetInfo
        Public Enum eSubSetSourceType
            Book
            eBook
            CustomerRecordDef
        End Enum
        Public Property Id As Integer
        Public Property Code As String
        Public Property Title As String
        Public Property SourceId As Integer
        Public Property SourceType As eSubSetSourceType
        Public Property AllowEdit As Boolean
        Public Property AllowNew As Boolean
        Public Property AllowEditOnGrid As Boolean
        Public Property MultiSelect As Boolean
        Public Property DisplayEmailButton As Boolean
        Public Property DisplayExcelButton As Boolean
        Public Property DisplayPreviewButton As Boolean
    End Class

    Public Class CLS_ButtonInfo
        Public Enum eProgramName
            ROOM_TIPE
            Custom
        End Enum
        Public Enum eSectionProgramName
            btn_Sincronizar
            Bd
        End Enum
        Public Enum eType
            Procedure
            Process
        End Enum
        Public Property ProgramName As String
        Public Property ProgramSectionName As String
        Public Property Prompt As String
        Public Property Description As String
        Public Property MinetraOptionType As Integer
        Public Property ProcessType As eType
        Public Property OptionTypeId As Integer
        Public Property IdConfiguracion As Integer
        Public Property MinetraParameters As String
    End Class

    Public Class CLS_ProceduresDbInfo
        Public Property Id As Integer
        Public Property Name As String
        Public Property Description As String
        Public Property Code As String
        Public Property StoredProcedure As String
    End Class

    Public Class CLS_ProgramParametersInfo
        Public Property Id As Integer
        Public Property ProcedureId As Integer
        Public Property Name As String
        Public Property Description As String
        Public Property Comparator As String
        Public Property Type As String
        Public Property FieldType As String
    End Class

    Public Class CLS_TriggersSQL_Info
        Public Property Id As Integer
        Public Property Name As String
        Public Property Code As String
        Public Property Description As String
        Public Property TriggerScript As String
        Public Property BookNameTrigger As String
        Public Property IsTriggerInserted As Integer
        Public Property IsTriggerUpdated As Integer
        Public Property IsTriggerDeleted As Integer
    End Class

    Public Class CLS_IntegradorConfigInfo
        Public Property Id As Integer
        Public Property BookId As Integer
        Public Property Clave As String
        Public Property Descripcion As String
        Public Property Nombre As String
        Public Property ScheduleId As Integer
        Public Property UsarAgenda As Boolean
    End Class

    Public Class CLS_ScheduleConfigInfo
        Public Property Id As Integer
    End Class

    Public Class CLS_SubConjuntosIntegradorInfo
        Public Property IntegradorId As Integer
        Public Property SubconjuntoId As Integer
        Public Property SubconjuntoName As String
    End Class

    Public Class CLS_IntegradorPestanasInfo
        Public Enum eRelationType
            Detail
        End Enum
        Public Property BookId As Integer
        Public Property IdConfiguracion As Integer
        Public Property OrderIndex As Integer
        Public Property PageDescription As String
        Public Property PageName As String
        Public Property RelationFieldName As String
        Public Property RelationType As eRelationType
    End Class
End Namespace

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks
    Public Class CLS_SubSet
        Public Function GetSubSetConfiguration(Code As String) As EntityObjects.InternalBooks.CLS_SubsetInfo
            Throw New NotImplementedException("issue 4")
        End Function

        Public Function Save(Info As EntityObjects.InternalBooks.CLS_SubsetInfo) As Integer
            Throw New NotImplementedException("issue 4")
        End Function
    End Class

    Public Class CLS_Button
        Public Function Save(Info As EntityObjects.InternalBooks.CLS_ButtonInfo) As Integer
            Throw New NotImplementedException("issue 4")
        End Function
    End Class

    Public Class CLS_ProceduresDbBAL
        Public Function GetEntityObjects(Code As String) As EntityObjects.InternalBooks.CLS_ProceduresDbInfo
            Throw New NotImplementedException("issue 4")
        End Function

        Public Function GetEntityObjects(Id As Integer) As EntityObjects.InternalBooks.CLS_ProceduresDbInfo
            Throw New NotImplementedException("issue 4")
        End Function

        Public Function Save(Info As EntityObjects.InternalBooks.CLS_ProceduresDbInfo) As Integer
            Throw New NotImplementedException("issue 4")
        End Function

        Public Sub UpdateBaseStoredProcedure(Info As EntityObjects.InternalBooks.CLS_ProceduresDbInfo)
            Throw New NotImplementedException("issue 4")
        End Sub
    End Class

    Public Class CLS_ProgramParametersBAL
        Public Function GetEntityObjects(Name As String, ProcedureId As Integer) As EntityObjects.InternalBooks.CLS_ProgramParametersInfo
            Throw New NotImplementedException("issue 4")
        End Function

        Public Function Save(Info As EntityObjects.InternalBooks.CLS_ProgramParametersInfo) As Integer
            Throw New NotImplementedException("issue 4")
        End Function
    End Class

    Public Class CLS_TriggersSQL_BAL
        Public Function GetEntityObjectsByCode(Code As String) As EntityObjects.InternalBooks.CLS_TriggersSQL_Info
            Throw New NotImplementedException("issue 4")
        End Function

        Public Function GetEntityObjects(Id As Integer) As EntityObjects.InternalBooks.CLS_TriggersSQL_Info
            Throw New NotImplementedException("issue 4")
        End Function

        Public Function Save(Info As EntityObjects.InternalBooks.CLS_TriggersSQL_Info) As Integer
            Throw New NotImplementedException("issue 4")
        End Function

        Public Sub UpdateSQLBDD_Trigger(Info As EntityObjects.InternalBooks.CLS_TriggersSQL_Info)
            Throw New NotImplementedException("issue 4")
        End Sub
    End Class

    Public Class CLS_IntegradorConfigBAL
        Public Function GetEntityObject(Clave As String) As EntityObjects.InternalBooks.CLS_IntegradorConfigInfo
            Throw New NotImplementedException("issue 4")
        End Function

        Public Function Save(Info As EntityObjects.InternalBooks.CLS_IntegradorConfigInfo) As Integer
            Throw New NotImplementedException("issue 4")
        End Function
    End Class

    Public Class CLS_SubConjuntosIntegradorBAL
        Public Function Save(Info As EntityObjects.InternalBooks.CLS_SubConjuntosIntegradorInfo) As Integer
            Throw New NotImplementedException("issue 4")
        End Function
    End Class

    Public Class CLS_IntegradorPestanasBAL
        Public Function FindBy(Example As EntityObjects.InternalBooks.CLS_IntegradorPestanasInfo) As List(Of EntityObjects.InternalBooks.CLS_IntegradorPestanasInfo)
            Throw New NotImplementedException("issue 4")
        End Function

        Public Function Save(Info As EntityObjects.InternalBooks.CLS_IntegradorPestanasInfo) As Integer
            Throw New NotImplementedException("issue 4")
        End Function
    End Class
End Namespace

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
    Public Class Client
        Public Function GetOrCreateDefaultSchedule() As EntityObjects.InternalBooks.CLS_ScheduleConfigInfo
            Throw New NotImplementedException("issue 4")
        End Function
    End Class
End Namespace
