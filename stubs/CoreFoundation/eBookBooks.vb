' Stands in for the platform's eBook books: book registry, templates and their fields, helps. All are kept
' in the EB_* tables of the system database; Register also creates each book's header table <Book>ENC.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
    Public Class CLS_Template_Fields
        Friend Id As Integer
        Public BaseField, Coord_X, Width, Length, HelpId, TemplateId As Integer
        Public Coord_Y, TabIndex As Double
        Public Description, FieldName, FieldType, DefaultValue, SectionType, Letter As String
        Public isMandatory, Hide, Read_Only, ActualizaChecka, Unique As Boolean

        ''' <summary>The stored fields matching the example's non-empty FieldName, SectionType and TemplateId.</summary>
        Public Shared Function FindBy(example As CLS_Template_Fields) As CLS_Template_Field_Collection
            Dim sql = "SELECT * FROM EB_TEMPLATE_FIELDS WHERE 1 = 1", values As New List(Of Object)
            Dim add = Sub(column As String, v As Object)
                          sql &= $" AND {column} = @p{values.Count}"
                          values.Add(v)
                      End Sub
            If Not String.IsNullOrEmpty(example.FieldName) Then add("FIELD_NAME", example.FieldName)
            If Not String.IsNullOrEmpty(example.SectionType) Then add("SECTION_TYPE", example.SectionType)
            If example.TemplateId > 0 Then add("TEMPLATE_ID", example.TemplateId)
            Dim col As New CLS_Template_Field_Collection
            For Each r As DataRow In SqlHelper.Query(sql & " ORDER BY ID", BookStore.Cs, values.ToArray).Rows
                col.Add(New CLS_Template_Fields With {.Id = r!ID, .TemplateId = r!TEMPLATE_ID, .FieldName = r!FIELD_NAME, .Description = r!DESCRIPTION.ToString, .FieldType = r!FIELD_TYPE.ToString,
                        .SectionType = r!SECTION_TYPE.ToString, .Length = If(IsDBNull(r!LENGTH), 0, r!LENGTH), .DefaultValue = r!DEFAULT_VALUE.ToString, .HelpId = If(IsDBNull(r!HELP_ID), 0, r!HELP_ID)})
            Next
            Return col
        End Function

        ''' <summary>Stores the field: inserts it when Id is 0, otherwise updates it.</summary>
        Public Sub Save()
            Dim values = {TemplateId, FieldName, Description, FieldType, SectionType, Length, DefaultValue, HelpId, Id}
            If Id = 0 Then
                Id = SqlHelper.Query("INSERT INTO EB_TEMPLATE_FIELDS (TEMPLATE_ID, FIELD_NAME, DESCRIPTION, FIELD_TYPE, SECTION_TYPE, LENGTH, DEFAULT_VALUE, HELP_ID) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7); SELECT last_insert_rowid()", BookStore.Cs, values).Rows(0)(0)
            Else
                SqlHelper.Execute("UPDATE EB_TEMPLATE_FIELDS SET TEMPLATE_ID = @p0, FIELD_NAME = @p1, DESCRIPTION = @p2, FIELD_TYPE = @p3, SECTION_TYPE = @p4, LENGTH = @p5, DEFAULT_VALUE = @p6, HELP_ID = @p7 WHERE ID = @p8", BookStore.Cs, values)
            End If
        End Sub
    End Class

    Public Class CLS_Template_Field_Collection
        Inherits List(Of CLS_Template_Fields)
    End Class

    Public Class CLS_Template
        Public Description, Version As String
        Public Fields As CLS_Template_Field_Collection
    End Class

    Public Class CLS_BookStructure
        Friend ReadOnly AssemblyName, Description As String
        Friend ReadOnly BookInfo As CLS_BookInfo
        Friend ReadOnly Template As CLS_Template

        Public Sub New(AssemblyName As String, BookInfo As CLS_BookInfo, Description As String, Template As CLS_Template)
            Me.AssemblyName = AssemblyName : Me.BookInfo = BookInfo : Me.Description = Description : Me.Template = Template
        End Sub
    End Class

    Public Class CLS_Book
        ''' <summary>Registers the book (the host's install): stores it, its template and fields, and creates or widens
        ''' its header table with CVE_ENC, NUM_DOC and a column per field. A second call adds only new fields.</summary>
        Public Shared Function Register(bookStructure As CLS_BookStructure) As Integer
            Dim cs = BookStore.Cs, info = bookStructure.BookInfo, tpl = If(bookStructure.Template, New CLS_Template)
            Dim known = New CLS_Book().GetBook(info.Name)
            If known Is Nothing Then
                Dim templateId As Integer = SqlHelper.Query("INSERT INTO EB_TEMPLATES (DESCRIPTION, VERSION) VALUES (@p0, @p1); SELECT last_insert_rowid()", cs, tpl.Description, tpl.Version).Rows(0)(0)
                SqlHelper.Execute("INSERT INTO EB_BOOKS (NAME, DESCRIPTION, HEADER_TABLE, DETAIL_TABLE, TEMPLATE_ID, MODULE_NAME) VALUES (@p0, @p1, @p2, @p3, @p4, @p5)", cs,
                                  info.Name, If(info.Description, bookStructure.Description), If(String.IsNullOrEmpty(info.HeaderTableName), info.Name & "ENC", info.HeaderTableName),
                                  info.DetailTableName, templateId, If(info.IsForModule, If(info.ModuleName, bookStructure.AssemblyName), Nothing))
                known = New CLS_Book().GetBook(info.Name)
            End If
            info.Id = known.Id : info.TemplateId = known.TemplateId
            Dim table = known.HeaderTableName
            SqlHelper.Execute($"CREATE TABLE IF NOT EXISTS [{table}] (CVE_ENC INTEGER PRIMARY KEY AUTOINCREMENT, NUM_DOC INTEGER)", cs)
            Dim columns = SqlHelper.Query($"PRAGMA table_info([{table}])", cs).Rows.Cast(Of DataRow).Select(Function(r) r!name.ToString.ToUpperInvariant).ToList
            Dim stored = CLS_Template_Fields.FindBy(New CLS_Template_Fields With {.TemplateId = known.TemplateId})
            For Each f In If(tpl.Fields, New CLS_Template_Field_Collection).Where(Function(x) Not String.IsNullOrWhiteSpace(x.FieldName))
                If Not stored.Any(Function(s) s.FieldName.Equals(f.FieldName, StringComparison.OrdinalIgnoreCase)) Then
                    f.Id = 0 : f.TemplateId = known.TemplateId : f.Save()
                End If
                If columns.Contains(f.FieldName.ToUpperInvariant) Then Continue For
                SqlHelper.Execute($"ALTER TABLE [{table}] ADD COLUMN [{f.FieldName}] {ColumnType(f.FieldType)}", cs)
                columns.Add(f.FieldName.ToUpperInvariant)
            Next
            Return known.Id
        End Function

        Private Shared Function ColumnType(fieldType As String) As String
            Select Case If(fieldType, "").Trim.ToUpperInvariant
                Case "NUMERO" : Return "NUMERIC"
                Case "SINO" : Return "BOOLEAN"
                Case Else : Return "TEXT" ' TEXTO, CLAVE, FECHA (ISO date text)
            End Select
        End Function

        ''' <summary>The registered book's id; 0 when unknown.</summary>
        Public Function GetId(BookName As String) As Integer
            Dim b = GetBook(BookName)
            Return If(b Is Nothing, 0, b.Id)
        End Function

        ''' <summary>The registered book; Nothing when unknown.</summary>
        Public Function GetBook(BookName As String) As CLS_BookInfo
            Dim dt = SqlHelper.Query("SELECT * FROM EB_BOOKS WHERE NAME = @p0", BookStore.Cs, BookName)
            If dt.Rows.Count = 0 Then Return Nothing
            Dim r = dt.Rows(0)
            Return New CLS_BookInfo With {.Id = r!ID, .Name = r!NAME, .Description = r!DESCRIPTION.ToString, .HeaderTableName = r!HEADER_TABLE, .DetailTableName = r!DETAIL_TABLE.ToString,
                                          .TemplateId = r!TEMPLATE_ID, .ModuleName = r!MODULE_NAME.ToString, .IsForModule = Not IsDBNull(r!MODULE_NAME)}
        End Function
    End Class

    Public Class CLS_HELP
        ''' <summary>The stored helps with the info's Description.</summary>
        Public Function FindBy(info As CLS_TabEstInfo) As List(Of CLS_TabEstInfo)
            Return SqlHelper.Query("SELECT * FROM EB_HELPS WHERE DESCRIPTION = @p0 ORDER BY ID", BookStore.Cs, info.Description).Rows.Cast(Of DataRow).Select(
                Function(r) New CLS_TabEstInfo With {.Id = r!ID, .Description = r!DESCRIPTION.ToString, .Code = r!CODE.ToString, .TableName = r!TABLE_NAME.ToString,
                    .Field1 = r!FIELD1.ToString, .Field2 = r!FIELD2.ToString, .Field3 = r!FIELD3.ToString, .Header1 = r!HEADER1.ToString, .Header2 = r!HEADER2.ToString,
                    .Header3 = r!HEADER3.ToString, .Status = If(IsDBNull(r!STATUS), 0, r!STATUS)}).ToList
        End Function

        ''' <summary>Stores the help (insert when Id is 0, update otherwise) and returns its id.</summary>
        Public Function Save(info As CLS_TabEstInfo) As Integer
            With info
                Dim values = {.Description, .Code, .TableName, .Field1, .Field2, .Field3, .Header1, .Header2, .Header3, CInt(.Status), .Id}
                If .Id = 0 Then
                    .Id = SqlHelper.Query("INSERT INTO EB_HELPS (DESCRIPTION, CODE, TABLE_NAME, FIELD1, FIELD2, FIELD3, HEADER1, HEADER2, HEADER3, STATUS) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9); SELECT last_insert_rowid()", BookStore.Cs, values).Rows(0)(0)
                Else
                    SqlHelper.Execute("UPDATE EB_HELPS SET DESCRIPTION = @p0, CODE = @p1, TABLE_NAME = @p2, FIELD1 = @p3, FIELD2 = @p4, FIELD3 = @p5, HEADER1 = @p6, HEADER2 = @p7, HEADER3 = @p8, STATUS = @p9 WHERE ID = @p10", BookStore.Cs, values)
                End If
                Return .Id
            End With
        End Function
    End Class
End Namespace

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
    Public Class CLS_BookInfo
        Public Id, TemplateId As Integer
        Public Name, Description, HeaderTableName, DetailTableName, ModuleName As String
        Public IsForModule As Boolean
    End Class

    Public Class CLS_TabEstInfo
        Public Enum eStatus
            Enabled
        End Enum
        Public Id As Integer
        Public Description, Code, TableName, Field1, Field2, Field3, Header1, Header2, Header3 As String
        Public Status As eStatus
    End Class
End Namespace
