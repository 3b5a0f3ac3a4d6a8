' Reads and writes daily occupancy rows in the header table of the "dbOcup" book, whose physical
' table name is looked up through eBOOK.DataLayer.Functions.GetHeaderTableName on every call. The
' single-row reads copy the first matching row into a CLS_dbOcupTCINFO, using empty strings or
' zeros for null columns. The two list reads sum the counters per group, date and hotel over a
' whole-day date range. Insert and Update pass field/value lists to the book's helper routines,
' while MultiSave builds one T-SQL batch that replaces a hotel's rows for a date range. Every
' public method writes a prefixed message to the console and rethrows a new Exception that carries
' only that message.
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer

Public Class CLS_dbOcupTCDAL

#Region "Declaraciones"

    ''' <summary>
    ''' Book key handed to the eBOOK helpers, both for the table-name lookup and for
    ''' InsertinBook/UpdateinBook; MultiSave refers to it through the class name.
    ''' </summary>
    Public Const BookName As String = "dbOcup"
    Public Const SubSetName As String = "SubSet-dbOcup"
    Public Const HeaderTableName As String = "dbOcupENC"
    Public Const DetailTableName As String = "dbOcupDET"

    ''' <summary>
    ''' Doubles every single quote so a value can sit inside a quoted SQL literal, for example A'B
    ''' becomes A''B; Nothing becomes an empty string and nothing is trimmed. Every text value
    ''' placed between quotes in the queries below goes through here.
    ''' </summary>
    Private Shared Function SqlText(ByVal Value As String) As String
        If Value Is Nothing Then Return ""
        Return Value.Replace("'", "''")
    End Function

#End Region

#Region "Consultas"

    ''' <summary>
    ''' Obtiene un objeto CLS_dbOcupTCINFO.
    ''' </summary>
    ''' <param name="Id"> Int </param>
    ''' <returns>CLS_dbOcupTCINFO</returns>
    Public Function GetEntityObject(ByVal Id As Integer) As CLS_dbOcupTCINFO
        Try

            ' The table name is resolved from the book on each call rather than cached, so each
            ' read costs one extra lookup on the same connection string.
            Dim TableName As String = eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
            ' Id is an Integer and is formatted without quotes. Only the first returned row is
            ' read.
            Dim DtResult As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where NUM_DOC = {1}", _
                                                                                 TableName, _
                                                                                 Id), _
                                                                   CONFIG.SystemConnectionString)
            ' If no row matches, the freshly constructed object is returned instead of Nothing, so
            ' callers must check its fields to detect a miss.
            Dim Obj As New CLS_dbOcupTCINFO
            If DtResult IsNot Nothing AndAlso DtResult.Rows.Count > 0 Then

                ' IIf evaluates both of its arguments before choosing one, so the cell is always
                ' read; this works because reading a DBNull cell does not throw. The DataRow
                ' column lookup ignores case, so num_doc finds the NUM_DOC column.
                Obj.Id = IIf(IsDBNull(DtResult.Rows(0)("num_doc")), "", DtResult.Rows(0)("num_doc"))
                Obj.Fecha = IIf(IsDBNull(DtResult.Rows(0)("Fecha")), 0, DtResult.Rows(0)("Fecha"))
                Obj.Hab = IIf(IsDBNull(DtResult.Rows(0)("Hab")), "", DtResult.Rows(0)("Hab"))
                Obj.Gpo = IIf(IsDBNull(DtResult.Rows(0)("Gpo")), "", DtResult.Rows(0)("Gpo"))
                Obj.TotHab = IIf(IsDBNull(DtResult.Rows(0)("TotHab")), 0, DtResult.Rows(0)("TotHab"))
                Obj.Inic = IIf(IsDBNull(DtResult.Rows(0)("Inic")), 0, DtResult.Rows(0)("Inic"))
                Obj.Entr = IIf(IsDBNull(DtResult.Rows(0)("Entr")), 0, DtResult.Rows(0)("Entr"))
                Obj.Sali = IIf(IsDBNull(DtResult.Rows(0)("Sali")), 0, DtResult.Rows(0)("Sali"))
                Obj.Cier = IIf(IsDBNull(DtResult.Rows(0)("Cier")), 0, DtResult.Rows(0)("Cier"))
                Obj.Ocup = IIf(IsDBNull(DtResult.Rows(0)("Ocup")), 0, DtResult.Rows(0)("Ocup"))
                Obj.Disp = IIf(IsDBNull(DtResult.Rows(0)("Disp")), 0, DtResult.Rows(0)("Disp"))
                Obj.Bloq = IIf(IsDBNull(DtResult.Rows(0)("Bloq")), 0, DtResult.Rows(0)("Bloq"))
                Obj.HotelCode = IIf(IsDBNull(DtResult.Rows(0)("HotelCode")), "", DtResult.Rows(0)("HotelCode"))

            End If
            ' Assigning to the function name sets the return value; execution then leaves the Try
            ' normally.
            GetEntityObject = Obj

        Catch ex As Exception
            ' Any failure, including one from the table-name lookup, is turned into a plain
            ' Exception whose message is this prefix plus the original message, so callers cannot
            ' rely on the original exception type.
            Dim msg As String = String.Format("CLS_dbOcupTCDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Obtiene un objeto CLS_dbOcupTCINFO.
    ''' </summary>
    ''' <param name="Obj"> CLS_dbOcupTCINFO </param>
    ''' <returns>CLS_dbOcupTCINFO</returns>
    Public Function GetEntityObject(ByVal Obj As CLS_dbOcupTCINFO) As CLS_dbOcupTCINFO
        ' Finds a row by its natural key (date, Hab and HotelCode) rather than by number. The
        ' passed object only supplies that key and is not modified.
        Try

            Dim TableName As String = eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
            ' The date is written as year padded to four digits and month and day padded to two,
            ' for example month 7 becomes 07, and it is compared with '=' against that day's
            ' midnight. NUM_DOC > 0 also excludes rows whose NUM_DOC is still null, because a
            ' comparison with null is not true.
            Dim DtResult As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where NUM_DOC > 0 and fecha = '{1}-{2}-{3}' and hab = '{4}' and HotelCode = '{5}'",
                                                                                 TableName,
                                                                                 Obj.Fecha.Year.ToString("0000"),
                                                                                 Obj.Fecha.Month.ToString("00"),
                                                                                 Obj.Fecha.Day.ToString("00"),
                                                                                 SqlText(Obj.Hab),
                                                                                 SqlText(Obj.HotelCode)),
                                                                   CONFIG.SystemConnectionString)
            ' The result is a separate object; on no match, this fresh object is returned rather
            ' than the argument.
            Dim tmpObj As New CLS_dbOcupTCINFO
            If DtResult IsNot Nothing AndAlso DtResult.Rows.Count > 0 Then

                tmpObj.Id = IIf(IsDBNull(DtResult.Rows(0)("num_doc")), "", DtResult.Rows(0)("num_doc"))
                tmpObj.Fecha = IIf(IsDBNull(DtResult.Rows(0)("Fecha")), 0, DtResult.Rows(0)("Fecha"))
                tmpObj.Hab = IIf(IsDBNull(DtResult.Rows(0)("Hab")), "", DtResult.Rows(0)("Hab"))
                tmpObj.Gpo = IIf(IsDBNull(DtResult.Rows(0)("Gpo")), "", DtResult.Rows(0)("Gpo"))
                tmpObj.TotHab = IIf(IsDBNull(DtResult.Rows(0)("TotHab")), 0, DtResult.Rows(0)("TotHab"))
                tmpObj.Inic = IIf(IsDBNull(DtResult.Rows(0)("Inic")), 0, DtResult.Rows(0)("Inic"))
                tmpObj.Entr = IIf(IsDBNull(DtResult.Rows(0)("Entr")), 0, DtResult.Rows(0)("Entr"))
                tmpObj.Sali = IIf(IsDBNull(DtResult.Rows(0)("Sali")), 0, DtResult.Rows(0)("Sali"))
                tmpObj.Cier = IIf(IsDBNull(DtResult.Rows(0)("Cier")), 0, DtResult.Rows(0)("Cier"))
                tmpObj.Ocup = IIf(IsDBNull(DtResult.Rows(0)("Ocup")), 0, DtResult.Rows(0)("Ocup"))
                tmpObj.Disp = IIf(IsDBNull(DtResult.Rows(0)("Disp")), 0, DtResult.Rows(0)("Disp"))
                tmpObj.Bloq = IIf(IsDBNull(DtResult.Rows(0)("Bloq")), 0, DtResult.Rows(0)("Bloq"))
                tmpObj.HotelCode = IIf(IsDBNull(DtResult.Rows(0)("HotelCode")), "", DtResult.Rows(0)("HotelCode"))

            End If
            GetEntityObject = tmpObj

        Catch ex As Exception
            Dim msg As String = String.Format("CLS_dbOcupTCDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Returns one entry per group, date, hotel and Cier value, with the counters summed over all
    ''' Hab rows. Because Cier is part of the grouping, one date can produce two entries: open rows
    ''' with Cier 0 (disp 5, bloq 1) and closed rows with Cier 1 (disp 3, bloq 2) come back as (5,
    ''' 1) and (0, 0).
    ''' </summary>
    Public Function GetOcupacionByGpoHab(ByVal HotelCode As String, ByVal Gpo As String, ByVal Fhainicial As Date, ByVal FhaFinal As Date) As List(Of CLS_dbOcupTCINFO)

        Try

            Dim TableName As String = eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
            ' dateadd(dd, datediff(dd, 0, fecha), 0) removes the time of day, so both range ends
            ' include their whole day. Gpo is trimmed before quoting here, but
            ' GetOcupacionByCierre quotes it as given.
            Dim DtResult As DataTable = SqlHelper.ExecuteDatatable(String.Format("select Gpo, Fecha, HotelCode, cier, sum(TotHab) as tothab, sum(Inic) as inic, sum(Entr) as entr, sum(Sali) as sali, case when cier = 1 then sum(0) else sum(disp) end as disp, sum(ocup) as ocup, case when cier = 1 then sum(0) else sum(bloq) end as bloq from {0} where Gpo = '{1}' and dateadd(dd, datediff(dd, 0, fecha), 0) between '{2}-{3}-{4}' and '{5}-{6}-{7}' and HotelCode = '{8}' group by gpo,fecha,hotelcode,cier",
                                                                                 TableName,
                                                                                 SqlText(Gpo.Trim),
                                                                                 Fhainicial.Year.ToString("0000"),
                                                                                 Fhainicial.Month.ToString("00"),
                                                                                 Fhainicial.Day.ToString("00"),
                                                                                 FhaFinal.Year.ToString("0000"),
                                                                                 FhaFinal.Month.ToString("00"),
                                                                                 FhaFinal.Day.ToString("00"),
                                                                                 SqlText(HotelCode)),
                                                                   CONFIG.SystemConnectionString)

            ' An empty list, never Nothing, is returned when nothing matches.
            Dim ListaOcup As New List(Of CLS_dbOcupTCINFO)
            If DtResult IsNot Nothing AndAlso DtResult.Rows.Count > 0 Then

                For Each Dr As DataRow In DtResult.Rows
                    Dim Obj As New CLS_dbOcupTCINFO
                    ' Only grouped and summed columns are selected, so Id, Hab and Cier are not
                    ' set on these objects.
                    Obj.Fecha = IIf(IsDBNull(Dr("Fecha")), 0, Dr("Fecha"))
                    Obj.Gpo = IIf(IsDBNull(Dr("Gpo")), "", Dr("Gpo"))
                    Obj.TotHab = IIf(IsDBNull(Dr("TotHab")), 0, Dr("TotHab"))
                    Obj.Inic = IIf(IsDBNull(Dr("Inic")), 0, Dr("Inic"))
                    Obj.Entr = IIf(IsDBNull(Dr("Entr")), 0, Dr("Entr"))
                    Obj.Sali = IIf(IsDBNull(Dr("Sali")), 0, Dr("Sali"))
                    Obj.Ocup = IIf(IsDBNull(Dr("Ocup")), 0, Dr("Ocup"))
                    Obj.Disp = IIf(IsDBNull(Dr("Disp")), 0, Dr("Disp"))
                    Obj.Bloq = IIf(IsDBNull(Dr("Bloq")), 0, Dr("Bloq"))
                    Obj.HotelCode = IIf(IsDBNull(Dr("HotelCode")), "", Dr("HotelCode"))

                    ListaOcup.Add(Obj)
                Next

            End If
            GetOcupacionByGpoHab = ListaOcup

        Catch ex As Exception
            ' The message prefix is the same as the one used in GetEntityObject.
            Dim msg As String = String.Format("CLS_dbOcupTCDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Same range and group filter as GetOcupacionByGpoHab, but limited to rows with cier = 1. Here
    ''' Disp and Bloq are summed as stored instead of being forced to zero, giving one entry per
    ''' group, date and hotel.
    ''' </summary>
    Public Function GetOcupacionByCierre(ByVal HotelCode As String, ByVal Gpo As String, ByVal Fhainicial As Date, ByVal FhaFinal As Date) As List(Of CLS_dbOcupTCINFO)

        Try

            Dim TableName As String = eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
            Dim DtResult As DataTable = SqlHelper.ExecuteDatatable(String.Format("select Gpo, Fecha, HotelCode, sum(TotHab) as tothab, sum(Inic) as inic, sum(Entr) as entr, sum(Sali) as sali, sum(disp) as disp, sum(ocup) as ocup, sum(bloq) as bloq from {0} where Gpo = '{1}' and dateadd(dd, datediff(dd, 0, fecha), 0) between '{2}-{3}-{4}' and '{5}-{6}-{7}' and HotelCode = '{8}' and cier = 1 group by gpo,fecha,hotelcode",
                                                                                 TableName,
                                                                                 SqlText(Gpo),
                                                                                 Fhainicial.Year.ToString("0000"),
                                                                                 Fhainicial.Month.ToString("00"),
                                                                                 Fhainicial.Day.ToString("00"),
                                                                                 FhaFinal.Year.ToString("0000"),
                                                                                 FhaFinal.Month.ToString("00"),
                                                                                 FhaFinal.Day.ToString("00"),
                                                                                 SqlText(HotelCode)),
                                                                   CONFIG.SystemConnectionString)

            ' An empty list is returned when no closed rows fall in the range.
            Dim ListaOcup As New List(Of CLS_dbOcupTCINFO)
            If DtResult IsNot Nothing AndAlso DtResult.Rows.Count > 0 Then

                For Each Dr As DataRow In DtResult.Rows
                    Dim Obj As New CLS_dbOcupTCINFO
                    ' Id, Hab and Cier are not selected and so are not set.
                    Obj.Fecha = IIf(IsDBNull(Dr("Fecha")), 0, Dr("Fecha"))
                    Obj.Gpo = IIf(IsDBNull(Dr("Gpo")), "", Dr("Gpo"))
                    Obj.TotHab = IIf(IsDBNull(Dr("TotHab")), 0, Dr("TotHab"))
                    Obj.Inic = IIf(IsDBNull(Dr("Inic")), 0, Dr("Inic"))
                    Obj.Entr = IIf(IsDBNull(Dr("Entr")), 0, Dr("Entr"))
                    Obj.Sali = IIf(IsDBNull(Dr("Sali")), 0, Dr("Sali"))
                    Obj.Ocup = IIf(IsDBNull(Dr("Ocup")), 0, Dr("Ocup"))
                    Obj.Disp = IIf(IsDBNull(Dr("Disp")), 0, Dr("Disp"))
                    Obj.Bloq = IIf(IsDBNull(Dr("Bloq")), 0, Dr("Bloq"))
                    Obj.HotelCode = IIf(IsDBNull(Dr("HotelCode")), "", Dr("HotelCode"))

                    ListaOcup.Add(Obj)
                Next

            End If
            GetOcupacionByCierre = ListaOcup

        Catch ex As Exception
            Dim msg As String = String.Format("CLS_dbOcupTCDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

#End Region

#Region "Inserciones"

    ''' <summary>
    ''' Guarda un nuevo CLS_dbOcupTCINFO. 
    ''' En caso de una operación exitosa se devuelve un valor mayor que cero.
    ''' </summary>
    ''' <returns>Int</returns>
    Public Function Insert(ByVal EntityObject As Satelites.eRevMaxCore.EntityObjects.CLS_dbOcupTCINFO) As Integer
        ' A null argument reaches the Else branch; its exception is caught below and rethrown with
        ' the "CLS_dbOcupTCDAL.Insert: " prefix.
        Try

            If EntityObject IsNot Nothing Then
                ' num_doc is not part of the insert list, unlike in Update.
                Dim FldsAndVals As List(Of Common.DataLayer.CLS_FieldValues) = New List(Of Common.DataLayer.CLS_FieldValues)
                With EntityObject
                    ' Each field carries an explicit FieldType (Date, Varchar or Numeric), which
                    ' the eBOOK helper receives alongside the name and value.
                    FldsAndVals.Add(New Common.DataLayer.CLS_FieldValues("Fecha", .Fecha, eBOOK.DataLayer.ModEnums.FieldType.Date))
                    FldsAndVals.Add(New Common.DataLayer.CLS_FieldValues("Hab", .Hab, eBOOK.DataLayer.ModEnums.FieldType.Varchar))
                    FldsAndVals.Add(New Common.DataLayer.CLS_FieldValues("Gpo", .Gpo, eBOOK.DataLayer.ModEnums.FieldType.Varchar))
                    FldsAndVals.Add(New Common.DataLayer.CLS_FieldValues("TotHab", .TotHab, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
                    FldsAndVals.Add(New Common.DataLayer.CLS_FieldValues("Inic", .Inic, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
                    FldsAndVals.Add(New Common.DataLayer.CLS_FieldValues("Entr", .Entr, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
                    FldsAndVals.Add(New Common.DataLayer.CLS_FieldValues("Sali", .Sali, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
                    FldsAndVals.Add(New Common.DataLayer.CLS_FieldValues("Cier", .Cier, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
                    FldsAndVals.Add(New Common.DataLayer.CLS_FieldValues("Disp", .Disp, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
                    FldsAndVals.Add(New Common.DataLayer.CLS_FieldValues("Ocup", .Ocup, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
                    FldsAndVals.Add(New Common.DataLayer.CLS_FieldValues("Bloq", .Bloq, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
                    FldsAndVals.Add(New Common.DataLayer.CLS_FieldValues("HotelCode", .HotelCode, eBOOK.DataLayer.ModEnums.FieldType.Varchar))

                End With

                ' The helper's return value is passed straight back to the caller.
                Return eBOOK.DataLayer.Functions.InsertinBook(BookName, FldsAndVals, Nothing, CONFIG.SystemConnectionString)

            Else
                Throw New Exception("No recibí el parámetro de .")
            End If

        Catch ex As Exception
            Dim msg As String = String.Format("CLS_dbOcupTCDAL.Insert: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try

    End Function

#End Region

#Region "Actualizaciones"

    ''' <summary>
    ''' Actualiza un objeto CLS_dbOcupTCINFO. 
    ''' En caso de una operación exitosa se devuelve un valor mayor que cero.
    ''' </summary>
    ''' <returns>Int</returns>
    Public Function Update(ByVal EntityObject As Satelites.eRevMaxCore.EntityObjects.CLS_dbOcupTCINFO) As Integer
        ' A null argument is handled as in Insert, with the "CLS_dbOcupTCDAL.Update: " prefix.
        Try

            If EntityObject IsNot Nothing Then
                Dim FldsAndVals As List(Of Common.DataLayer.CLS_FieldValues) = New List(Of Common.DataLayer.CLS_FieldValues)
                With EntityObject
                    ' num_doc is sent both as a field and, through EntityObject.Id, as the key
                    ' argument of UpdateinBook below.
                    FldsAndVals.Add(New Common.DataLayer.CLS_FieldValues("num_doc", .Id, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
                    FldsAndVals.Add(New Common.DataLayer.CLS_FieldValues("Fecha", .Fecha, eBOOK.DataLayer.ModEnums.FieldType.Date))
                    FldsAndVals.Add(New Common.DataLayer.CLS_FieldValues("Hab", .Hab, eBOOK.DataLayer.ModEnums.FieldType.Varchar))
                    FldsAndVals.Add(New Common.DataLayer.CLS_FieldValues("Gpo", .Gpo, eBOOK.DataLayer.ModEnums.FieldType.Varchar))
                    FldsAndVals.Add(New Common.DataLayer.CLS_FieldValues("TotHab", .TotHab, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
                    FldsAndVals.Add(New Common.DataLayer.CLS_FieldValues("Inic", .Inic, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
                    FldsAndVals.Add(New Common.DataLayer.CLS_FieldValues("Entr", .Entr, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
                    FldsAndVals.Add(New Common.DataLayer.CLS_FieldValues("Sali", .Sali, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
                    FldsAndVals.Add(New Common.DataLayer.CLS_FieldValues("Cier", .Cier, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
                    FldsAndVals.Add(New Common.DataLayer.CLS_FieldValues("Disp", .Disp, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
                    FldsAndVals.Add(New Common.DataLayer.CLS_FieldValues("Ocup", .Ocup, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
                    FldsAndVals.Add(New Common.DataLayer.CLS_FieldValues("Bloq", .Bloq, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
                    FldsAndVals.Add(New Common.DataLayer.CLS_FieldValues("HotelCode", .HotelCode, eBOOK.DataLayer.ModEnums.FieldType.Varchar))

                End With

                ' The row to change is identified by EntityObject.Id; the helper's return value is
                ' passed back unchanged.
                Return eBOOK.DataLayer.Functions.UpdateinBook(BookName, FldsAndVals, Nothing, EntityObject.Id, CONFIG.SystemConnectionString)

            Else
                Throw New Exception("No recibí el parámetro de .")
            End If

        Catch ex As Exception
            Dim msg As String = String.Format("CLS_dbOcupTCDAL.Update: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

#End Region

#Region "Guardar todo"
    ''' <summary>
    ''' Replaces all rows of one hotel between fechaIni and fechafin, both days inclusive, with the
    ''' given list. It returns True when the batch runs and otherwise throws, so it never returns
    ''' False.
    ''' </summary>
    Public Function MultiSave(ocuplist As List(Of CLS_dbOcupTCINFO), fechaIni As Date, fechafin As Date, HotelCode As String) As Boolean
        Try
            ' The whole replacement is sent as one command text in one transaction, so a failing
            ' INSERT undoes the DELETE too. The DELETE must come first so the rows inserted after it
            ' are not removed again. An empty ocuplist still runs the DELETE, which clears the range
            ' for that hotel.
            Dim TableName As String = eBOOK.DataLayer.Functions.GetHeaderTableName(CLS_dbOcupTCDAL.BookName, CONFIG.SystemConnectionString)
            ' Holds the whole batch text. A list of n items produces n + 2 statements: one DELETE,
            ' n INSERTs and one UPDATE.
            Dim Insertar As String = String.Empty

            'Sentencia Delete 
            Insertar &= "SET XACT_ABORT ON BEGIN TRANSACTION DELETE FROM " & TableName & " WHERE FECHA >= '" & fechaIni.ToString("yyyy-MM-dd") & "' AND FECHA <= '" & fechafin.ToString("yyyy-MM-dd") & "' AND HotelCode = '" & SqlText(HotelCode) & "'"

            ' Each row is inserted with its own Detalle.HotelCode, while the DELETE is limited to
            ' the HotelCode argument. Fecha is written as yyyy-MM-dd, which drops any time of day,
            ' and the numeric counters are sent as quoted text produced by ToString.
            For Each Detalle In ocuplist
                Insertar &= " INSERT INTO " & TableName & " ([Hab],[Gpo],[Fecha],[TotHab],[Inic],[Entr],[Sali],[Cier],[Disp],[Ocup],[Bloq],[HotelCode]) " &
                                            "VALUES('" & SqlText(Detalle.Hab) & "','" & SqlText(Detalle.Gpo) & "','" & Detalle.Fecha.ToString("yyyy-MM-dd") & "','" & Detalle.TotHab.ToString & "','" & Detalle.Inic.ToString & "','" & Detalle.Entr.ToString & "','" & Detalle.Sali.ToString & "','" & Detalle.Cier.ToString & "','" & Detalle.Disp.ToString & "','" & Detalle.Ocup.ToString & "','" & Detalle.Bloq.ToString & "','" & SqlText(Detalle.HotelCode) & "') "
            Next

            ' Rows left with a null NUM_DOC by the INSERTs, and any other null NUM_DOC rows in the
            ' table, get NUM_DOC copied from CVE_ENC. COMMIT closes the transaction opened at the
            ' start of the batch.
            Insertar &= " UPDATE " & TableName & " SET NUM_DOC = CVE_ENC WHERE NUM_DOC IS NULL COMMIT TRANSACTION"

            ' The affected-row count from ExecuteNonQuery is not used. SET XACT_ABORT ON stays in
            ' effect for the rest of that connection's session.
            SqlHelper.ExecuteNonQuery(Insertar, CONFIG.SystemConnectionString)
            MultiSave = True

        Catch ex As Exception
            ' Errors raised anywhere in the batch, including during the rollback caused by
            ' XACT_ABORT, come back here and are rethrown with the MultiSave prefix.
            Dim msg As String = String.Format("CLS_dbOcupTCDAL.MultiSave: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function
#End Region

End Class

End Namespace
