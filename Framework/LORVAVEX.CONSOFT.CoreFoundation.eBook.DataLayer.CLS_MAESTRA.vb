Imports System.Data.SqlClient
Imports LORVAVEX.CONSOFT.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.CONSOFT.CoreFoundation.eBook.BusinessLayer

Namespace LORVAVEX.CONSOFT.CoreFoundation.eBook.DataLayer
    ''' <summary>
    ''' The books register (table dbBOOKS: Id, Name, Description, ModuleName, HeaderTableName,
    ''' DetailTableName, Version) and the tables of the books, on the system database.
    ''' </summary>
    Public Class CLS_MAESTRA
        Public Property ConnectionString As String = LORVAVEX.PROCNASA.[GLOBAL].CONFIG?.SystemConnectionString

        Private Function Execute(ByVal Sql As String, ByVal ParamArray Values() As Object) As DataTable
            Using cn As New SqlConnection(ConnectionString)
                Dim cm As New SqlCommand(Sql, cn)
                For i As Integer = 0 To Values.Length - 1
                    cm.Parameters.AddWithValue("@p" & i, If(Values(i), DBNull.Value))
                Next
                Dim dt As New DataTable
                Using da As New SqlDataAdapter(cm)
                    da.Fill(dt)
                End Using
                Return dt
            End Using
        End Function

        ''' <summary>The registered book of that name, or Nothing.</summary>
        Public Function GetBook(ByVal BookName As String) As CLS_BookInfo
            Dim dt As DataTable = Execute("SELECT Id, Name, Description, ModuleName, HeaderTableName, DetailTableName FROM dbBOOKS WHERE Name = @p0", BookName)
            If dt.Rows.Count = 0 Then Return Nothing
            Dim r As DataRow = dt.Rows(0)
            Return New CLS_BookInfo With {.Id = CInt(r("Id")), .Name = CStr(r("Name")), .Description = Convert.ToString(r("Description")),
                                          .ModuleName = Convert.ToString(r("ModuleName")), .HeaderTableName = Convert.ToString(r("HeaderTableName")),
                                          .DetailTableName = Convert.ToString(r("DetailTableName"))}
        End Function

        ''' <summary>The table of the book's header rows; empty when no such book is registered.</summary>
        Public Function GetHeaderTableName(ByVal BookName As String) As String
            Dim book As CLS_BookInfo = GetBook(BookName)
            Return If(book Is Nothing, String.Empty, book.HeaderTableName)
        End Function

        ''' <summary>Registers the book, or updates its entry; returns its id.</summary>
        Public Function SaveBook(ByVal Book As CLS_BookInfo, ByVal Version As String) As Integer
            Dim saved As CLS_BookInfo = GetBook(Book.Name)
            If saved Is Nothing Then
                Dim dt As DataTable = Execute("SELECT MAX(Id) FROM dbBOOKS")
                Book.Id = If(IsDBNull(dt.Rows(0)(0)), 0, CInt(dt.Rows(0)(0))) + 1
                Execute("INSERT INTO dbBOOKS (Id, Name, Description, ModuleName, HeaderTableName, DetailTableName, Version) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6)",
                        Book.Id, Book.Name, Book.Description, Book.ModuleName, Book.HeaderTableName, Book.DetailTableName, Version)
            Else
                Book.Id = saved.Id
                Execute("UPDATE dbBOOKS SET Description = @p1, ModuleName = @p2, HeaderTableName = @p3, DetailTableName = @p4, Version = @p5 WHERE Id = @p0",
                        Book.Id, Book.Description, Book.ModuleName, Book.HeaderTableName, Book.DetailTableName, Version)
            End If
            Return Book.Id
        End Function

        ''' <summary>The columns of the table, or Nothing when it does not exist.</summary>
        Public Function GetColumns(ByVal TableName As String) As DataColumnCollection
            Try
                Return Execute(String.Format("SELECT * FROM [{0}] WHERE 1 = 0", TableName)).Columns
            Catch ex As SqlException
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Creates the table with a NUM_DOC key (not unique in a detail table, whose rows share their
        ''' document's) and the fields, or adds the fields it lacks; returns the number of columns made.
        ''' </summary>
        Public Function VerifyTable(ByVal TableName As String, ByVal Fields As IEnumerable(Of CLS_Template_Fields)) As Integer
            ' A field that a template declares twice makes one column.
            Fields = Fields.GroupBy(Function(f) f.FieldName.ToUpperInvariant()).Select(Function(g) g.First()).ToList()
            Dim columns As DataColumnCollection = GetColumns(TableName)
            If columns Is Nothing Then
                Dim definition As String = String.Join(", ", Fields.Select(Function(f) String.Format("[{0}] {1} NULL", f.FieldName, f.SqlType)))
                Execute(String.Format("CREATE TABLE [{0}] (NUM_DOC INT NOT NULL{3}{1}{2})", TableName, If(definition = String.Empty, "", ", "), definition,
                                      If(Fields.Any(Function(f) f.SectionType = "D"c), "", " PRIMARY KEY")))
                Return Fields.Count + 1
            End If
            Dim made As Integer = 0
            For Each f As CLS_Template_Fields In Fields.Where(Function(x) Not columns.Contains(x.FieldName))
                Execute(String.Format("ALTER TABLE [{0}] ADD [{1}] {2} NULL", TableName, f.FieldName, f.SqlType))
                made += 1
            Next
            Return made
        End Function

        ''' <summary>Gives the book of that name (in any case) the id Id.</summary>
        Public Sub ChangeBookId(ByVal BookName As String, ByVal Id As Integer)
            Execute("UPDATE dbBOOKS SET Id = @p1 WHERE UPPER(Name) = UPPER(@p0) AND Id <> @p1", BookName, Id)
        End Sub

        ''' <summary>The book of that name (in any case) keeps its header rows in dbENC&lt;Id&gt; again.</summary>
        Public Sub RestoreBookHeaderTableName(ByVal BookName As String, ByVal Id As Integer)
            Execute("UPDATE dbBOOKS SET HeaderTableName = @p1 WHERE UPPER(Name) = UPPER(@p0)", BookName, "dbENC" & Id)
        End Sub
    End Class
End Namespace
