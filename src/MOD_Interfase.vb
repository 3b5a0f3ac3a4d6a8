' Logs progress messages either to an in-memory DataTable or through the bitacora business layer,
' and writes raw message bytes to time-stamped files. InitMessageLogTable must run before any
' table logging, because dtMENSAJES is otherwise Nothing. SetNewMensaje appends a row and records
' its index in IdRow, so SetMensaje can later rewrite that same row. ClearMessageTable empties the
' table once it grows past 2500 rows. Every logging failure is swallowed, so callers never see an
' error from these methods.
Imports System.IO
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore.EntityObjects

Public Module MOD_Interfase
    ''' <summary>
    ''' Module-level log table shared by every caller, with columns ID, Proceso and Fecha.
    ''' </summary>
    Public dtMENSAJES As DataTable

    ''' <summary>
    ''' Index of the row most recently added by SetNewMensaje, which SetMensaje overwrites.
    ''' </summary>
    Public IdRow As Integer


    Public Sub InitMessageLogTable()
        dtMENSAJES = New DataTable("Log")

        ' AutoIncrement numbers rows automatically, so SetNewMensaje never sets ID itself.
        Dim colId As New DataColumn("ID", GetType(Integer)) With {.AutoIncrement = True}
        dtMENSAJES.Columns.Add(colId)

        Dim colProceso As New DataColumn("Proceso", GetType(String))
        dtMENSAJES.Columns.Add(colProceso)

        ' Fecha holds the already formatted timestamp text rather than a DateTime value.
        Dim colFechaHora As New DataColumn("Fecha", GetType(String))
        dtMENSAJES.Columns.Add(colFechaHora)

    End Sub

    ''' <summary>
    ''' With interfase True the message is saved through CLS__BitacoraBAL, and only with False is it
    ''' added to dtMENSAJES.
    ''' </summary>
    Public Sub SetNewMensaje(Mensaje As String, Optional interfase As Boolean = True)
        Try

            If interfase = False Then
                Dim dr As DataRow
                dr = dtMENSAJES.NewRow
                dr("Proceso") = Mensaje
                dr("Fecha") = FormatDateTime(Now, DateFormat.GeneralDate)
                dtMENSAJES.Rows.Add(dr)
                ' After the third row is added Count is 3, so IdRow becomes 2.
                IdRow = dtMENSAJES.Rows.Count - 1
                dr = dtMENSAJES.Rows(IdRow)
            Else
                Dim bitacoraBAL As New CLS__BitacoraBAL
                Dim bitacoraINFO As New CLS_BitacoraINFO
                bitacoraINFO.process = Mensaje
                bitacoraINFO.fecha = FormatDateTime(Now, DateFormat.GeneralDate)
                bitacoraBAL.Save(bitacoraINFO)
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Rewrites the row at IdRow only when interfase is True, which is the opposite flag value from
    ''' the one that makes SetNewMensaje add table rows.
    ''' </summary>
    Public Sub SetMensaje(Mensaje As String, Optional interfase As Boolean = True)
        Try
            If interfase Then
                dtMENSAJES.Rows(IdRow)("Proceso") = Mensaje
                dtMENSAJES.Rows(IdRow)("Fecha") = FormatDateTime(Now, DateFormat.GeneralDate)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns True and clears the table only when it holds more than 2500 rows; with exactly 2500
    ''' nothing happens and the function returns the Boolean default, False.
    ''' </summary>
    Public Function ClearMessageTable() As Boolean

        If dtMENSAJES IsNot Nothing AndAlso dtMENSAJES.Rows.Count > 2500 Then
            dtMENSAJES.Rows.Clear()
            Return True
        End If
    End Function



    ''' <summary>
    ''' Writes the bytes to Temp/Origen_yyyyMMddHHmmss.txt. For example, Origen "X" gives "X_"
    ''' followed by 14 digits, and a second call in the same second replaces that file.
    ''' </summary>
    Function SaveXML(Origen As String, FileXml As Byte()) As Boolean

        Try
            Dim Folder As String = "Temp"
            Dim newFile As String = String.Format("{0}_{1}{2}{3}{4}{5}{6}", _
                                   {Origen, Now.Year.ToString("0000"), _
                                    Now.Month.ToString("00"), Now.Day.ToString("00"), _
                                    Now.Hour.ToString("00"), Now.Minute.ToString("00"), _
                                    Now.Second.ToString("00")})

            ' Temp is a relative path, so it is resolved against the process's current working
            ' directory.
            If Not Directory.Exists(Folder) Then
                Directory.CreateDirectory(Folder)
            End If

            Using fs As FileStream = IO.File.Create(String.Format("{0}/{1}.txt", Folder, newFile))
                fs.Write(FileXml, 0, FileXml.Length)
            End Using

            Return True
        Catch ex As Exception
            ' Any exception, such as an access error or a null FileXml, is reported only as False.
            Return False
        End Try
    End Function


End Module

''' <summary>
''' Contract for components that expose a single parameterless Process entry point.
''' </summary>
Public Interface IProcessInterfase
    Sub Process()
End Interface
