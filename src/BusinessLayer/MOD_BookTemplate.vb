Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace BusinessLayer
    ''' <summary>
    ''' Template, structure and help of the module's simple books, laid out as the larger BAL
    ''' classes write theirs field by field.
    ''' </summary>
    Friend Module MOD_BookTemplate
        ''' <summary>
        ''' Fields from (name, type) pairs, 20 apart from Y 25 and tab index 5 by 5; the first is the
        ''' base field and the numeric ones get length 50 and the letters A, B, ...
        ''' </summary>
        Friend Function BookFields(ParamArray NameType() As String) As CLS_Template_Field_Collection
            Dim ft As New CLS_Template_Field_Collection
            Dim Letter As Integer = 0
            For k As Integer = 0 To NameType.Length \ 2 - 1
                Dim f As New CLS_Template_Fields()
                If k = 0 Then f.BaseField = 1
                f.Coord_X = 5
                f.Coord_Y = 25 + 20 * k
                f.Description = NameType(2 * k)
                f.FieldName = NameType(2 * k)
                f.FieldType = NameType(2 * k + 1)
                f.isMandatory = False
                f.TabIndex = 5 + 5 * k
                f.Width = 112
                f.Hide = False
                f.Length = 500
                f.Read_Only = False
                f.DefaultValue = ""
                f.SectionType = "E"c
                f.ActualizaChecka = True
                If f.FieldType = "NUMERO" Then
                    f.Length = 50
                    f.Letter = Chr(65 + Letter)
                    Letter += 1
                End If
                ft.Add(f)
            Next
            Return ft
        End Function

        ''' <summary>
        ''' Header and detail rows go to &lt;BookName&gt;ENC and &lt;BookName&gt;DET.
        ''' </summary>
        Friend Function BookStructureOf(AssemblyName As String, BookName As String, Version As String, Description As String, Fields As CLS_Template_Field_Collection) As CLS_BookStructure
            Dim BookInfo As New CLS_BookInfo()
            BookInfo.Description = BookName
            BookInfo.HeaderTableName = BookName & "ENC"
            BookInfo.DetailTableName = BookName & "DET"
            BookInfo.Name = BookName
            BookInfo.IsForModule = True
            BookInfo.ModuleName = AssemblyName

            Dim Template As New CLS_Template
            Template.Description = BookName
            Template.Fields = Fields
            Template.Version = Version
            Return New CLS_BookStructure(AssemblyName, BookInfo, Description, Template)
        End Function

        ''' <summary>
        ''' The help "AYUDA-&lt;BookName&gt;", created on first use over the given columns; 0 while
        ''' the book is not registered.
        ''' </summary>
        Friend Function BookHelpId(BookName As String, Field1 As String, Field2 As String, Optional Field3 As String = Nothing) As Integer
            Dim _Book As CLS_BookInfo = New CLS_Book().GetBook(BookName)
            If _Book Is Nothing OrElse _Book.Id <= 0 Then Return 0

            Dim _Helps As New CLS_TabEstInfo
            Dim _HelpBAL As New CLS_HELP
            _Helps.Description = String.Format("AYUDA-{0}", BookName)
            Dim _col As List(Of CLS_TabEstInfo) = _HelpBAL.FindBy(_Helps)
            If _col IsNot Nothing AndAlso _col.Count > 0 Then Return _col(0).Id

            _Helps.Field1 = Field1
            _Helps.Field2 = Field2
            _Helps.Field3 = Field3
            _Helps.Header1 = Field1
            _Helps.Header2 = Field2
            _Helps.Header3 = Field3
            _Helps.TableName = _Book.HeaderTableName
            _Helps.Code = "AF4-" & _Book.Id.ToString
            _Helps.Status = CLS_TabEstInfo.eStatus.Enabled
            Return _HelpBAL.Save(_Helps)
        End Function

        ''' <summary>
        ''' Writes "Method: message" to the console and returns it as a new exception to throw.
        ''' </summary>
        Friend Function BookError(Method As String, ex As Exception) As Exception
            Dim Message As String = String.Format("{0}: {1}", Method, ex.Message)
            Console.WriteLine(Message)
            Return New Exception(Message)
        End Function
    End Module
End Namespace
