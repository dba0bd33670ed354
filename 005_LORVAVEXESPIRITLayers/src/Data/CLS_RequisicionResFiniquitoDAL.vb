' Reads and writes rows of the dbREQRESFINIQUITO table through SqlHelper and maps them to
' CLS_RequisicionResFiniquitoInfo objects. The constructor takes the system connection string from
' CONFIG and confirms that the table exists, so later calls can rely on both. Reads fetch by
' ID_FINIQUITO and turn each row into an entity with the DataRow overload of GetEntityObjects.
' Writes build SQL text with the values formatted as quoted literals, and each returns a scalar
' that the statement itself selects: the new identity for Insert, and the affected-row count for
' Update and Delete.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.ESPIRIT.Layers.Entity

Namespace Data
Friend Class CLS_RequisicionResFiniquitoDAL
    ''' <summary>
    ''' Used by the constructor check and by the read query; Insert, Update and Delete spell the
    ''' table name out literally.
    ''' </summary>
    Public Const BookName = "dbREQRESFINIQUITO"

    Private m_ConnectionString As String
    Public Property ConnectionString() As String
        Get
            Return m_ConnectionString
        End Get
        Set(ByVal Value As String)
            m_ConnectionString = Value
        End Set
    End Property

    ''' <summary>
    ''' Throws when the connection string is empty or the table is missing, so no instance exists
    ''' without both.
    ''' </summary>
    Public Sub New()
        If Not String.IsNullOrEmpty(CONFIG.CONN_STRING_SIST) Then
            m_ConnectionString = CONFIG.CONN_STRING_SIST
        Else
            Throw New Exception("No recibí la información de la base de datos")
        End If

        If Not SqlHelper.TableExists(BookName, ConnectionString) Then
            Throw New Exception("No existe la tabla dbREQRESFINIQUITO, favor de contactar a su proveedor.")
        End If
    End Sub

    ''' <summary>
    ''' Copies only non-null columns, so a DBNull column leaves that property at the entity's
    ''' default. Every listed column must exist in the row, or indexing it throws.
    ''' </summary>
    Public Function GetEntityObjects(ByVal Row As DataRow) As CLS_RequisicionResFiniquitoInfo
        Try
            Dim ReqResFiniquito As New CLS_RequisicionResFiniquitoInfo
            With ReqResFiniquito
                If Not IsDBNull(Row("CAP1")) Then .CAP1 = Row("CAP1")
                If Not IsDBNull(Row("CAP2")) Then .CAP2 = Row("CAP2")
                If Not IsDBNull(Row("CAP3")) Then .CAP3 = Row("CAP3")
                If Not IsDBNull(Row("CAPTURADO")) Then .CAPTURADO = Row("CAPTURADO")
                If Not IsDBNull(Row("CLAVE_CONCEPTO")) Then .CLAVE_CONCEPTO = Row("CLAVE_CONCEPTO")
                If Not IsDBNull(Row("EXENTO")) Then .EXENTO = Row("EXENTO")
                If Not IsDBNull(Row("ID")) Then .ID = Row("ID")
                If Not IsDBNull(Row("ID_FINIQUITO")) Then .ID_FINIQUITO = Row("ID_FINIQUITO")
                If Not IsDBNull(Row("ID_PRESTAMO")) Then .ID_PRESTAMO = Row("ID_PRESTAMO")
                If Not IsDBNull(Row("TOTAL")) Then .TOTAL = Row("TOTAL")
            End With
            Return ReqResFiniquito
        Catch ex As Exception
            ' Only the message is carried over; the original exception type and stack trace are
            ' not passed on.
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Loads all lines of one finiquito by ID_FINIQUITO, not by row ID. When nothing matches, the
    ''' function yields Nothing rather than an empty list, so callers must test for Nothing.
    ''' </summary>
    Public Function GetEntityObjects(ByVal Id_ReqFiniquito As Integer) As List(Of CLS_RequisicionResFiniquitoInfo)
        Try
            Dim ReqResFiniquito = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE {1} = {2}", BookName, "ID_FINIQUITO", Id_ReqFiniquito), ConnectionString)
            If ReqResFiniquito IsNot Nothing AndAlso ReqResFiniquito.Rows.Count > 0 Then
                Dim ReqResFiniquitoInfo As New List(Of CLS_RequisicionResFiniquitoInfo)
                For Each Row As DataRow In ReqResFiniquito.Rows
                    ReqResFiniquitoInfo.Add(GetEntityObjects(Row))
                Next
                Return ReqResFiniquitoInfo
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    Public Function Insert(ByVal ReqResFiniquito As CLS_RequisicionResFiniquitoInfo) As Integer
        Try
            If ReqResFiniquito IsNot Nothing Then
                Dim Sql As New Text.StringBuilder
                Sql.AppendLine("INSERT INTO dbREQRESFINIQUITO")
                Sql.AppendLine("([ID_FINIQUITO],[CLAVE_CONCEPTO],[cap1],[cap2],[cap3],[total],[exento]")
                Sql.AppendLine(",[capturado],[ID_PRESTAMO])")
                Sql.AppendLine("VALUES")
                Sql.AppendLine(String.Format("( '{0}'", ReqResFiniquito.ID_FINIQUITO))
                Sql.AppendLine(String.Format(", '{0}'", Replace(ReqResFiniquito.CLAVE_CONCEPTO, "'", "''")))
                Sql.AppendLine(String.Format(", '{0}'", ReqResFiniquito.CAP1))
                Sql.AppendLine(String.Format(", '{0}'", ReqResFiniquito.CAP2))
                Sql.AppendLine(String.Format(", '{0}'", ReqResFiniquito.CAP3))
                Sql.AppendLine(String.Format(", '{0}'", ReqResFiniquito.TOTAL))
                Sql.AppendLine(String.Format(", '{0}'", ReqResFiniquito.EXENTO))
                Sql.AppendLine(String.Format(", '{0}'", ReqResFiniquito.CAPTURADO))
                Sql.AppendLine(String.Format(", '{0}' ); select @@IDENTITY ", ReqResFiniquito.ID_PRESTAMO))
                Return SqlHelper.ExecuteScalar(Sql.ToString, ConnectionString)
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    Public Function Update(ByVal ReqResFiniquito As CLS_RequisicionResFiniquitoInfo) As Integer
        Try
            Dim Sql As New Text.StringBuilder
            If ReqResFiniquito IsNot Nothing Then
                With Sql
                    .AppendLine(String.Format("UPDATE dbREQRESFINIQUITO"))
                    .AppendLine(String.Format("SET [ID_FINIQUITO] = '{0}'", ReqResFiniquito.ID_FINIQUITO))
                    .AppendLine(String.Format(",[CLAVE_CONCEPTO] = '{0}'", Replace(ReqResFiniquito.CLAVE_CONCEPTO, "'", "''")))
                    .AppendLine(String.Format(",[cap1] = '{0}'", ReqResFiniquito.CAP1))
                    .AppendLine(String.Format(",[cap2] = '{0}'", ReqResFiniquito.CAP2))
                    .AppendLine(String.Format(",[cap3] = '{0}'", ReqResFiniquito.CAP3))
                    .AppendLine(String.Format(",[total] = '{0}'", ReqResFiniquito.TOTAL))
                    .AppendLine(String.Format(",[exento] = '{0}'", ReqResFiniquito.EXENTO))
                    .AppendLine(String.Format(",[capturado] = '{0}'", ReqResFiniquito.CAPTURADO))
                    .AppendLine(String.Format(",[ID_PRESTAMO] = '{0}'", ReqResFiniquito.ID_PRESTAMO))
                    .AppendLine(String.Format("WHERE ID = '{0}'; Select @@RowCount", ReqResFiniquito.ID))
                End With
                Return SqlHelper.ExecuteScalar(Sql.ToString, ConnectionString)
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Id is compared with ID_FINIQUITO, so the call removes every line of that finiquito. With
    ''' three lines stored for finiquito 7, Delete(7) returns 3.
    ''' </summary>
    Public Function Delete(ByVal Id As Integer) As Integer
        Try
            Dim Sql As New Text.StringBuilder
            Sql.AppendLine("delete from dbREQRESFINIQUITO")
            Sql.AppendLine(String.Format("where ID_FINIQUITO = '{0}'; select @@RowCount", Id))
            Return SqlHelper.ExecuteScalar(Sql.ToString, ConnectionString)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

End Class
End Namespace
