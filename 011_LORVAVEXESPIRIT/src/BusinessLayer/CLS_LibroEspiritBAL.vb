Imports LORVAVEX.CONSOFT.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.CONSOFT.CoreFoundation.eBook.EntityObjects

Namespace BusinessLayer

    ''' <summary>
    ''' A book of Espirit as the installer (CLS_CHKEspiritBAL) declares it: its name, its header and
    ''' detail tables (dbENC/dbDET and the book's number) and their fields. A field's type follows its
    ''' name: numNNN a number, fhaNNN a date, any other text.
    ''' </summary>
    Public MustInherit Class CLS_LibroEspiritBAL

        Public Const TemplateVersion As String = "4.4.7.5"
        Public ReadOnly BookName As String
        Public ReadOnly HeaderTableName As String
        Public ReadOnly DetailTableName As String
        Private ReadOnly m_HeaderFields As String()
        Private ReadOnly m_DetailFields As String()

        ''' <summary>
        ''' Tables is the book's number (dbENC47, dbDET47) or, for a book with no fixed number, the
        ''' name of its header table (its detail table adds _DET); the fields are separated by spaces.
        ''' </summary>
        Protected Sub New(ByVal BookName As String, ByVal Tables As String, ByVal HeaderFields As String, Optional ByVal DetailFields As String = "")
            Me.BookName = BookName
            If IsNumeric(Tables) Then
                HeaderTableName = "dbENC" & Tables
                DetailTableName = "dbDET" & Tables
            Else
                HeaderTableName = Tables
                DetailTableName = Tables & "_DET"
            End If
            m_HeaderFields = HeaderFields.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            m_DetailFields = DetailFields.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        End Sub

        Public ReadOnly Property SubSetName As String
            Get
                Return "SubSet-" & BookName
            End Get
        End Property

        ''' <summary>
        ''' Retorna la estructura de datos del libro
        ''' </summary>
        Public Function GetBookStructure(ByVal AssemblyName As String) As CLS_BookStructure
            Try
                Dim fields As New CLS_Template_Field_Collection
                For Each f As String In m_HeaderFields
                    fields.Add(NewField(f, "E"c))
                Next
                For Each f As String In m_DetailFields
                    fields.Add(NewField(f, "D"c))
                Next
                Dim info As New CLS_BookInfo With {.Name = BookName, .Description = BookName, .ModuleName = AssemblyName,
                                                   .HeaderTableName = HeaderTableName, .DetailTableName = DetailTableName}
                Dim template As New CLS_Template With {.Description = BookName, .Fields = fields, .Version = TemplateVersion}
                Return New CLS_BookStructure(AssemblyName, info, String.Format("Book para el registro de {0}", BookName), template)
            Catch ex As Exception
                Throw New Exception(String.Format("{0}.GetBookStructure: {1}", Me.GetType.Name, ex.Message), ex)
            End Try
        End Function

        Private Shared Function NewField(ByVal Name As String, ByVal Section As Char) As CLS_Template_Fields
            Dim type As String = "TEXTO"
            If Name.StartsWith("num", StringComparison.OrdinalIgnoreCase) OrElse Name.Equals("porcentaje", StringComparison.OrdinalIgnoreCase) Then type = "NUMERO"
            If Name.StartsWith("fha", StringComparison.OrdinalIgnoreCase) OrElse Name.StartsWith("FECHA", StringComparison.OrdinalIgnoreCase) Then type = "FECHA"
            Return New CLS_Template_Fields With {.FieldName = Name, .Description = Name, .FieldType = type, .Length = 100, .SectionType = Section}
        End Function

        ''' <summary>
        ''' The id of the book's default subset (table dbSUBSETS: Id, Name, BookName), registered
        ''' here when missing.
        ''' </summary>
        Public Function GetOrCreateDefaultSubset() As Integer
            Try
                Dim sql As String = "SELECT Id FROM dbSUBSETS WHERE Name = @p0"
                Dim id As Object = Execute(sql, SubSetName).Rows.Cast(Of DataRow).Select(Function(r) r(0)).FirstOrDefault
                If id IsNot Nothing Then Return CInt(id)
                Dim last As Object = Execute("SELECT MAX(Id) FROM dbSUBSETS").Rows(0)(0)
                Dim newId As Integer = If(IsDBNull(last), 0, CInt(last)) + 1
                Execute("INSERT INTO dbSUBSETS (Id, Name, BookName) VALUES (@p0, @p1, @p2)", newId, SubSetName, BookName)
                Return newId
            Catch ex As Exception
                Throw New Exception(String.Format("{0}.GetOrCreateDefaultSubset: {1}", Me.GetType.Name, ex.Message), ex)
            End Try
        End Function

        ''' <summary>Runs SQL text with the values as parameters @p0, @p1... on the system database.</summary>
        Protected Shared Function Execute(ByVal Sql As String, ByVal ParamArray Values() As Object) As DataTable
            Using cn As New SqlClient.SqlConnection(CONFIG.SystemConnectionString)
                Dim cm As New SqlClient.SqlCommand(Sql, cn)
                For i As Integer = 0 To Values.Length - 1
                    cm.Parameters.AddWithValue("@p" & i, If(Values(i), DBNull.Value))
                Next
                Dim dt As New DataTable
                Using da As New SqlClient.SqlDataAdapter(cm)
                    da.Fill(dt)
                End Using
                Return dt
            End Using
        End Function

    End Class
End Namespace
