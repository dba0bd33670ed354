Imports System.Data.SqlClient
Imports LORVAVEX.CONSOFT.CoreFoundation.Common.DataLayer

Namespace Global.LORVAVEX.CONSOFT.CoreFoundation.eBook.DataLayer
    ''' <summary>
    ''' The books: a book (table dbBOOKS: ID, NAME, HEADERTABLENAME, DETAILTABLENAME) keeps each
    ''' document as one header row and its detail rows, all under the document's number NUM_DOC.
    ''' </summary>
    Public Module Functions

        ''' <summary>The header table of the book with this name (in any case), or Nothing.</summary>
        Public Function GetHeaderTableName(ByVal BookName As String, ByVal ConnectionString As String) As String
            Return GetBookTable("HEADERTABLENAME", BookName, ConnectionString)
        End Function

        ''' <summary>The detail table of the book with this name (in any case), or Nothing.</summary>
        Public Function GetDetailTableName(ByVal BookName As String, ByVal ConnectionString As String) As String
            Return GetBookTable("DETAILTABLENAME", BookName, ConnectionString)
        End Function

        Private Function GetBookTable(ByVal Column As String, ByVal BookName As String, ByVal ConnectionString As String) As String
            Using cn As New SqlConnection(ConnectionString)
                Dim cm As New SqlCommand(String.Format("SELECT {0} FROM dbBOOKS WHERE UPPER(NAME) = UPPER(@NAME)", Column), cn)
                cm.Parameters.AddWithValue("@NAME", BookName)
                cn.Open()
                Dim ret As Object = cm.ExecuteScalar()
                Return If(ret Is Nothing OrElse IsDBNull(ret), Nothing, CStr(ret))
            End Using
        End Function

        ''' <summary>
        ''' Writes a new document in the book: its header fields and one detail row for each list of
        ''' Detail (Nothing for none). Returns the new document's number.
        ''' </summary>
        Public Function InsertinBook(ByVal BookName As String, ByVal fieldsValues As List(Of CLS_FieldValues), ByVal DetailnFieldsValues As List(Of List(Of CLS_FieldValues)), ByVal ConnectionString As String) As Integer
            Return SaveInBook(BookName, fieldsValues, DetailnFieldsValues, 0, connectionString)
        End Function

        ''' <summary>
        ''' Rewrites the header fields of document Id and, where Detail is given, replaces its detail
        ''' rows. Returns Id.
        ''' </summary>
        Public Function UpdateinBook(ByVal BookName As String, ByVal fieldsValues As List(Of CLS_FieldValues), ByVal DetailnFieldsValues As List(Of List(Of CLS_FieldValues)), ByVal reg As Integer, ByVal connectionString As String) As Integer
            Return SaveInBook(BookName, fieldsValues, DetailnFieldsValues, reg, connectionString)
        End Function

        Private Function SaveInBook(ByVal BookName As String, ByVal Header As List(Of CLS_FieldValues), ByVal Detail As List(Of List(Of CLS_FieldValues)), ByVal Id As Integer, ByVal ConnectionString As String) As Integer
            Dim HeaderTable As String = GetHeaderTableName(BookName, ConnectionString)
            Dim DetailTable As String = GetDetailTableName(BookName, ConnectionString)
            If HeaderTable Is Nothing Then Throw New Exception(String.Format("No existe el libro {0}.", BookName))
            Using cn As New SqlConnection(ConnectionString)
                cn.Open()
                If Id = 0 Then
                    Id = CInt(New SqlCommand(String.Format("SELECT COALESCE(MAX(NUM_DOC), 0) + 1 FROM {0}", HeaderTable), cn).ExecuteScalar())
                    RowCommand("INSERT", HeaderTable, Header, Id, cn).ExecuteNonQuery()
                Else
                    RowCommand("UPDATE", HeaderTable, Header, Id, cn).ExecuteNonQuery()
                    If Detail IsNot Nothing Then
                        Dim del As New SqlCommand(String.Format("DELETE FROM {0} WHERE NUM_DOC = @NUM_DOC", DetailTable), cn)
                        del.Parameters.AddWithValue("@NUM_DOC", Id)
                        del.ExecuteNonQuery()
                    End If
                End If
                If Detail IsNot Nothing Then
                    For Each row As List(Of CLS_FieldValues) In Detail
                        RowCommand("INSERT", DetailTable, row, Id, cn).ExecuteNonQuery()
                    Next
                End If
            End Using
            Return Id
        End Function

        ''' <summary>The INSERT or UPDATE of one row of document Id, its values as parameters.</summary>
        Private Function RowCommand(ByVal Kind As String, ByVal Table As String, ByVal Fields As List(Of CLS_FieldValues), ByVal Id As Integer, ByVal cn As SqlConnection) As SqlCommand
            Dim cm As New SqlCommand With {.Connection = cn}
            Dim names As New List(Of String)
            For i As Integer = 0 To Fields.Count - 1
                names.Add(Fields(i).FieldName)
                cm.Parameters.AddWithValue("@P" & i, FieldValue(Fields(i)))
            Next
            cm.Parameters.AddWithValue("@NUM_DOC", Id)
            If Kind = "INSERT" Then
                cm.CommandText = String.Format("INSERT INTO {0} (NUM_DOC{1}) VALUES (@NUM_DOC{2})", Table,
                    String.Concat(names.Select(Function(n) ", " & n)), String.Concat(names.Select(Function(n, i) ", @P" & i)))
            Else
                cm.CommandText = String.Format("UPDATE {0} SET {1} WHERE NUM_DOC = @NUM_DOC", Table,
                    String.Join(", ", names.Select(Function(n, i) n & " = @P" & i)))
            End If
            Return cm
        End Function

        ''' <summary>The value as its field type stores it; empty values are stored as NULL.</summary>
        Private Function FieldValue(ByVal Field As CLS_FieldValues) As Object
            Dim v As Object = Field.Value
            If v Is Nothing OrElse IsDBNull(v) OrElse Convert.ToString(v).Trim = String.Empty Then Return DBNull.Value
            Select Case Field.FieldType
                Case ModEnums.FieldType.Numero, ModEnums.FieldType._Numero, ModEnums.FieldType.Numeric, ModEnums.FieldType.Decimales, ModEnums.FieldType.Currency
                    Return If(IsNumeric(v), CDec(v), v)
                Case ModEnums.FieldType.Fecha, ModEnums.FieldType._Fecha, ModEnums.FieldType.Date
                    Return If(IsDate(v), CDate(v), v)
                Case Else
                    Return v
            End Select
        End Function

    End Module
End Namespace
