' Creates and extends SQL Server tables from a CLS_EstructuraInfo description, and reads a table's
' column layout back into that same description. CreateStructure sends one CREATE TABLE.
' UpdateStructure first reads the live columns through GetDataStructureTable, clears IsNuevo on
' fields that already exist, then adds each remaining field with ALTER TABLE ADD.
' GetDataStructureInfo goes the other way through information_schema, with GetDataType rebuilding
' type strings such as nvarchar(50). Table and column names have ] doubled inside brackets, while
' types and defaults are inserted as given.
Imports LORVAVEX.PROCNASA.GLOBAL

Public Class CLS_EstructuraDataObject
    Inherits CLS_BaseDataLayer
    Public Sub New()

    End Sub

#Region "DynamicBooks"

    Public Function CreateStructure(ByVal EstructuraInfo As CLS_EstructuraInfo) As Integer
        Try
            Dim Query As String = "CREATE TABLE dbo.[" & Replace(EstructuraInfo.TableName, "]", "]]") & "] ("
            Dim QPK As String = ""
            Dim QIDKEY As String = ""
            ' Each named field becomes "[name] type [IDENTITY(1,1)] NULL|NOT NULL," with a
            ' trailing comma, and fields with an empty name are skipped. If several fields are
            ' identity, the key constraint is built from the last one.
            For Each Field As CLS_EstructuraInfo.CLS_FieldInfo In EstructuraInfo.Fields
                If Field.FieldName <> String.Empty Then
                    Query = Query & "[" & Replace(Field.FieldName, "]", "]]") & "] "
                    Query = Query & Field.FieldType & " "
                    Query = Query & IIf(Field.IsIdentity, "IDENTITY(1,1) ", "")
                    Query = Query & IIf(Field.IsNull, "NULL", "NOT NULL")
                    Query = Query & ","
                    If Field.IsIdentity Then
                        QPK = "CONSTRAINT [PK_" & Replace(EstructuraInfo.TableName, "]", "]]") & "] PRIMARY KEY CLUSTERED ([" & Replace(Field.FieldName, "]", "]]") & "] Asc) WITH (IGNORE_DUP_KEY = OFF) ON [PRIMARY]"
                    End If
                End If
            Next

            ' With a key, the constraint follows the last comma; without one, the trailing comma
            ' is cut. For example, table T with ID int identity and a nullable Name nvarchar(50)
            ' gives "CREATE TABLE dbo.[T] ([ID] int IDENTITY(1,1) NOT NULL,[Name] nvarchar(50)
            ' NULL,CONSTRAINT [PK_T] PRIMARY KEY CLUSTERED ([ID] Asc) ... ON [PRIMARY]) ON
            ' [PRIMARY]".
            If QPK.Trim <> String.Empty Then
                Query = Query & QPK & ") ON [PRIMARY]"
            Else
                Query = Mid(Query, 1, Len(Query) - 1) & ")"
            End If

            Query = Query & " " & QIDKEY
            Return ExecuteNonQuery(Query, Nothing, Nothing)
        Catch ex As Exception
            ' The exception is rethrown with the method name joined directly to the original
            ' message, and the inner exception is not passed on.
            Throw New Exception("CreateStructure" & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only adds columns: existing columns are never altered or dropped, and the result is 0
    ''' whenever no error occurs.
    ''' </summary>
    Public Function UpdateStructure(ByVal EstructuraInfo As CLS_EstructuraInfo) As Integer
        Try
            Dim Query As String
            Dim DataStruct As DataTable = GetDataStructureTable(EstructuraInfo)
            If DataStruct IsNot Nothing Then
                For Each Column As DataColumn In DataStruct.Columns
                    ' ExistFieldColumn reads _FieldName, so it must be set before each Find.
                    ' Matching ignores case and surrounding spaces, so column "Nombre" matches
                    ' field " nombre ".
                    _FieldName = Column.ColumnName
                    Dim Field As CLS_EstructuraInfo.CLS_FieldInfo = EstructuraInfo.Fields.Find(AddressOf ExistFieldColumn)
                    If Field IsNot Nothing Then Field.IsNuevo = False
                Next
            End If

            'add new columns.
            For Each Field As CLS_EstructuraInfo.CLS_FieldInfo In EstructuraInfo.Fields
                ' Each new field runs its own statement, so a failure partway leaves the earlier
                ' columns already added. DefaultValue is appended raw, so a text default must
                ' carry its own quotes.
                If Field.IsNuevo Then
                    Query = "ALTER table [" & Replace(EstructuraInfo.TableName, "]", "]]") & "] ADD "
                    Query = Query & "[" & Replace(Field.FieldName, "]", "]]") & "] "
                    Query = Query & Field.FieldType
                    Query = Query & IIf(Field.DefaultValue <> String.Empty, " DEFAULT " & Field.DefaultValue, "")
                    ExecuteNonQuery(Query, Nothing, Nothing)
                End If
            Next

            Return 0
        Catch ex As Exception
            Throw New Exception("UpdateStructure" & ex.Message)
        End Try
    End Function

    Public Function GetDataStructureInfo(ByVal TableName As String) As CLS_EstructuraInfo
        Try
            Dim Sql As String
            Dim DataStruct As DataTable
            Dim Estructura As CLS_EstructuraInfo
            Dim Field As CLS_EstructuraInfo.CLS_FieldInfo
            Sql = "SELECT	column_name, data_type, is_nullable, column_default, character_maximum_length, numeric_precision, numeric_scale FROM information_schema.COLUMNS WHERE table_name=@TableName"
            ' A Nothing table name is bound as an empty string.
            DataStruct = ExecuteDatatable(Sql, New String() {"@TableName"}, New Object() {If(TableName, String.Empty)})
            ' When no columns match, Estructura is never assigned and the method returns Nothing.
            If DataStruct IsNot Nothing AndAlso DataStruct.Rows.Count > 0 Then
                Estructura = New CLS_EstructuraInfo
                Estructura.TableName = TableName
                For Each Row As DataRow In DataStruct.Rows
                    Field = New CLS_EstructuraInfo.CLS_FieldInfo
                    Field.FieldName = Row("column_name").ToString
                    Field.FieldType = GetDataType(Row)
                    Field.DefaultValue = IIf(Not IsDBNull(Row("column_default")), Row("column_default"), "")
                    ' Only "YES" and "SI" count as nullable, and any other text gives False.
                    ' IsIdentity is set to False because the columns selected here carry no
                    ' identity flag.
                    Field.IsNull = IIf(((Row("is_nullable") = "YES") Or (Row("is_nullable") = "SI")), True, False)
                    Field.IsIdentity = False
                    Estructura.Fields.Add(Field)
                Next
            End If
            Return Estructura
        Catch ex As Exception
            Throw New Exception("GetDataStructureInfo" & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds a type declaration from one information_schema row. Decimal with precision 18 and
    ''' scale 2 gives "decimal(18,2)", varchar with length 50 gives "varchar(50)", and nvarchar with
    ''' -1 gives "nvarchar(max)". Other types, such as int or nchar, come back bare, and a Nothing
    ''' row gives "".
    ''' </summary>
    Private Function GetDataType(ByVal row As DataRow) As String
        Dim Tipo As String
        Dim Field As String = ""
        If row IsNot Nothing Then
            Tipo = row("data_type")
            Select Case Tipo
                Case "numeric", "decimal"
                    Field = Tipo & "(" & row("numeric_precision").ToString & "," & row("numeric_scale").ToString & ")"
                Case "nvarchar", "varchar", "char", "varbinary"
                    Field = Tipo & "(" & If(row("character_maximum_length").ToString = "-1", "max", row("character_maximum_length").ToString) & ")"
                Case Else
                    Field = Tipo
            End Select
        End If
        Return Field
    End Function

    Public Function GetDataStructureTable(ByVal EstructuraInfo As CLS_EstructuraInfo) As DataTable
        Try
            ' The ID<0 filter makes Fill return the table's columns plus only the rows with a
            ' negative ID. The table must have an ID column or the query fails.
            Dim Sql As String = "select * from [" & Replace(EstructuraInfo.TableName, "]", "]]") & "] where ID<0"
            Return ExecuteDatatable(Sql, Nothing, Nothing)
        Catch ex As Exception
            Throw New Exception("GetDataStructureTable" & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Holds the column name for ExistFieldColumn, because List.Find accepts only a one-argument
    ''' predicate.
    ''' </summary>
    Private _FieldName As String
    Private Function ExistFieldColumn(ByVal FieldInfo As CLS_EstructuraInfo.CLS_FieldInfo) As Boolean
        Return (FieldInfo.FieldName.ToLower.Trim = _FieldName.ToLower.Trim)
    End Function

#End Region

End Class
