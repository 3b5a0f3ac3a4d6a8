' Stands in for the platform's back-end API client (BackEndCore.CLS_BackEndMinetra): login, reports,
' books and book rows, each row a case-insensitive Hashtable.
Imports System.Threading.Tasks

Namespace BackEndCore
    Public Class CLS_BackEndMinetra
        Public Property Uri As String
        Public Property Token As String

        Public Function LoginAsync(IdProject As Integer, User As String, Password As String) As Task(Of Boolean)
            Throw New NotImplementedException("issue 7")
        End Function

        Public Function GetReportsAsync(Filter As String) As Task(Of List(Of Hashtable))
            Throw New NotImplementedException("issue 7")
        End Function

        Public Function GetBooksAsync(Filter As String) As Task(Of List(Of Hashtable))
            Throw New NotImplementedException("issue 7")
        End Function

        Public Function ExecReportAsync(IdReport As Integer, Parameters As List(Of Hashtable), Flag As Boolean) As Task(Of List(Of Hashtable))
            Throw New NotImplementedException("issue 7")
        End Function

        Public Function GetBookRowsAsync(IdBook As Integer, Filter As String, Extra As String) As Task(Of List(Of Hashtable))
            Throw New NotImplementedException("issue 7")
        End Function

        Public Function UpdateRowAsync(IdBook As Integer, Id As Integer, Row As List(Of Hashtable), Fields As List(Of Hashtable)) As Task(Of Boolean)
            Throw New NotImplementedException("issue 7")
        End Function

        Public Function CreateRowAsync(IdBook As Integer, Row As List(Of Hashtable), Fields As List(Of Hashtable)) As Task(Of Integer)
            Throw New NotImplementedException("issue 7")
        End Function
    End Class
End Namespace
