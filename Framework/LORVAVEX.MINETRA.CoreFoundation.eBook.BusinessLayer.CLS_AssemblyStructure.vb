Imports LORVAVEX.CONSOFT.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.CONSOFT.CoreFoundation.eBook.DataLayer

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
    ''' <summary>
    ''' A module's declaration of its books (GetDefaultBookStruct). ExecuteAssemblyBookStructure
    ''' installs them: registers each book and creates its header and detail tables, or adds the
    ''' columns they lack, writing a row per book to ProgressTable and raising ProgressPercent.
    ''' </summary>
    Public MustInherit Class CLS_AssemblyStructure
        Public Event ProgressPercent(ByVal Percent As Short)

        ''' <summary>One row per book checked: Libro, Tabla, Columnas (the columns made).</summary>
        Public ReadOnly Property ProgressTable As New DataTable("Progress")

        Public MustOverride Function GetAssemblyName() As String
        Public MustOverride Function GetAssemblyDescription() As String
        Public MustOverride Function GetAssemblyIcon() As Image
        Public MustOverride Function GetAssemblyUrl() As String
        Public MustOverride Function GetDefaultBookStruct() As List(Of CLS_BookStructure)

        ''' <summary>Installs every book of the module; returns the number of books checked.</summary>
        Public Overridable Function ExecuteAssemblyBookStructure() As Integer
            If ProgressTable.Columns.Count = 0 Then
                ProgressTable.Columns.Add("Libro", GetType(String))
                ProgressTable.Columns.Add("Tabla", GetType(String))
                ProgressTable.Columns.Add("Columnas", GetType(Integer))
            End If
            Dim books As List(Of CLS_BookStructure) = GetDefaultBookStruct()
            Dim maestra As New CLS_MAESTRA
            For i As Integer = 0 To books.Count - 1
                Dim book As CLS_BookStructure = books(i)
                maestra.SaveBook(book.BookInfo, book.Template.Version)
                Dim fields As List(Of CLS_Template_Fields) = If(book.Template.Fields, New CLS_Template_Field_Collection).ToList
                ProgressTable.Rows.Add(book.BookInfo.Name, book.BookInfo.HeaderTableName,
                                       maestra.VerifyTable(book.BookInfo.HeaderTableName, fields.Where(Function(f) f.SectionType <> "D"c)))
                If fields.Any(Function(f) f.SectionType = "D"c) Then
                    ProgressTable.Rows.Add(book.BookInfo.Name, book.BookInfo.DetailTableName,
                                           maestra.VerifyTable(book.BookInfo.DetailTableName, fields.Where(Function(f) f.SectionType = "D"c)))
                End If
                RaiseEvent ProgressPercent(CShort((i + 1) * 100 \ books.Count))
            Next
            Return books.Count
        End Function
    End Class
End Namespace
