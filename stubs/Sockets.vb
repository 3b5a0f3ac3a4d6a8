' Stands in for the platform's socket client (LORVAVEX.PROCNASA.BusinessLayer.CLS_Sockets) that sends a message to the PMS.
Namespace LORVAVEX.PROCNASA.BusinessLayer
    Public Class CLS_Sockets
        Public Shared Function SimpleMessage(Host As String, Port As Integer, TimeOut As Integer, Message As String) As String
            Throw New NotImplementedException("issue 5")
        End Function

        Public Shared Function MultipleMessage(Host As String, Port As Integer, TimeOut As Integer, Message As String) As String
            Throw New NotImplementedException("issue 5")
        End Function
    End Class
End Namespace
