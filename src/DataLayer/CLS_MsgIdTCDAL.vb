Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore.EntityObjects
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
    ''' <summary>
    ''' Numbers of the messages sent to the channel manager, one header record of the "MsgId" book
    ''' each; its num_doc is the message id.
    ''' </summary>
    Public Class CLS_MsgIdTCDAL
        ''' <summary>
        ''' InsertinBook and UpdateinBook look up the book by this name, so it must match the
        ''' registered "MsgId" book.
        ''' </summary>
        Public Const BookName As String = "MsgId"
        Public Const SubSetName As String = "SubSet-MsgId"

        ''' <summary>
        ''' These are the book name plus ENC and DET, following the same naming that BookStructureOf
        ''' applies.
        ''' </summary>
        Public Const HeaderTableName As String = "MsgIdENC"
        Public Const DetailTableName As String = "MsgIdDET"

        ''' <summary>
        ''' Returns the num_doc that InsertinBook gives the new record.
        ''' </summary>
        Public Function Insert(ByVal EntityObject As CLS_MsgIdTCINFO) As Integer
            Try
                ' The Catch below also wraps this error, so the caller gets
                ' "CLS_MsgIdTCDAL.Insert: " followed by this text.
                If EntityObject Is Nothing Then Throw New Exception("No recibí el parámetro de .")
                Dim lstEncabezado As New List(Of CLS_FieldValues)
                ' Origen is the only field written. The new message number comes from the book
                ' itself, not from the entity.
                lstEncabezado.Add(New CLS_FieldValues("Origen", EntityObject.Origen))
                ' Header only: Nothing for detail rows.
                Return eBOOK.DataLayer.Functions.InsertinBook(BookName, lstEncabezado, Nothing, CONFIG.SystemConnectionString)
            Catch ex As Exception
                ' Any failure, including a database error, is printed and rethrown as a new plain
                ' Exception carrying just the prefixed message.
                Dim msgError As String = $"CLS_MsgIdTCDAL.Insert: {ex.Message}"
                Console.WriteLine(msgError)
                Throw New Exception(msgError)
            End Try
        End Function

        Public Function Update(ByVal EntityObject As CLS_MsgIdTCINFO) As Integer
            Try
                If EntityObject Is Nothing Then Throw New Exception("No recibí el parámetro de .")
                Dim lstEncabezado As New List(Of CLS_FieldValues)
                ' The record to change is identified twice, by the num_doc field and by the Id
                ' argument, so EntityObject.Id must be an existing message number.
                lstEncabezado.Add(New CLS_FieldValues("num_doc", EntityObject.Id, ModEnums.FieldType.Number))
                lstEncabezado.Add(New CLS_FieldValues("Origen", EntityObject.Origen))
                Return eBOOK.DataLayer.Functions.UpdateinBook(BookName, lstEncabezado, Nothing, EntityObject.Id, CONFIG.SystemConnectionString)
            Catch ex As Exception
                Dim msgError As String = $"CLS_MsgIdTCDAL.Update: {ex.Message}"
                Console.WriteLine(msgError)
                Throw New Exception(msgError)
            End Try
        End Function
    End Class
End Namespace
