' Builds SQL text for payroll receipt queries, runs it and returns the rows as DataTables. Most
' methods fill resource templates or StringBuilder text by plain string replacement, and choose
' columns and tables from a module or type name such as AUDITANET, GUARDATA or RECIBONET. The
' RECIBONET paths first call GETComprobantesRecibonet to get book ids and document ids, then join
' one SELECT per book with UNION ALL. The shared gMaestra instance resolves header table names,
' and each call that uses it overwrites its ConnectionString first.
Imports LORVAVEX.CONSOFT.Core
Imports LORVAVEX.CONSOFT
Imports System.Text
Imports LORVAVEX.CONSOFT.eFacturaBO.FELSAT
Imports LORVAVEX.eFacturaMV4.CFDLib
Imports LORVAVEX.CONSOFT.Cabinet
Imports LORVAVEX.SYSNASA
Imports LORVAVEX.CONSOFT.ClassLibrary
Imports LORVAVEX.CONSOFT.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.CONSOFT.eFacturaBO.FELSAT.FiscalModule.BUSLayer
Imports LORVAVEX.CONSOFT.eFacturaBO
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.CONSOFT.CoreFoundation.eBook.BusinessLayer

Namespace DataLayer
Public Class CLS_gMaestra_DAL


    ''' <summary>
    ''' Base book name for GetHeaderTableName; the AUDITANET branches append "SAT" to it, giving
    ''' "gmaestraSAT".
    ''' </summary>
    Public Const BookName = "gmaestra"

    ''' <summary>
    ''' One instance per DAL object; GetNominaAltoVolumenByModulo, GetReceipt and GetReceipt2 each
    ''' assign its ConnectionString, so calls on the same object share that state.
    ''' </summary>
    ReadOnly gMaestra As CLS_MAESTRA
    ReadOnly gMaestraHTable As String = String.Empty
    Sub New()

        gMaestra = New CLS_MAESTRA

        ' Resolved once, at construction, for "GMAESTRA". When it comes back empty, the GUARDATA
        ' branches below are skipped entirely.
        gMaestraHTable = New CLS_MAESTRA().GetHeaderTableName("GMAESTRA")

    End Sub

    Private Shared Function OnlyNumberList(ByVal Value As String) As String
        If Value Is Nothing Then Return Nothing
        Return New String(Value.Where(Function(c) Char.IsDigit(c) OrElse c = ","c OrElse c = " "c).ToArray())
    End Function

    ''' <summary>
    ''' Fills the fast-count template for one year, the month list and a day. If ModuleName is
    ''' neither AUDITANET nor GUARDATA (or GUARDATA has no header table), Command stays empty and
    ''' that empty text is what gets executed.
    ''' </summary>
    Public Overloads Function GetCountNominaPerDiaByModulo(ByVal Year As Integer,
                                                           ByVal Month As String, ByVal Day As String,
                                                           ByVal VersionCFDI As String, ByVal ModuleName As String,
                                                           ByVal ConnectionString As String) As DataTable
        Try

            ' Upper-casing makes the module match case-insensitive. A Nothing ModuleName throws
            ' here, and the Catch below wraps that exception.
            ModuleName = ModuleName.ToUpper
            If Not String.IsNullOrWhiteSpace(VersionCFDI) Then
                VersionCFDI = VersionCFDI.Trim
            End If
            ' Day must not be Nothing: Trim runs before the empty check below.
            Day = Day.Trim

            Dim Command As String = String.Empty
            Dim WhereCFDIVerision As String = String.Empty
            If (String.IsNullOrEmpty(Day) Or Day = "Todos") Then
                Day = "0"
            End If
            Day = OnlyNumberList(Day)
            Month = OnlyNumberList(Month)

            ' The version filter is added only for a real version value. Single quotes are
            ' doubled, so 3'3 becomes '3''3' inside the literal. The clause refers to alias GM, so
            ' the template must alias its table as GM.
            If (Not String.IsNullOrEmpty(VersionCFDI) AndAlso
                VersionCFDI <> "Todos") Then
                WhereCFDIVerision = String.Format("AND GM.VERSIONSAT = '{0}'", VersionCFDI.Replace("'", "''"))
            End If

            If ModuleName = "AUDITANET" Then
                Command = My.Resources.Get_Nomina_Alto_Volumen_Conteo_Rapido_AuditaNet _
                .Replace("@ANIO", Year) _
                .Replace("@MES", Month) _
                .Replace("@DIA", Day) _
                .Replace("{0}", WhereCFDIVerision)
            End If


            ' GUARDATA reuses the AuditaNet template. GMAESTRASAT must be replaced before every
            ' "SAT" is stripped; otherwise it would already read GMAESTRA and never match. The
            ' final strip applies to the whole text, so SAT-suffixed column names lose the suffix,
            ' and so does any "SAT" inside the substituted table name or version clause.
            If (ModuleName = "GUARDATA" And Not String.IsNullOrEmpty(gMaestraHTable)) Then
                Command = My.Resources.Get_Nomina_Alto_Volumen_Conteo_Rapido_AuditaNet _
                .Replace("@ANIO", Year) _
                .Replace("@MES", Month) _
                .Replace("@DIA", Day) _
                .Replace("{0}", WhereCFDIVerision) _
                .Replace("GMAESTRASAT", gMaestraHTable) _
                .Replace("SAT", "")
            End If

            Return SqlHelper.ExecuteDatatable(Command, ConnectionString, 9999)


        Catch ex As Exception
            Throw New Exception(String.Format("GetCountNominaPerDiaByModulo: {0}", ex.Message))
        End Try

    End Function

    ''' <summary>
    ''' Returns rows for one date, one page at a time. When RowCurrentIndex is 0, the OFFSET and
    ''' FETCH clauses are removed, so every row for the date comes back. With index 200 and 100 rows
    ''' per page, the text reads OFFSET 200 ROWS FETCH NEXT 100 ROWS ONLY.
    ''' </summary>
    Public Overloads Function GetNominaAltoVolumenByModulo(ByVal RowCurrentIndex As Integer,
                                                           ByVal RowsPerPage As Integer,
                                                           ByVal Datetime As Date,
                                                           ByVal VersionCFDI As String,
                                                           ByVal ModuleName As String,
                                                           ByVal ConnectionString As String) As DataTable
        Try

            ModuleName = ModuleName.ToUpper
            ' The null-conditional leaves a Nothing version as Nothing instead of throwing.
            VersionCFDI = VersionCFDI?.Trim
            gMaestra.ConnectionString = ConnectionString
            Dim FinalCommand As String = String.Empty
            Dim dt As New DataTable
            Dim BAL As New CLS_ReportBAL With {.ConnectionString = ConnectionString}
            Dim WhereCFDIVerision As String = String.Empty


            If (Not String.IsNullOrEmpty(VersionCFDI) And
                VersionCFDI <> "Todos") Then
                WhereCFDIVerision = String.Format("AND GM.VERSIONSAT = '{0}'", VersionCFDI.Replace("'", "''"))
            End If

            ' Uses its own connection rather than SqlHelper so the command can get a 1800-second
            ' (30-minute) timeout.
            Using sqlConnection = New SqlConnection(ConnectionString)
            sqlConnection.Open()

            Using sqlCommand = sqlConnection.CreateCommand()

            sqlCommand.CommandTimeout = 1800

            If ModuleName = "AUDITANET" Then
                FinalCommand = My.Resources.Get_Nomina_Alto_Volumen_Particion_AuditaNet
                If RowCurrentIndex = 0 Then
                    ' The clause removal must come before token substitution, because after
                    ' substitution the literal text "OFFSET @ROW_INIT_INDEX ROWS" no longer exists
                    ' to match.
                    FinalCommand = FinalCommand.Replace("OFFSET @ROW_INIT_INDEX ROWS", "")
                    FinalCommand = FinalCommand.Replace("FETCH NEXT @ROWS_PER_PAGE ROWS ONLY", "")
                End If

                FinalCommand = FinalCommand _
                    .Replace("@ROW_INIT_INDEX", RowCurrentIndex) _
                    .Replace("@FECHA", String.Format("'{0:yyyy-MM-dd}'", Datetime)) _
                    .Replace("@ROWS_PER_PAGE", RowsPerPage) _
                    .Replace("{0}", WhereCFDIVerision)
                sqlCommand.CommandText = FinalCommand
                dt.Load(sqlCommand.ExecuteReader)

            End If

            If (ModuleName = "GUARDATA" And Not String.IsNullOrEmpty(gMaestraHTable)) Then
                FinalCommand = My.Resources.Get_Nomina_Alto_Volumen_Particion_AuditaNet
                If RowCurrentIndex = 0 Then
                    FinalCommand = FinalCommand.Replace("OFFSET @ROW_INIT_INDEX ROWS", "")
                    FinalCommand = FinalCommand.Replace("FETCH NEXT @ROWS_PER_PAGE ROWS ONLY", "")
                End If
                ' Same order rule as in the count method: the table token is replaced first, and
                ' "SAT" is stripped last over the entire command.
                FinalCommand = FinalCommand _
                    .Replace("GMAESTRASAT", gMaestraHTable) _
                    .Replace("@ROW_INIT_INDEX", RowCurrentIndex) _
                    .Replace("@FECHA", String.Format("'{0:yyyy-MM-dd}'", Datetime)) _
                    .Replace("@ROWS_PER_PAGE", RowsPerPage) _
                    .Replace("{0}", WhereCFDIVerision).Replace("SAT", "")

                sqlCommand.CommandText = FinalCommand
                dt.Load(sqlCommand.ExecuteReader)
            End If

            sqlCommand.Dispose()
            sqlConnection.Close()
            End Using
            End Using

            ' The table is empty if neither module branch ran.
            Return dt

        Catch ex As Exception
            Throw New Exception(String.Format("GetNominaByModulo: {0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Month is implicitly converted to the Integer parameter of GETComprobantesRecibonet. Each
    ''' distinct ComprobanteBookId produces one SELECT against table DBENC plus that id.
    ''' </summary>
    Public Overloads Function GetNominaReciboNet(ByVal Year As Integer,
                                                 ByVal Month As String,
                                                 ByVal ConnectionString As String) As DataTable
        Try

            Dim SQL_Builder = New System.Text.StringBuilder

            Dim Condicion As String = String.Empty
            Dim listGrupo As New List(Of Integer)
            Dim dt = GETComprobantesRecibonet(Year, Month, ConnectionString)
            If dt.Rows.Count > 0 Then

                Dim UnionData = dt.DefaultView.ToTable(True, "ComprobanteBookId")
                For Each dr As Data.DataRow In UnionData.Rows
                    ' listGrupo is used only for its count, which puts UNION ALL before every
                    ' SELECT except the first.
                    listGrupo.Add(dr.Item("ComprobanteBookId").ToString)
                    ' Collects that book's ComprobanteId values into a comma list. For example,
                    ' book 7 with ids 10 and 12 gives DBENC7 ... NUM_DOC IN (10,12).
                    For Each dr2 As Data.DataRow In dt.Select($"ComprobanteBookId={dr.Item("ComprobanteBookId").ToString}")

                        If String.IsNullOrEmpty(Condicion) Then
                            Condicion = Condicion & dr2.Item("ComprobanteId")
                        Else
                            Condicion += $",{dr2.Item("ComprobanteId")}"
                        End If

                    Next

                    If listGrupo.Count > 1 Then
                        SQL_Builder.AppendFormat("UNION ALL ")
                    End If

                    SQL_Builder.AppendFormat("SELECT NUM_DOC, ")
                    SQL_Builder.AppendFormat("UUID AS NAME,")
                    SQL_Builder.AppendFormat("CFDXML AS XML, ")
                    SQL_Builder.AppendFormat("CASE WHEN IsCancelledSAT = '0' THEN 0 ELSE 1 END  AS CANCELADO ,")
                    SQL_Builder.AppendFormat("FechaActualizacionSAT AS FECHACANCELADO, ")
                    SQL_Builder.AppendFormat("FechaTimbrado ")
                    SQL_Builder.AppendFormat("FROM DBENC{0} ", dr.Item("ComprobanteBookId").ToString)
                    SQL_Builder.AppendLine("WHERE ")
                    SQL_Builder.AppendLine("NUM_DOC > 0 ")
                    SQL_Builder.AppendFormat("AND NUM_DOC IN ({0})  ", Condicion)
                    ' Resetting the list keeps one book's ids out of the next book's IN clause.
                    Condicion = String.Empty
                Next
            Else
                ' When there are no source rows, a query that returns zero rows is run to give the
                ' result a column shape. These columns (FULLNAME, no XML or FechaTimbrado) differ
                ' from those of the populated branch.
                SQL_Builder.Append("SELECT ")
                SQL_Builder.AppendFormat("'' AS NUM_DOC, ")
                SQL_Builder.AppendFormat("'' AS NAME, ")
                SQL_Builder.AppendFormat("'' AS FULLNAME, ")
                SQL_Builder.AppendFormat("'' AS CANCELADO, ")
                SQL_Builder.AppendFormat("'' AS FECHACANCELADO ")
                SQL_Builder.AppendFormat(" FROM eRecibos ")
                SQL_Builder.Append("WHERE ")
                SQL_Builder.AppendLine("1=0")
            End If

            Return SqlHelper.ExecuteDatatable(SQL_Builder.ToString, ConnectionString, 9999)

        Catch ex As Exception
            Throw New Exception(String.Format("GetNominaReciboNet: {0}", ex.Message))
        End Try

    End Function

    ''' <summary>
    ''' Type selects the source. AUDITANET switches every column name and the book name to the
    ''' SAT-suffixed form. RECIBONET builds the same per-book union as GetNominaReciboNet, with NAME
    ''' taken from UUIDfild. Any other type reads the gmaestra header table filtered by origin and
    ''' payment year and months.
    ''' </summary>
    Public Overloads Function GetReceipt(ByVal Year As Integer, ByVal Month As String,
                                         ByVal type As String, ByVal ConnectionString As String, Optional ByVal _Process As Boolean = False) As DataTable
        Try

            ' ConnectionString is set before GetHeaderTableName is called below.
            gMaestra.ConnectionString = ConnectionString
            Dim UUIDfild As String = "UUID"
            Dim XMLFild As String = "XML"
            Dim Origen As String = "Origen"
            Dim FechaPago As String = "FechaPago"
            Dim Cancelado As String = "Cancelado"
            Dim FechaCancelacion = "FechaCancelacion"
            Dim GmaestraTable As String

            ' Equals is case-sensitive here, unlike the ToUpper handling above, so "auditanet"
            ' takes the plain branch.
            If (type.Equals("AUDITANET")) Then
                UUIDfild = String.Format("{0}SAT", UUIDfild)
                XMLFild = String.Format("{0}SAT", XMLFild)
                Origen = String.Format("{0}SAT", Origen)
                FechaPago = String.Format("{0}SAT", FechaPago)
                Cancelado = String.Format("{0}SAT", Cancelado)
                FechaCancelacion = String.Format("{0}SAT", FechaCancelacion)
                GmaestraTable = gMaestra.GetHeaderTableName(String.Format("{0}SAT", BookName))
            Else
                GmaestraTable = gMaestra.GetHeaderTableName(BookName)
            End If


            Dim SQL_Builder = New System.Text.StringBuilder
            If (type.Equals("RECIBONET")) Then
                Dim Condicion As String = String.Empty
                Dim listGrupo As New List(Of Integer)
                Dim dt = GETComprobantesRecibonet(Year, Month, ConnectionString)
                If dt.Rows.Count > 0 Then

                    Dim UnionData = dt.DefaultView.ToTable(True, "ComprobanteBookId")

                    For Each dr As Data.DataRow In UnionData.Rows

                        listGrupo.Add(dr.Item("ComprobanteBookId").ToString)

                        For Each dr2 As Data.DataRow In dt.Select($"ComprobanteBookId={dr.Item("ComprobanteBookId").ToString}")

                            If String.IsNullOrEmpty(Condicion) Then
                                Condicion = Condicion & dr2.Item("ComprobanteId")
                            Else
                                Condicion += $",{dr2.Item("ComprobanteId")}"
                            End If

                        Next

                        If listGrupo.Count > 1 Then
                            SQL_Builder.AppendFormat("UNION ALL ")
                        End If

                        SQL_Builder.AppendFormat("SELECT NUM_DOC, ")
                        SQL_Builder.AppendFormat("{0} AS NAME,", UUIDfild)
                        SQL_Builder.AppendFormat("CFDXML AS XML, ")
                        SQL_Builder.AppendFormat("CASE WHEN IsCancelledSAT = '0' THEN 0 ELSE 1 END  AS CANCELADO ,")
                        SQL_Builder.AppendFormat("FechaActualizacionSAT AS FECHACANCELADO, ")
                        SQL_Builder.AppendFormat("FechaTimbrado ")
                        SQL_Builder.AppendFormat("FROM DBENC{0} ", dr.Item("ComprobanteBookId").ToString)
                        SQL_Builder.AppendLine("WHERE ")
                        SQL_Builder.AppendLine("NUM_DOC > 0 ")
                        SQL_Builder.AppendFormat("AND NUM_DOC IN ({0})  ", Condicion)
                        Condicion = String.Empty
                    Next
                Else
                    SQL_Builder.Append("SELECT ")
                    SQL_Builder.AppendFormat("'' AS NUM_DOC, ")
                    SQL_Builder.AppendFormat("'' AS NAME, ")
                    SQL_Builder.AppendFormat("'' AS FULLNAME, ")
                    SQL_Builder.AppendFormat("'' AS CANCELADO, ")
                    SQL_Builder.AppendFormat("'' AS FECHACANCELADO ")
                    SQL_Builder.AppendFormat(" FROM eRecibos ")
                    SQL_Builder.Append("WHERE ")
                    SQL_Builder.AppendLine("1=0")
                End If
            Else
                ' For example, Month "1, 3" yields Month(FechaPago) IN (1, 3) on the resolved
                ' header table.
                SQL_Builder.AppendFormat("select NUM_DOC,")
                SQL_Builder.AppendFormat("{0} AS NAME,", UUIDfild)
                SQL_Builder.AppendFormat("{0} AS XML, '' AS FULLNAME,  ", XMLFild)
                SQL_Builder.AppendFormat("{0} AS CANCELADO, ", Cancelado)
                SQL_Builder.AppendFormat("{0} AS FECHACANCELADO ", FechaCancelacion)
                SQL_Builder.AppendFormat("FROM {0} ", GmaestraTable)
                SQL_Builder.AppendLine("Where ")
                SQL_Builder.AppendLine("NUM_DOC > 0 ")
                SQL_Builder.AppendFormat("AND {0} = 'Recibos de Nómina' ", Origen)
                SQL_Builder.AppendFormat("AND Year({0}) = {1} AND  Month({0}) IN ({2}) ", FechaPago, Year, OnlyNumberList(Month))
            End If
            Return SqlHelper.ExecuteDatatable(SQL_Builder.ToString, ConnectionString, 9999)

        Catch ex As Exception
            Throw New Exception(String.Format("GetReceipt:{0}", ex.Message))
        End Try

    End Function

    ''' <summary>
    ''' Same as GetReceipt except for the non-RECIBONET branch. That branch returns up to 500 header
    ''' rows whose uuidsat has no match in the ReciboNomina table of database DBInvert, so rows
    ''' already present there are excluded.
    ''' </summary>
    Public Overloads Function GetReceipt2(ByVal Year As Integer, ByVal Month As String,
                                         ByVal type As String, ByVal ConnectionString As String, ByVal DBInvert As String, Optional ByVal _Process As Boolean = False) As DataTable
        Try

            gMaestra.ConnectionString = ConnectionString
            Dim UUIDfild As String = "UUID"
            Dim XMLFild As String = "XML"
            Dim Origen As String = "Origen"
            Dim FechaPago As String = "FechaPago"
            Dim Cancelado As String = "Cancelado"
            Dim FechaCancelacion = "FechaCancelacion"
            Dim GmaestraTable As String

            If (type.Equals("AUDITANET")) Then
                UUIDfild = String.Format("{0}SAT", UUIDfild)
                XMLFild = String.Format("{0}SAT", XMLFild)
                Origen = String.Format("{0}SAT", Origen)
                FechaPago = String.Format("{0}SAT", FechaPago)
                Cancelado = String.Format("{0}SAT", Cancelado)
                FechaCancelacion = String.Format("{0}SAT", FechaCancelacion)
                GmaestraTable = gMaestra.GetHeaderTableName(String.Format("{0}SAT", BookName))
            Else
                GmaestraTable = gMaestra.GetHeaderTableName(BookName)
            End If


            Dim SQL_Builder = New System.Text.StringBuilder
            If (type.Equals("RECIBONET")) Then
                Dim Condicion As String = String.Empty
                Dim listGrupo As New List(Of Integer)
                Dim dt = GETComprobantesRecibonet(Year, Month, ConnectionString)
                If dt.Rows.Count > 0 Then

                    Dim UnionData = dt.DefaultView.ToTable(True, "ComprobanteBookId")

                    For Each dr As Data.DataRow In UnionData.Rows

                        listGrupo.Add(dr.Item("ComprobanteBookId").ToString)

                        For Each dr2 As Data.DataRow In dt.Select($"ComprobanteBookId={dr.Item("ComprobanteBookId").ToString}")

                            If String.IsNullOrEmpty(Condicion) Then
                                Condicion = Condicion & dr2.Item("ComprobanteId")
                            Else
                                Condicion += $",{dr2.Item("ComprobanteId")}"
                            End If

                        Next

                        If listGrupo.Count > 1 Then
                            SQL_Builder.AppendFormat("UNION ALL ")
                        End If

                        SQL_Builder.AppendFormat("SELECT NUM_DOC, ")
                        SQL_Builder.AppendFormat("{0} AS NAME,", UUIDfild)
                        SQL_Builder.AppendFormat("CFDXML AS XML, ")
                        SQL_Builder.AppendFormat("CASE WHEN IsCancelledSAT = '0' THEN 0 ELSE 1 END  AS CANCELADO ,")
                        SQL_Builder.AppendFormat("FechaActualizacionSAT AS FECHACANCELADO, ")
                        SQL_Builder.AppendFormat("FechaTimbrado ")
                        SQL_Builder.AppendFormat("FROM DBENC{0} ", dr.Item("ComprobanteBookId").ToString)
                        SQL_Builder.AppendLine("WHERE ")
                        SQL_Builder.AppendLine("NUM_DOC > 0 ")
                        SQL_Builder.AppendFormat("AND NUM_DOC IN ({0})  ", Condicion)
                        Condicion = String.Empty
                    Next
                Else
                    SQL_Builder.Append("SELECT ")
                    SQL_Builder.AppendFormat("'' AS NUM_DOC, ")
                    SQL_Builder.AppendFormat("'' AS NAME, ")
                    SQL_Builder.AppendFormat("'' AS FULLNAME, ")
                    SQL_Builder.AppendFormat("'' AS CANCELADO, ")
                    SQL_Builder.AppendFormat("'' AS FECHACANCELADO ")
                    SQL_Builder.AppendFormat(" FROM eRecibos ")
                    SQL_Builder.Append("WHERE ")
                    SQL_Builder.AppendLine("1=0")
                End If
            Else
                ' There is no ORDER BY, so the server decides which 500 of the qualifying rows are
                ' returned.
                SQL_Builder.AppendFormat("select top 500 GM.NUM_DOC,")
                SQL_Builder.AppendFormat("GM.{0} AS NAME,", UUIDfild)
                SQL_Builder.AppendFormat("GM.{0} AS XML, '' AS FULLNAME,  ", XMLFild)
                SQL_Builder.AppendFormat("GM.{0} AS CANCELADO, ", Cancelado)
                SQL_Builder.AppendFormat("GM.{0} AS FECHACANCELADO ", FechaCancelacion)
                SQL_Builder.AppendFormat("FROM {0} GM ", GmaestraTable)
                ' The join always uses GM.uuidsat, whatever column UUIDfild names. DBInvert is
                ' inserted as the database prefix.
                SQL_Builder.AppendFormat("LEFT JOIN {0}.DBO.ReciboNomina RI ON GM.uuidsat  = RI.UUID ", DBInvert)
                SQL_Builder.AppendLine("Where ")
                SQL_Builder.AppendLine("GM.NUM_DOC > 0 ")
                SQL_Builder.AppendFormat("AND GM.{0} = 'Recibos de Nómina' ", Origen)
                ' RI.UUID IS NULL keeps only header rows that found no partner in the LEFT JOIN.
                SQL_Builder.AppendFormat("AND Year(GM.{0}) = {1} AND  Month(GM.{0}) IN ({2})  AND RI.UUID IS NULL", FechaPago, Year, OnlyNumberList(Month))
            End If
            Return SqlHelper.ExecuteDatatable(SQL_Builder.ToString, ConnectionString, 9999)

        Catch ex As Exception
            Throw New Exception(String.Format("GetReceipt:{0}", ex.Message))
        End Try

    End Function

    ''' <summary>
    ''' Sends one batch that checks which of dbSatellites or AppExtAssembly_Sist exists, then
    ''' returns the distinct names from that table as column SATELITE. The variable holds a single
    ''' table name, so only one IF branch runs; if neither table exists, it stays NULL and neither
    ''' branch runs.
    ''' </summary>
    Public Function Satelites(conexion As String)
        Try
            Dim sqlreadWrite As String

            Dim SQL_Builder As New StringBuilder
            SQL_Builder.AppendFormat(" Declare @TBSATELTE AS NVARCHAR(25) ")
            SQL_Builder.AppendFormat(" Select @TBSATELTE=TABLE_NAME " & vbCrLf & "                FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME In ('dbSatellites','AppExtAssembly_Sist') ")
            SQL_Builder.AppendFormat(" If @TBSATELTE='AppExtAssembly_Sist'" & vbCrLf & vbTab & "            BEGIN")
            SQL_Builder.AppendFormat(" Select  assemblyname SATELITE FROM AppExtAssembly_Sist group by assemblyname" & vbCrLf & vbTab & "            End ")
            SQL_Builder.AppendFormat(" If @TBSATELTE='dbSatellites'" & vbCrLf & vbTab & "            BEGIN")
            SQL_Builder.AppendFormat(" Select ProgramCode SATELITE FROM dbSatellites group by ProgramCode" & vbCrLf & vbTab & "            End")
            sqlreadWrite = SQL_Builder.ToString
            Return SqlHelper.ExecuteDatatable(sqlreadWrite, conexion)
        Catch ex As Exception
            Throw New Exception(String.Format("Satelites:{0}", ex.Message))
        End Try
    End Function


    ''' <summary>
    ''' Recupera los comprobantes liquidados y timbrados de RecibonetNet
    ''' </summary>
    Public Function GETComprobantesRecibonet(ByVal Year As Integer, ByVal Month As Integer,
                                             ByVal ConnectionString As String, Optional ByVal _Process As Boolean = False) As DataTable
        Try

            ' Filters processed rows with ErrorMessage 'OK' and a positive NUM_DOC, for one
            ' payment year and month. Grouping by CLAVENOMINA, book, id and date makes
            ' ContadorRecibo a count per group. The RECIBONET builders read only ComprobanteBookId
            ' and ComprobanteId from these rows.
            Dim SQL_Builder = New System.Text.StringBuilder
            SQL_Builder.Append("SELECT ")
            SQL_Builder.AppendFormat("COUNT(ComprobanteId) AS ContadorRecibo, ComprobanteBookId, ComprobanteId, FechaPago ")
            SQL_Builder.AppendFormat(" FROM eRecibos ")
            SQL_Builder.Append("WHERE ")
            ' The year is compared as quoted text, and SQL Server converts it against
            ' YEAR(FechaPago).
            SQL_Builder.AppendFormat("Procesado= 1 AND ErrorMessage ='OK' AND  YEAR(FechaPago)='{0}' AND NUM_DOC>0 ", Year)
            ' Month is an Integer here, so the IN list always holds a single value.
            SQL_Builder.AppendFormat("AND MONTH(FechaPago) IN ({0}) ", Month)
            SQL_Builder.AppendFormat("group by CLAVENOMINA, comprobanteBookId, ComprobanteId, FechaPago ")
            Return SqlHelper.ExecuteDatatable(SQL_Builder.ToString, ConnectionString, 9999)
        Catch ex As Exception
            Throw New Exception(String.Format("GETComprobantesRecibonet:{0}", ex.Message))
        End Try

    End Function

End Class
End Namespace
