Imports System.Data.SqlClient

Namespace BusinessLayer
    ''' <summary>
    ''' A book's rows kept in memory before they are written: Data has the columns of the book's
    ''' table, and Fol_Act is the NUM_DOC that the next row added takes, so that child rows can point
    ''' at their parent before it is added. InsertBook writes the rows of several books.
    ''' </summary>
    Public Class CLS_StructureBook_BAL
        Public Property BookName As String
        Public Property Type As Integer
        Public Property Data As DataTable
        Public Property Fol_Act As Integer

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Reads the columns of table BookName; the first NUM_DOC follows the highest one of the
        ''' book and of its imported table (BookName_INV), where that exists.
        ''' </summary>
        Public Sub New(ByVal BookName As String, ByVal Type As Integer)
            Me.BookName = BookName
            Me.Type = Type
            Using cn As New SqlConnection(CONFIG.SystemConnectionString)
                cn.Open()
                Data = New DataTable(BookName)
                Using da As New SqlDataAdapter(String.Format("SELECT * FROM [{0}] WHERE 1 = 0", BookName), cn)
                    da.Fill(Data)
                End Using
                Fol_Act = MaxNumDoc(cn, BookName) + 1
                Try
                    Fol_Act = Math.Max(Fol_Act, MaxNumDoc(cn, BookName & "_INV") + 1)
                Catch ex As SqlException
                    ' The book has no imported table.
                End Try
            End Using
        End Sub

        Private Shared Function MaxNumDoc(ByVal cn As SqlConnection, ByVal Table As String) As Integer
            Dim value As Object = New SqlCommand(String.Format("SELECT MAX(NUM_DOC) FROM [{0}]", Table), cn).ExecuteScalar()
            Return If(value Is Nothing OrElse IsDBNull(value), 0, CInt(value))
        End Function

        ''' <summary>Adds the row with NUM_DOC Fol_Act, and moves Fol_Act on.</summary>
        Public Sub AddRow(ByVal Row As DataRow)
            If Data.Columns.Contains("NUM_DOC") Then Row("NUM_DOC") = Fol_Act
            Data.Rows.Add(Row)
            Fol_Act += 1
        End Sub

        Public Sub LoadDataRow(ByVal Row As DataRow)
            AddRow(Row)
        End Sub

        ''' <summary>Writes the rows of each book to its table.</summary>
        Public Sub InsertBook(ByVal Books As List(Of CLS_StructureBook_BAL))
            Using cn As New SqlConnection(CONFIG.SystemConnectionString)
                cn.Open()
                For Each book As CLS_StructureBook_BAL In Books
                    Dim columns As List(Of DataColumn) = book.Data.Columns.Cast(Of DataColumn).ToList
                    Dim cm As New SqlCommand(String.Format("INSERT INTO [{0}] ({1}) VALUES ({2})", book.BookName,
                                                           String.Join(", ", columns.Select(Function(c) "[" & c.ColumnName & "]")),
                                                           String.Join(", ", columns.Select(Function(c, i) "@p" & i))), cn)
                    For Each row As DataRow In book.Data.Rows
                        cm.Parameters.Clear()
                        For i As Integer = 0 To columns.Count - 1
                            cm.Parameters.AddWithValue("@p" & i, row(i))
                        Next
                        cm.ExecuteNonQuery()
                    Next
                Next
            End Using
        End Sub
    End Class
End Namespace
