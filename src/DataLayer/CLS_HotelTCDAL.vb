' Reads and writes hotel connection settings kept as header records of the "Hoteles" book through
' the shared eBOOK helper functions. Both lookups resolve the physical header table from the book
' name on each call, run a SELECT through SqlHelper and copy the first returned row into a new
' CLS_HotelTCInfo. When no row matches, that object keeps its default values instead of being
' Nothing. Insert and Update build a list of column and value pairs and pass it to the book
' helpers with no detail rows. On any failure every method writes the message to the console and
' throws a plain Exception whose message starts with the class and method name.
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore.EntityObjects
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA.DataAccess

Namespace DataLayer
    Public Class CLS_HotelTCDAL
        ''' <summary>
        ''' Every call into the eBOOK helpers is keyed by this book name. The header table is looked
        ''' up from it at run time with GetHeaderTableName.
        ''' </summary>
        Public Const BookName As String = "Hoteles"
        Public Const SubSetName As String = "SubSet-Hoteles"

        Public Const HeaderTableName As String = "HotelesENC"
        Public Const DetailTableName As String = "HotelesDET"

        ''' <summary>
        ''' Finds a record by its document number. Id is an Integer, so it is formatted into the SQL
        ''' as a bare number. A missing record gives an empty object rather than Nothing, so callers
        ''' have to inspect its fields to detect "not found".
        ''' </summary>
        Public Function GetEntityObject(ByVal Id As Integer) As CLS_HotelTCInfo
            Dim objEntidad As CLS_HotelTCInfo

            Try
                Dim strTableName As String = eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
                Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where NUM_DOC = {1}", strTableName, Id), CONFIG.SystemConnectionString)
                objEntidad = New CLS_HotelTCInfo
                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    ' IIf evaluates both branches before choosing, so the row value is read even
                    ' when it is DBNull. The chosen value is then converted implicitly to the
                    ' property's type. Null columns fall back to "" here, and to 0 for HotelCode
                    ' and Descripcion.
                    objEntidad.Id = IIf(IsDBNull(dt.Rows(0)("num_doc")), "", dt.Rows(0)("num_doc"))
                    objEntidad.HotelCode = IIf(IsDBNull(dt.Rows(0)("HotelCode")), 0, dt.Rows(0)("HotelCode"))
                    objEntidad.Descripcion = IIf(IsDBNull(dt.Rows(0)("Descripcion")), 0, dt.Rows(0)("Descripcion"))
                    objEntidad.UserName = IIf(IsDBNull(dt.Rows(0)("UserName")), "", dt.Rows(0)("UserName"))
                    objEntidad.Password = IIf(IsDBNull(dt.Rows(0)("Password")), "", dt.Rows(0)("Password"))
                    objEntidad.HostServer1 = IIf(IsDBNull(dt.Rows(0)("HostServer1")), "", dt.Rows(0)("HostServer1"))
                    objEntidad.PortServer1 = IIf(IsDBNull(dt.Rows(0)("PortServer1")), "", dt.Rows(0)("PortServer1"))
                    objEntidad.TimeOutServer1 = IIf(IsDBNull(dt.Rows(0)("TimeOutServer1")), "", dt.Rows(0)("TimeOutServer1"))
                    objEntidad.DefaultRoom = IIf(IsDBNull(dt.Rows(0)("DefaultRoom")), "", dt.Rows(0)("DefaultRoom"))
                    objEntidad.DefaultRatePlan = IIf(IsDBNull(dt.Rows(0)("DefaultRatePlan")), "", dt.Rows(0)("DefaultRatePlan"))
                    objEntidad.IdProyectoFront = IIf(IsDBNull(dt.Rows(0)("IdProyectoFront")), "", dt.Rows(0)("IdProyectoFront"))
                    objEntidad.ConnStringFront = IIf(IsDBNull(dt.Rows(0)("ConnStringFront")), "", dt.Rows(0)("ConnStringFront"))
                End If
                Return objEntidad
            Catch ex As Exception
                ' The new exception keeps only the prefixed message, so callers see neither the
                ' original exception type nor its stack.
                Dim msgError As String = $"CLS_HotelTCDAL.GetEntityObject: {ex.Message}"
                Console.WriteLine(msgError)
                Throw New Exception(msgError)
            End Try
        End Function

        ''' <summary>
        ''' Finds a record by the HotelCode of the given object; no other field of obj is read. The
        ''' NUM_DOC &gt; 0 condition leaves out rows whose number is zero or negative. With no ORDER
        ''' BY, if several rows share the code, the first row the database returns is used.
        ''' </summary>
        Public Function GetEntityObject(ByVal obj As CLS_HotelTCInfo) As CLS_HotelTCInfo
            Dim objEntidad As CLS_HotelTCInfo

            Try
                Dim strTableName As String = eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
                ' Single quotes in the code are doubled so the value stays inside the quoted SQL
                ' literal. For example, O'Hara is sent as 'O''Hara'.
                Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where NUM_DOC > 0 and HotelCode = '{1}'", strTableName, Replace(obj.HotelCode, "'", "''")), CONFIG.SystemConnectionString)
                objEntidad = New CLS_HotelTCInfo
                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    objEntidad.Id = IIf(IsDBNull(dt.Rows(0)("num_doc")), "", dt.Rows(0)("num_doc"))
                    objEntidad.HotelCode = IIf(IsDBNull(dt.Rows(0)("HotelCode")), 0, dt.Rows(0)("HotelCode"))
                    objEntidad.Descripcion = IIf(IsDBNull(dt.Rows(0)("Descripcion")), 0, dt.Rows(0)("Descripcion"))
                    objEntidad.UserName = IIf(IsDBNull(dt.Rows(0)("UserName")), "", dt.Rows(0)("UserName"))
                    objEntidad.Password = IIf(IsDBNull(dt.Rows(0)("Password")), "", dt.Rows(0)("Password"))
                    objEntidad.HostServer1 = IIf(IsDBNull(dt.Rows(0)("HostServer1")), "", dt.Rows(0)("HostServer1"))
                    objEntidad.PortServer1 = IIf(IsDBNull(dt.Rows(0)("PortServer1")), "", dt.Rows(0)("PortServer1"))
                    objEntidad.TimeOutServer1 = IIf(IsDBNull(dt.Rows(0)("TimeOutServer1")), "", dt.Rows(0)("TimeOutServer1"))
                    objEntidad.DefaultRoom = IIf(IsDBNull(dt.Rows(0)("DefaultRoom")), "", dt.Rows(0)("DefaultRoom"))
                    objEntidad.DefaultRatePlan = IIf(IsDBNull(dt.Rows(0)("DefaultRatePlan")), "", dt.Rows(0)("DefaultRatePlan"))
                    objEntidad.IdProyectoFront = IIf(IsDBNull(dt.Rows(0)("IdProyectoFront")), "", dt.Rows(0)("IdProyectoFront"))
                    objEntidad.ConnStringFront = IIf(IsDBNull(dt.Rows(0)("ConnStringFront")), "", dt.Rows(0)("ConnStringFront"))
                End If
                Return objEntidad
            Catch ex As Exception
                Dim msgError As String = $"CLS_HotelTCDAL.GetEntityObject: {ex.Message}"
                Console.WriteLine(msgError)
                Throw New Exception(msgError)
            End Try
        End Function

        ''' <summary>
        ''' Este Método se Crear para Insertar un Nuevo Registro de Hotel
        ''' </summary>
        Public Function Insert(ByVal EntityObject As CLS_HotelTCInfo) As Integer
            Try
                If EntityObject IsNot Nothing Then
                    Dim lstEncabezado As New List(Of CLS_FieldValues)
                    With EntityObject
                        ' Each CLS_FieldValues pairs a header column name with the entity value.
                        ' Here no field type is given, unlike num_doc in Update.
                        lstEncabezado.Add(New CLS_FieldValues("HotelCode", .HotelCode))
                        lstEncabezado.Add(New CLS_FieldValues("Descripcion", .Descripcion))
                        lstEncabezado.Add(New CLS_FieldValues("UserName", .UserName))
                        lstEncabezado.Add(New CLS_FieldValues("Password", .Password))
                        lstEncabezado.Add(New CLS_FieldValues("HostServer1", .HostServer1))
                        lstEncabezado.Add(New CLS_FieldValues("PortServer1", .PortServer1))
                        lstEncabezado.Add(New CLS_FieldValues("TimeOutServer1", .TimeOutServer1))
                        lstEncabezado.Add(New CLS_FieldValues("DefaultRoom", .DefaultRoom))
                        lstEncabezado.Add(New CLS_FieldValues("DefaultRatePlan", .DefaultRatePlan))
                        lstEncabezado.Add(New CLS_FieldValues("IdProyectoFront", .IdProyectoFront))
                        lstEncabezado.Add(New CLS_FieldValues("ConnStringFront", .ConnStringFront))
                    End With
                    Return eBOOK.DataLayer.Functions.InsertinBook(BookName, lstEncabezado, Nothing, CONFIG.SystemConnectionString)
                End If
                ' This line is reached only when EntityObject is Nothing. Because it is thrown
                ' inside the Try, the Catch wraps it, giving the message "CLS_HotelTCDAL.Insert:
                ' No recibí el parámetro de .".
                Throw New Exception("No recibí el parámetro de .")
            Catch ex As Exception
                Dim msgError As String = $"CLS_HotelTCDAL.Insert: {ex.Message}"
                Console.WriteLine(msgError)
                Throw New Exception(msgError)
            End Try
        End Function

        ''' <summary>
        ''' Este Método se Crear para Actualizar Registro de Hotel
        ''' </summary>
        Public Function Update(ByVal EntityObject As CLS_HotelTCInfo) As Integer
            ' Writes every settable column back to the record identified by EntityObject.Id. The
            ' Id also has to match an existing document number for the helper to find the row.
            Try
                If EntityObject IsNot Nothing Then
                    With EntityObject
                        Dim lstEncabezado As New List(Of CLS_FieldValues)
                        ' num_doc is the only pair marked as ModEnums.FieldType.Number. The same
                        ' Id is also passed separately to UpdateinBook as the record key.
                        lstEncabezado.Add(New CLS_FieldValues("num_doc", .Id, ModEnums.FieldType.Number))
                        lstEncabezado.Add(New CLS_FieldValues("HotelCode", .HotelCode))
                        lstEncabezado.Add(New CLS_FieldValues("Descripcion", .Descripcion))
                        lstEncabezado.Add(New CLS_FieldValues("UserName", .UserName))
                        lstEncabezado.Add(New CLS_FieldValues("Password", .Password))
                        lstEncabezado.Add(New CLS_FieldValues("HostServer1", .HostServer1))
                        lstEncabezado.Add(New CLS_FieldValues("PortServer1", .PortServer1))
                        lstEncabezado.Add(New CLS_FieldValues("TimeOutServer1", .TimeOutServer1))
                        lstEncabezado.Add(New CLS_FieldValues("DefaultRoom", .DefaultRoom))
                        lstEncabezado.Add(New CLS_FieldValues("DefaultRatePlan", .DefaultRatePlan))
                        lstEncabezado.Add(New CLS_FieldValues("IdProyectoFront", .IdProyectoFront))
                        lstEncabezado.Add(New CLS_FieldValues("ConnStringFront", .ConnStringFront))
                        ' Returning from inside the With block leaves both the block and the
                        ' function, so the throw below runs only for a Nothing argument.
                        Return eBOOK.DataLayer.Functions.UpdateinBook(BookName, lstEncabezado, Nothing, EntityObject.Id, CONFIG.SystemConnectionString)
                    End With
                End If
                ' As in Insert, the Catch below wraps this, so the caller gets the message
                ' prefixed with "CLS_HotelTCDAL.Update: ".
                Throw New Exception("No recibí el parámetro de .")
            Catch ex As Exception
                Dim msgError As String = $"CLS_HotelTCDAL.Update: {ex.Message}"
                ' Console output is the only logging shown here. The exception is always rethrown,
                ' so callers still have to handle the failure.
                Console.WriteLine(msgError)
                Throw New Exception(msgError)
            End Try
        End Function
    End Class

End Namespace
