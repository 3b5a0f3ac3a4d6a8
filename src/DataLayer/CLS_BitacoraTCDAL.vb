Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore.EntityObjects
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
    ''' <summary>
    ''' The service's message log, one header record of the "Bitacora" book per message.
    ''' </summary>
    Public Class CLS_BitacoraTCDAL
        ''' <summary>
        ''' The "Bitacora" book name selects the book that InsertinBook and UpdateinBook write to,
        ''' so it must match the name under which that book is registered.
        ''' </summary>
        Public Const BookName As String = "Bitacora"
        Public Const SubSetName As String = "SubSet-Bitacora"

        ''' <summary>
        ''' The header and detail table names are the book name followed by ENC and DET, the same
        ''' pattern that BookStructureOf gives a module's books.
        ''' </summary>
        Public Const HeaderTableName As String = "BitacoraENC"
        Public Const DetailTableName As String = "BitacoraDET"

        ''' <summary>
        ''' Returns whatever InsertinBook returns for the new header record. Only Process and Fecha
        ''' are written; Id is left for the book layer to assign.
        ''' </summary>
        Public Function Insert(ByVal EntityObject As CLS_BitacoraINFO) As Integer
            Try
                ' This throw is caught by the Catch below, so callers see the message with the
                ' method name in front, like every other failure here.
                If EntityObject Is Nothing Then Throw New Exception("No recibí el parámetro de .")
                Dim lstEncabezado As New List(Of CLS_FieldValues)
                lstEncabezado.Add(New CLS_FieldValues("Process", EntityObject.Process))
                lstEncabezado.Add(New CLS_FieldValues("Fecha", EntityObject.Fecha))
                ' Detail rows are passed as Nothing because a log entry has only a header record.
                Return eBOOK.DataLayer.Functions.InsertinBook(BookName, lstEncabezado, Nothing, CONFIG.SystemConnectionString)
            Catch ex As Exception
                ' Every failure is written to the console and rethrown as a plain Exception that
                ' keeps only the message, so callers cannot tell the original exception type.
                Dim msgError As String = $"CLS_BitacoraTCDAL.Insert: {ex.Message}"
                Console.WriteLine(msgError)
                Throw New Exception(msgError)
            End Try
        End Function

        Public Function Update(ByVal EntityObject As CLS_BitacoraINFO) As Integer
            Try
                If EntityObject Is Nothing Then Throw New Exception("No recibí el parámetro de .")
                Dim lstEncabezado As New List(Of CLS_FieldValues)
                ' num_doc is sent as a Number field and Id is also passed as the record key, so
                ' both must hold the same existing record number.
                lstEncabezado.Add(New CLS_FieldValues("num_doc", EntityObject.Id, ModEnums.FieldType.Number))
                lstEncabezado.Add(New CLS_FieldValues("Process", EntityObject.Process))
                lstEncabezado.Add(New CLS_FieldValues("Fecha", EntityObject.Fecha))
                Return eBOOK.DataLayer.Functions.UpdateinBook(BookName, lstEncabezado, Nothing, EntityObject.Id, CONFIG.SystemConnectionString)
            Catch ex As Exception
                Dim msgError As String = $"CLS_BitacoraTCDAL.Update: {ex.Message}"
                Console.WriteLine(msgError)
                Throw New Exception(msgError)
            End Try
        End Function
    End Class
End Namespace
