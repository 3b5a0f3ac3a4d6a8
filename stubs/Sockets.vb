' Stands in for the platform's socket client (LORVAVEX.PROCNASA.BusinessLayer.CLS_Sockets) that sends a message to the PMS.
' A plain TCP client: the text goes out and comes back as Latin-1; TimeOut is in seconds (0 or less waits without limit).
Imports System.Net.Sockets
Imports System.Text

Namespace LORVAVEX.PROCNASA.BusinessLayer
    Public Class CLS_Sockets
        Private Shared ReadOnly Wire As Encoding = Encoding.GetEncoding(28591)

        ''' <summary>Sends Message and returns the reply up to its first Chr(20), or all that comes before the PMS closes.</summary>
        Public Shared Function SimpleMessage(Host As String, Port As Integer, TimeOut As Integer, Message As String) As String
            Return Exchange(Host, Port, TimeOut, Message, True)
        End Function

        ''' <summary>Sends Message and returns all the PMS sends until it closes the connection.</summary>
        Public Shared Function MultipleMessage(Host As String, Port As Integer, TimeOut As Integer, Message As String) As String
            Return Exchange(Host, Port, TimeOut, Message, False)
        End Function

        Private Shared Function Exchange(Host As String, Port As Integer, TimeOut As Integer, Message As String, FirstReply As Boolean) As String
            Dim limit As Integer = If(TimeOut > 0, TimeOut * 1000, Threading.Timeout.Infinite)
            Using client As New TcpClient
                Dim connecting = client.ConnectAsync(Host, Port)
                Try
                    If Not connecting.Wait(limit) Then Throw New TimeoutException(String.Format("No connection to {0}:{1} within {2} s", Host, Port, TimeOut))
                Catch ex As AggregateException
                    Throw ex.InnerException
                End Try
                Dim stream = client.GetStream()
                stream.ReadTimeout = limit
                stream.WriteTimeout = limit
                Dim bytes = Wire.GetBytes(Message)
                stream.Write(bytes, 0, bytes.Length)
                Dim reply As New StringBuilder
                Dim buffer(4095) As Byte
                Do
                    Dim n = stream.Read(buffer, 0, buffer.Length)
                    If n = 0 Then Exit Do
                    reply.Append(Wire.GetString(buffer, 0, n))
                Loop Until FirstReply AndAlso reply.ToString.Contains(Chr(20))
                Return reply.ToString
            End Using
        End Function
    End Class
End Namespace
