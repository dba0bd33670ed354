' Reads payroll receipt data for one issuer RFC and year and shapes it into tables for a viewer
' that compares SAT-side totals with payroll totals, and it also registers two report definitions
' for that viewer. Most methods build T-SQL text in a StringBuilder and run it on
' CONFIG.SystemConnectionString. The RFC goes inside quotes with its apostrophes doubled, and the
' integer year or month is written as bare digits. Each query that reads receipts reaches them the
' same way: ReciboNomina_INV joins ComplementoNomina_INV on IdReciboNomina = Num_Doc, and each
' complement joins its perception, deduction or other-payment rows on IdComplementoNomina =
' NUM_DOC. Which perception or deduction types and which regimes count is read at run time from
' ReglasConceptosVisor rows, whose comma lists are split by dbo.UTILFN_SPLIT. The class keeps no
' state beyond its two table-name constants.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Imports System.Text

Namespace DataLayer
''' <summary>
''' Holds only constants. Each method builds and runs its own batch, and none keeps a connection or
''' a result between calls.
''' </summary>
Public Class CLS_VisorSatNomina_DAL

    ''' <summary>
    ''' Name of the SAT-side detail table. GetIdBitacora reads it, GetData joins it and DeleteFrom
    ''' marks it. It is spliced into SQL text unquoted, so it must stay a plain identifier.
    ''' </summary>
    Public Const BooKName As String = "DetalleVisorSATNomina"
    ''' <summary>
    ''' Name of the payroll-side detail table that drives GetData. Its rows decide which Clave
    ''' values appear, and the SAT table is only joined to them.
    ''' </summary>
    Public Const BooKNameNomina As String = "DetalleVisorNomina"

    ''' <summary>
    ''' Returns a one-row, one-column table with the highest Bitacora in the SAT detail table.
    ''' ISNULL replaces the NULL that MAX gives over an empty table, so the single cell is never
    ''' DBNull. An empty table gives 0, and a table whose largest Bitacora is 14 gives 14.
    ''' </summary>
    Public Function GetIdBitacora() As DataTable

        Try


            Dim lcString As New Text.StringBuilder
            lcString.AppendLine("select ")
            ' The {0} placeholder appears twice so the alias equals the column name, and the cell
            ' can be read by the name Bitacora.
            lcString.AppendFormat("isnull(max({0}),0) as {0} ", "Bitacora")
            lcString.AppendFormat("FROM {0}", BooKName)


            Dim lrDt As DataTable = SqlHelper.ExecuteDatatable(lcString.ToString, CONFIG.SystemConnectionString)

            Return lrDt

        Catch ex As Exception

            ' Only the message text is carried over, prefixed with the method name. The caught
            ' exception is not attached as InnerException.
            Throw New Exception(String.Format("GetIdBitacora:{0}", ex.Message))

        End Try


    End Function

    ''' <summary>
    ''' Returns one row per payroll concept of DetalleVisorNomina for one RFC and Periodo. Each row
    ''' gives the Total and the twelve monthly amounts three ways: the SAT value, the absolute
    ''' payroll value and their difference. It also carries the PADRE column of the matching
    ''' ReglasConceptosVisor rule. The filtering, pruning and rule join run as one server batch
    ''' through the temporary table #RESULTADOS.
    ''' </summary>
    Public Function GetData(RFC As String, Periodo As Integer) As DataTable

        Try


            Dim lcString As New StringBuilder
            ' DISTINCT folds identical rows that the left join can produce. Rows that differ in
            ' any SAT amount stay separate.
            lcString.AppendLine("SELECT distinct ")
            lcString.AppendFormat("{0}.{1},", BooKNameNomina, "NUM_DOC")
            lcString.AppendFormat("{0}.{1},", BooKNameNomina, "Clave")
            lcString.AppendFormat("{0}.{1},", BooKNameNomina, "Dependencia")
            lcString.AppendFormat("{0}.{1},", BooKNameNomina, "Concepto")
            ' Every month repeats the same triple under one naming scheme: X_SAT for the SAT
            ' value, X for the payroll value and X_DIF for SAT minus the absolute payroll value.
            ' Callers find columns by these names, so adding or renaming a month must keep the
            ' pattern.
            lcString.AppendFormat("CAST({0}.{1} AS DECIMAL(18,2)) AS {1}_SAT,", BooKName, "Total")
            lcString.AppendFormat("CAST(ABS({0}.{1}) AS DECIMAL(18,2)) AS {1},", BooKNameNomina, "Total")
            ' ABS makes the payroll side's sign irrelevant, and both sides are rounded to two
            ' decimals before subtracting. Example: SAT 1500.00 and payroll -1199.996 give
            ' 1500.00, 1200.00 and a difference of 300.00. When no SAT row joined, the SAT column
            ' is NULL and so is the difference.
            lcString.AppendFormat("CAST({0}.{2} AS DECIMAL(18,2)) - CAST(ABS({1}.{2}) AS DECIMAL(18,2)) AS {2}_DIF,", BooKName, BooKNameNomina, "Total")
            lcString.AppendFormat("CAST({0}.{1} AS DECIMAL(18,2)) AS {1}_SAT,", BooKName, "Enero")
            lcString.AppendFormat("CAST(ABS({0}.{1}) AS DECIMAL(18,2)) AS {1},", BooKNameNomina, "Enero")
            lcString.AppendFormat("CAST({0}.{2} AS DECIMAL(18,2)) - CAST(ABS({1}.{2}) AS DECIMAL(18,2)) AS {2}_DIF,", BooKName, BooKNameNomina, "Enero")
            lcString.AppendFormat("CAST({0}.{1} AS DECIMAL(18,2)) AS {1}_SAT,", BooKName, "Febrero")
            lcString.AppendFormat("CAST(ABS({0}.{1}) AS DECIMAL(18,2)) AS {1},", BooKNameNomina, "Febrero")
            lcString.AppendFormat("CAST({0}.{2} AS DECIMAL(18,2)) - CAST(ABS({1}.{2}) AS DECIMAL(18,2)) AS {2}_DIF,", BooKName, BooKNameNomina, "Febrero")
            lcString.AppendFormat("CAST({0}.{1} AS DECIMAL(18,2)) AS {1}_SAT,", BooKName, "Marzo")
            lcString.AppendFormat("CAST(ABS({0}.{1}) AS DECIMAL(18,2)) AS {1},", BooKNameNomina, "Marzo")
            lcString.AppendFormat("CAST({0}.{2} AS DECIMAL(18,2)) - CAST(ABS({1}.{2}) AS DECIMAL(18,2)) AS {2}_DIF,", BooKName, BooKNameNomina, "Marzo")
            lcString.AppendFormat("CAST({0}.{1} AS DECIMAL(18,2)) AS {1}_SAT,", BooKName, "Abril")
            lcString.AppendFormat("CAST(ABS({0}.{1}) AS DECIMAL(18,2)) AS {1},", BooKNameNomina, "Abril")
            lcString.AppendFormat("CAST({0}.{2} AS DECIMAL(18,2)) - CAST(ABS({1}.{2}) AS DECIMAL(18,2)) AS {2}_DIF,", BooKName, BooKNameNomina, "Abril")
            lcString.AppendFormat("CAST({0}.{1} AS DECIMAL(18,2)) AS {1}_SAT,", BooKName, "Mayo")
            lcString.AppendFormat("CAST(ABS({0}.{1}) AS DECIMAL(18,2)) AS {1},", BooKNameNomina, "Mayo")
            lcString.AppendFormat("CAST({0}.{2} AS DECIMAL(18,2)) - CAST(ABS({1}.{2}) AS DECIMAL(18,2)) AS {2}_DIF,", BooKName, BooKNameNomina, "Mayo")
            lcString.AppendFormat("CAST({0}.{1} AS DECIMAL(18,2)) AS {1}_SAT,", BooKName, "Junio")
            lcString.AppendFormat("CAST(ABS({0}.{1}) AS DECIMAL(18,2)) AS {1},", BooKNameNomina, "Junio")
            lcString.AppendFormat("CAST({0}.{2} AS DECIMAL(18,2)) - CAST(ABS({1}.{2}) AS DECIMAL(18,2)) AS {2}_DIF,", BooKName, BooKNameNomina, "Junio")
            lcString.AppendFormat("CAST({0}.{1} AS DECIMAL(18,2)) AS {1}_SAT,", BooKName, "Julio")
            lcString.AppendFormat("CAST(ABS({0}.{1}) AS DECIMAL(18,2)) AS {1},", BooKNameNomina, "Julio")
            lcString.AppendFormat("CAST({0}.{2} AS DECIMAL(18,2)) - CAST(ABS({1}.{2}) AS DECIMAL(18,2)) AS {2}_DIF,", BooKName, BooKNameNomina, "Julio")
            lcString.AppendFormat("CAST({0}.{1} AS DECIMAL(18,2)) AS {1}_SAT,", BooKName, "Agosto")
            lcString.AppendFormat("CAST(ABS({0}.{1}) AS DECIMAL(18,2)) AS {1},", BooKNameNomina, "Agosto")
            lcString.AppendFormat("CAST({0}.{2} AS DECIMAL(18,2)) - CAST(ABS({1}.{2}) AS DECIMAL(18,2)) AS {2}_DIF,", BooKName, BooKNameNomina, "Agosto")
            lcString.AppendFormat("CAST({0}.{1} AS DECIMAL(18,2)) AS {1}_SAT,", BooKName, "Septiembre")
            lcString.AppendFormat("CAST(ABS({0}.{1}) AS DECIMAL(18,2)) AS {1},", BooKNameNomina, "Septiembre")
            lcString.AppendFormat("CAST({0}.{2} AS DECIMAL(18,2)) - CAST(ABS({1}.{2}) AS DECIMAL(18,2)) AS {2}_DIF,", BooKName, BooKNameNomina, "Septiembre")
            lcString.AppendFormat("CAST({0}.{1} AS DECIMAL(18,2)) AS {1}_SAT,", BooKName, "Octubre")
            lcString.AppendFormat("CAST(ABS({0}.{1}) AS DECIMAL(18,2)) AS {1},", BooKNameNomina, "Octubre")
            lcString.AppendFormat("CAST({0}.{2} AS DECIMAL(18,2)) - CAST(ABS({1}.{2}) AS DECIMAL(18,2)) AS {2}_DIF,", BooKName, BooKNameNomina, "Octubre")
            lcString.AppendFormat("CAST({0}.{1} AS DECIMAL(18,2)) AS {1}_SAT,", BooKName, "Noviembre")
            lcString.AppendFormat("CAST(ABS({0}.{1}) AS DECIMAL(18,2)) AS {1},", BooKNameNomina, "Noviembre")
            lcString.AppendFormat("CAST({0}.{2} AS DECIMAL(18,2)) - CAST(ABS({1}.{2}) AS DECIMAL(18,2)) AS {2}_DIF,", BooKName, BooKNameNomina, "Noviembre")
            lcString.AppendFormat("CAST({0}.{1} AS DECIMAL(18,2)) AS {1}_SAT,", BooKName, "Diciembre")
            lcString.AppendFormat("CAST(ABS({0}.{1}) AS DECIMAL(18,2)) AS {1},", BooKNameNomina, "Diciembre")
            ' The last column has no trailing comma because INTO follows directly.
            lcString.AppendFormat("CAST({0}.{2} AS DECIMAL(18,2)) - CAST(ABS({1}.{2}) AS DECIMAL(18,2)) AS {2}_DIF ", BooKName, BooKNameNomina, "Diciembre")
            ' SELECT ... INTO creates #RESULTADOS with the columns and types of this select list.
            ' That is why the DELETE and final SELECT can use aliases such as Total_SAT.
            lcString.AppendFormat("INTO #RESULTADOS ")
            lcString.AppendFormat("FROM {0} ", BooKNameNomina)
            ' LEFT JOIN keeps every qualifying payroll row even without a SAT partner. A match
            ' needs Clave, RFC and Periodo to agree on both sides.
            lcString.AppendFormat("LEFT JOIN {0} ON {0}.{1} = {2}.{1} AND {0}.{3} = {2}.{3}  AND {0}.{4} = {2}.{4} ", BooKName, "Clave", BooKNameNomina, "RFC", "Periodo")
            lcString.AppendLine("WHERE ")
            ' Only payroll rows with positive NUM_DOC and positive CLAVE take part. Doubling
            ' single quotes keeps an RFC that contains an apostrophe inside its literal. Periodo
            ' is an Integer, so it is written as digits.
            lcString.AppendFormat("{0}.NUM_DOC > 0 ", BooKNameNomina)
            lcString.AppendFormat("and {0}.{1} = '{2}' ", BooKNameNomina, "RFC", Replace(RFC, "'", "''"))
            lcString.AppendFormat("AND {0}.{1} = {2} ", BooKNameNomina, "Periodo", Periodo)
            lcString.AppendFormat("AND {0}.CLAVE > 0 ", BooKNameNomina)
            ' The count covers the whole SAT table, not just this RFC and Periodo. If the table
            ' holds any row at all, payroll rows with no SAT match are removed. Only when it is
            ' completely empty do those rows stay, with NULL SAT and difference columns. Example:
            ' if the SAT table has rows only for another RFC, this RFC's unmatched rows are
            ' deleted and the result may be empty.
            lcString.AppendFormat("IF (SELECT COUNT(*) FROM {0})>0 BEGIN ", BooKName)
            lcString.AppendFormat(" DELETE FROM #RESULTADOS WHERE Total_SAT IS NULL ")
            lcString.AppendFormat("END ")
            ' The inner join keeps only concepts that have a rule row for the requested Periodo.
            ' Periodo is not a column of #RESULTADOS, so here it refers to the rule table. A Clave
            ' with two rule rows in that period yields two output rows.
            lcString.AppendFormat(" SELECT #RESULTADOS.*,ReglasConceptosVisor.PADRE AS [PADRE] FROM #RESULTADOS INNER JOIN ReglasConceptosVisor ON #RESULTADOS.Clave=ReglasConceptosVisor.Clave AND Periodo={0} ", Periodo)
            ' The drop follows the final SELECT, so the result set is already produced when the
            ' temporary table goes away.
            lcString.AppendFormat(" DROP TABLE #RESULTADOS ")

            Dim dt = SqlHelper.ExecuteDatatable(lcString.ToString, CONFIG.SystemConnectionString, 99999)


            Return dt

        Catch ex As Exception

            ' Errors are rethrown with only their message. Unlike GetIdBitacora, no method name is
            ' added.
            Throw New Exception(String.Format("{0}", ex.Message))

        End Try

    End Function

    ''' <summary>
    ''' Lists each employee number paid by the issuer RFC in year Periodo, together with the payment
    ''' month, from non-cancelled receipts only. GROUP BY turns repeated payments into one row per
    ''' employee and month, so counting rows per month gives the distinct employees paid that month.
    ''' Example: employee 15 paid twice in March and once in April yields rows (15, 3) and (15, 4).
    ''' </summary>
    Public Function GetNumTrab(RFC As String, Periodo As Integer) As DataTable

        Try

            Dim lcString As New StringBuilder
            lcString.AppendLine("SELECT ")
            lcString.AppendFormat("COMPLEMENTO.{0}, ", "NumEmpleado")
            ' The month number comes back under the name FechaPago, so that column holds 1 to 12,
            ' not a date.
            lcString.AppendFormat("Month(COMPLEMENTO.{0}) as {0} ", "FechaPago")
            lcString.AppendFormat("FROM {0} AS RECIBONOMINA ", "ReciboNomina_INV")
            lcString.AppendFormat("INNER JOIN {0} AS COMPLEMENTO ON COMPLEMENTO.{1} = RECIBONOMINA.{2} ", "ComplementoNomina_INV", "IdReciboNomina", "Num_Doc")
            lcString.AppendLine("WHERE ")
            lcString.AppendFormat("YEAR(COMPLEMENTO.{0}) = {1} ", "FechaPago", Periodo)
            lcString.AppendFormat("AND RECIBONOMINA.{0} = '{1}' ", "EmisorRFC", Replace(RFC, "'", "''"))
            lcString.AppendFormat("AND RECIBONOMINA.{0} = 0 ", "Cancelado")
            lcString.AppendFormat("GROUP BY COMPLEMENTO.{0}, Month(COMPLEMENTO.{1})", "NumEmpleado", "FechaPago")

            Dim dt = SqlHelper.ExecuteDatatable(lcString.ToString, CONFIG.SystemConnectionString)


            Return dt

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sums exempt and taxable perception amounts per payment month and regime for the RFC and
    ''' year. Only perception types listed in the Condicion of the ReglasConceptosVisor row with
    ''' Clave 51 are kept.
    ''' </summary>
    Public Function GetPercepciones(RFC As String, Periodo As Integer) As DataTable

        Try
            Dim lcString As New StringBuilder
            lcString.AppendLine("DECLARE @CONDICION NVARCHAR(MAX) ")
            ' A SELECT assignment leaves @CONDICION NULL when no rule row has Clave 51. If several
            ' rows match, the variable keeps the value of the last row read, and no order is
            ' given.
            lcString.AppendFormat("SELECT @CONDICION = CONDICION FROM {0} WHERE CLAVE = 51 ", "ReglasConceptosVisor")
            lcString.AppendLine("SELECT ")
            lcString.AppendFormat("MONTH(COMPLEMENTO.{0}) AS {0},", "FechaPago")
            lcString.AppendFormat("COMPLEMENTO.{0},", "TipoRegimen")
            lcString.AppendFormat("SUM(PERCEPCION.{0}) AS {0},", "ImporteExento")
            lcString.AppendFormat("SUM(PERCEPCION.{0}) AS {0} ", "ImporteGravado")
            lcString.AppendFormat("FROM {0} AS RECIBO ", "ReciboNomina_INV")
            lcString.AppendFormat("INNER JOIN {0} AS COMPLEMENTO ON COMPLEMENTO.{1} = RECIBO.{2} ", "ComplementoNomina_INV", "IdReciboNomina", "Num_Doc")
            lcString.AppendFormat("INNER JOIN {0} AS PERCEPCION ON PERCEPCION.{1} = COMPLEMENTO.{2} ", "PercepcionesNomina_INV", "IdComplementoNomina", "NUM_DOC")
            lcString.AppendLine("WHERE ")
            lcString.AppendFormat("RECIBO.{0} = 0 ", "Cancelado")
            lcString.AppendFormat("AND RECIBO.{0} = '{1}' ", "EmisorRFC", Replace(RFC, "'", "''"))
            lcString.AppendFormat("AND YEAR(COMPLEMENTO.{0}) = {1} ", "FechaPago", Periodo)
            ' @CONDICION is a comma-separated list. UTILFN_SPLIT turns it into rows whose VALUE
            ' column the IN test compares with TipoPercepcion.
            lcString.AppendFormat("AND PERCEPCION.{0} IN (SELECT VALUE FROM DBO.UTILFN_SPLIT(@CONDICION,',')) ", "TipoPercepcion")
            lcString.AppendLine("GROUP BY ")
            ' Grouping also by both amounts and by TipoPercepcion means one month and regime can
            ' come back as several rows. Each row sums only entries with identical amounts.
            ' Example: in January, two 100/0 entries and one 250/0 entry of one type give rows
            ' 200/0 and 250/0, so rows must be added up to get a month total.
            lcString.AppendFormat("MONTH(COMPLEMENTO.FECHAPAGO),PERCEPCION.IMPORTEEXENTO,PERCEPCION.IMPORTEGRAVADO,PERCEPCION.TIPOPERCEPCION, COMPLEMENTO.TIPOREGIMEN")
            Dim dt = SqlHelper.ExecuteDatatable(lcString.ToString, CONFIG.SystemConnectionString, 9999)
            Return dt
        Catch ex As Exception
            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Returns the same kind of figures as GetPercepciones. The RFC's receipts and that year's
    ''' complements are first copied into #RECIBO and #COMPLEMENTO, so the perception join runs on
    ''' the narrowed set.
    ''' </summary>
    Public Function GetPercepcionesv2(RFC As String, Periodo As Integer) As DataTable

        Try


            Dim lcString As New StringBuilder
            lcString.AppendLine("DECLARE @CONDICION NVARCHAR(MAX) ")
            ' #RECIBO holds the document numbers of the issuer's non-cancelled receipts.
            lcString.AppendLine(String.Format("SELECT NUM_DOC INTO #RECIBO FROM {0} WHERE EmisorRFC = '{1}' AND Cancelado = 0 ", "ReciboNomina_INV", Replace(RFC, "'", "''")))
            ' #COMPLEMENTO keeps the complements of those receipts paid in year Periodo, with the
            ' payment date and regime the final query needs. DATEPART(YEAR, ...) gives the same
            ' value as YEAR() used in the other methods.
            lcString.AppendLine(String.Format("SELECT C.NUM_DOC, FechaPago, TipoRegimen INTO #COMPLEMENTO FROM {0} C 
                                JOIN #RECIBO R ON R.NUM_DOC = C.IdReciboNomina
                                WHERE DATEPART(YEAR,C.FECHAPAGO) = {1}  ", "ComplementoNomina_INV", Periodo))
            lcString.AppendLine(String.Format("SELECT @CONDICION = CONDICION 
                                FROM {0} WHERE CLAVE = 51  ", "ReglasConceptosVisor"))
            ' Grouping is by month, perception type and regime only, so each row is the full sum
            ' for one type. The type itself is not selected, so a month and regime still appear
            ' once per type.
            lcString.AppendLine(String.Format("SELECT 
                                DATEPART(MONTH,COMPLEMENTO.FechaPago) AS FechaPago,
                                COMPLEMENTO.TipoRegimen,
                                SUM(PERCEPCION.ImporteExento) AS ImporteExento,
                                SUM(PERCEPCION.ImporteGravado) AS ImporteGravado 
                                FROM #COMPLEMENTO COMPLEMENTO
                                INNER JOIN {0} AS PERCEPCION ON PERCEPCION.IdComplementoNomina = COMPLEMENTO.NUM_DOC 
                                WHERE PERCEPCION.TipoPercepcion IN (SELECT VALUE FROM DBO.UTILFN_SPLIT(@CONDICION,',')) 
                                GROUP BY 
                                DATEPART(MONTH,COMPLEMENTO.FechaPago),PERCEPCION.TIPOPERCEPCION, COMPLEMENTO.TIPOREGIMEN", "PercepcionesNomina_INV"))

            ' Both temporary tables are dropped at the end of the batch, after the SELECT that
            ' produces the result.
            lcString.AppendLine("DROP TABLE #RECIBO
                                DROP TABLE #COMPLEMENTO")

            Dim dt = SqlHelper.ExecuteDatatable(lcString.ToString, CONFIG.SystemConnectionString)

            Return dt

        Catch ex As Exception

            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Returns the Condicion text of the rule rows with the given Clave. If execution fails, the
    ''' empty Catch lets the function end without a Return, so the caller receives Nothing instead
    ''' of an exception.
    ''' </summary>
    Public Function GetCondicion(Clave As Integer) As DataTable

        Try

            Dim lcString As New StringBuilder
            lcString.AppendLine("SELECT ")
            lcString.AppendFormat("{0} ", "Condicion")
            lcString.AppendFormat("FROM {0} ", "ReglasConceptosVisor")
            lcString.AppendLine("WHERE ")
            ' Clave is an Integer and is written into the text as digits with no quoting.
            lcString.AppendFormat("{0} = {1}", "Clave", Clave)

            Dim dt = SqlHelper.ExecuteDatatable(lcString.ToString, CONFIG.SystemConnectionString)
            Return dt

        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Sums deduction amounts for the RFC and year by payment month, regime and deduction type.
    ''' Every deduction type counts, because no rule list restricts them here.
    ''' </summary>
    Public Function GetDeduccion(RFC As String, Periodo As Integer) As DataTable

        Try
            Dim lcString As New StringBuilder
            lcString.AppendLine("SELECT ")
            lcString.AppendFormat("MONTH(COMPLEMENTO.{0}) AS {0},", "FechaPago")
            lcString.AppendFormat("COMPLEMENTO.{0},", "TipoRegimen")
            lcString.AppendFormat("DEDUCCION.{0}, ", "TipoDeduccion")
            lcString.AppendFormat("SUM(DEDUCCION.{0}) AS {0} ", "Importe")
            lcString.AppendFormat("FROM {0} AS RECIBO ", "ReciboNomina_INV")
            lcString.AppendFormat("INNER JOIN {0} AS COMPLEMENTO ON COMPLEMENTO.{1} = RECIBO.{2} ", "ComplementoNomina_INV", "IdReciboNomina", "Num_Doc")
            lcString.AppendFormat("INNER JOIN {0} AS DEDUCCION ON DEDUCCION.{1} = COMPLEMENTO.{2} ", "DeduccionesNomina_INV", "IdComplementoNomina", "NUM_DOC")
            lcString.AppendLine("WHERE ")
            lcString.AppendFormat("RECIBO.{0} = 0 ", "Cancelado")
            lcString.AppendFormat("AND RECIBO.{0} = '{1}' ", "EmisorRFC", Replace(RFC, "'", "''"))
            lcString.AppendFormat("AND YEAR(COMPLEMENTO.{0}) = {1} ", "FechaPago", Periodo)
            lcString.AppendLine("GROUP BY ")
            ' Importe is among the GROUP BY columns, so each row sums only deductions of identical
            ' amount. Example: two 50 entries and one 80 entry of one type in a month give rows
            ' 100 and 80.
            lcString.AppendFormat(" MONTH(COMPLEMENTO.FECHAPAGO),DEDUCCION.IMPORTE , DEDUCCION.TIPODEDUCCION,COMPLEMENTO.TIPOREGIMEN")
            Dim dt = SqlHelper.ExecuteDatatable(lcString.ToString, CONFIG.SystemConnectionString)

            Return dt

        Catch ex As Exception
            Throw ex

        End Try


    End Function

    ''' <summary>
    ''' Returns deductions per month, regime, deduction type and deduction Clave for the RFC and
    ''' year, staged through temporary tables in the same way as GetPercepcionesv2.
    ''' </summary>
    Public Function GetDeduccionV2(RFC As String, Periodo As Integer) As DataTable

        Try
            Dim lcString As New StringBuilder
            ' #RECIBO takes the receipts of the issuer RFC, and EmisorRFC is its only condition.
            lcString.AppendLine(String.Format("SELECT NUM_DOC INTO #RECIBO 
                                FROM ReciboNomina_INV WHERE EmisorRFC = '{0}' ", Replace(RFC, "'", "''")))
            ' The month is extracted while #COMPLEMENTO is filled, so its FECHAPAGO column already
            ' holds 1 to 12 and the final query groups on it directly.
            lcString.AppendLine(String.Format("SELECT C.NUM_DOC, DATEPART(MONTH,C.FECHAPAGO) [FECHAPAGO], TipoRegimen INTO #COMPLEMENTO FROM ComplementoNomina_INV C 
                                JOIN #RECIBO R ON R.NUM_DOC = C.IdReciboNomina
                                WHERE DATEPART(YEAR,C.FECHAPAGO) = {0} ", Periodo))
            ' Gives one row per month, regime, deduction type and Clave, with Importe summed over
            ' all matching deductions.
            lcString.AppendLine("SELECT C.FechaPago,C.TipoRegimen,  D.Clave,D.TipoDeduccion, sum(D.Importe) [Importe]  FROM DeduccionesNomina_INV D
                                JOIN #COMPLEMENTO C ON C.NUM_DOC = D.IdComplementoNomina
								group by FechaPago, c.TipoRegimen,d.TipoDeduccion,d.Clave")
            lcString.AppendLine("DROP TABLE #RECIBO
                                DROP TABLE #COMPLEMENTO")
            Dim dt = SqlHelper.ExecuteDatatable(lcString.ToString, CONFIG.SystemConnectionString)
            Return dt
        Catch ex As Exception

            Throw ex
        End Try


    End Function

    ''' <summary>
    ''' Sums other-payment amounts of type '005' per month and regime for the RFC and year. As in
    ''' GetDeduccion, grouping by the amount columns keeps entries with different amounts as
    ''' separate rows.
    ''' </summary>
    Public Function GetOtrosPagos(RFC As String, Periodo As Integer) As DataTable

        Try
            Dim lcString As New StringBuilder
            lcString.AppendLine("SELECT ")
            lcString.AppendFormat("MONTH(COMPLEMENTO.{0}) AS {0},", "FechaPago")
            lcString.AppendFormat("COMPLEMENTO.{0},", "TipoRegimen")
            lcString.AppendFormat("SUM(OTROSPAGOS.{0}) AS {0} ", "Importe")
            lcString.AppendFormat("FROM {0} AS RECIBO ", "ReciboNomina_INV")
            lcString.AppendFormat("INNER JOIN {0} AS COMPLEMENTO ON COMPLEMENTO.{1} = RECIBO.{2} ", "ComplementoNomina_INV", "IdReciboNomina", "Num_Doc")
            lcString.AppendFormat("INNER JOIN {0} AS OTROSPAGOS ON OTROSPAGOS.{1} = COMPLEMENTO.{2} ", "OtrosPagosNomina_INV", "IdComplementoNomina", "NUM_DOC")
            lcString.AppendLine("WHERE ")
            lcString.AppendFormat("RECIBO.{0} = 0 ", "Cancelado")
            lcString.AppendFormat("AND RECIBO.{0} = '{1}' ", "EmisorRFC", Replace(RFC, "'", "''"))
            lcString.AppendFormat("AND YEAR(COMPLEMENTO.{0}) = {1} ", "FechaPago", Periodo)
            ' The type is compared as the text '005', leading zeros included.
            lcString.AppendFormat("AND OTROSPAGOS.{0} = ({1}) ", "TipoOtroPago", "'005'")
            lcString.AppendLine("GROUP BY ")
            lcString.AppendFormat("MONTH(COMPLEMENTO.FECHAPAGO),OTROSPAGOS.IMPORTE,OTROSPAGOS.SUBSIDIOCAUSADO , OTROSPAGOS.TIPOOTROPAGO,COMPLEMENTO.TIPOREGIMEN ")
            Dim dt = SqlHelper.ExecuteDatatable(lcString.ToString, CONFIG.SystemConnectionString)

            Return dt

        Catch ex As Exception
            Throw ex
        End Try


    End Function

    ''' <summary>
    ''' Removes no rows: it turns NUM_DOC negative on the SAT detail rows and on the
    ''' ConceptosVisorSat rows for the RFC and Periodo. The NUM_DOC &gt; 0 condition makes a repeat
    ''' call leave already-flipped rows alone, where a second negation would make them positive
    ''' again. Example: 37 becomes -37 and stays -37 on the next call.
    ''' </summary>
    Public Function DeleteFrom(RFC As String, Periodo As Integer) As DataTable

        Try


            Dim lcString As New Text.StringBuilder
            lcString.AppendFormat("UPDATE {0} ", BooKName)
            lcString.AppendLine("SET NUM_DOC = -NUM_DOC ")
            lcString.AppendLine("WHERE ")
            lcString.AppendLine("NUM_DOC > 0 ")
            lcString.AppendFormat("AND {0}.{1} = '{2}' ", BooKName, "RFC", Replace(RFC, "'", "''"))
            lcString.AppendFormat("AND {0}.{1} = {2} ", BooKName, "Periodo", Periodo)

            ' The second UPDATE runs in the same batch and applies the same rule to
            ' ConceptosVisorSat, where RFC and Periodo are not table-qualified.
            lcString.AppendFormat("UPDATE {0} ", "ConceptosVisorSat")
            lcString.AppendLine("SET NUM_DOC = -NUM_DOC ")
            lcString.AppendLine("WHERE ")
            lcString.AppendLine("NUM_DOC > 0 ")
            lcString.AppendFormat("AND {0} = '{1}' ", "RFC", Replace(RFC, "'", "''"))
            lcString.AppendFormat("AND {0} = {1} ", "Periodo", Periodo)

            Dim lrDt As DataTable = SqlHelper.ExecuteDatatable(lcString.ToString, CONFIG.SystemConnectionString)

            Return lrDt

        Catch ex As Exception

            Throw New Exception(String.Format("GetIdBitacora:{0}", ex.Message))

        End Try

    End Function

    ''' <summary>
    ''' Reads Concepto, Padre and Clave of every rule row across all periods.
    ''' </summary>
    Public Function GetConceptosCat() As DataTable

        Try


            Dim lcString As New Text.StringBuilder
            lcString.Append("SELECT ")
            lcString.AppendFormat("{0},", "Concepto")
            lcString.AppendFormat("{0},", "Padre")
            lcString.AppendFormat("{0} ", "Clave")
            lcString.AppendFormat("FROM {0} ", "ReglasConceptosVisor")

            Dim lrDt As DataTable = SqlHelper.ExecuteDatatable(lcString.ToString, CONFIG.SystemConnectionString)

            Return lrDt

        Catch ex As Exception

            Throw ex
        End Try


    End Function

    ''' <summary>
    ''' Returns the same three columns limited to the rules of one period. periodo is written as
    ''' digits.
    ''' </summary>
    Public Function GetConceptosCat(periodo As Integer) As DataTable

        Try


            Dim lcString As New Text.StringBuilder
            lcString.Append("SELECT ")
            lcString.AppendFormat("{0},", "Concepto")
            lcString.AppendFormat("{0},", "Padre")
            lcString.AppendFormat("{0} ", "Clave")
            lcString.AppendFormat("FROM {0} ", "ReglasConceptosVisor")
            lcString.AppendFormat("WHERE {0}={1} ", "Periodo", periodo)

            Dim lrDt As DataTable = SqlHelper.ExecuteDatatable(lcString.ToString, CONFIG.SystemConnectionString)

            Return lrDt

        Catch ex As Exception

            Throw ex
        End Try


    End Function

    ''' <summary>
    ''' For one RFC, year and month, returns perception totals of the types listed by rule Clave 51
    ''' and deduction totals of the types listed by rule Clave 5. Each row has its description from
    ''' dbPERCDEDUSAT. The function is declared without As, so it returns Object holding the
    ''' DataTable.
    ''' </summary>
    Public Function DetalleMes(RFC As String, Anio As Integer, Mes As Integer)

        Try


            Dim lcStr As New StringBuilder
            lcStr.AppendLine("DECLARE @CONDICION NVARCHAR(250) ")
            lcStr.AppendLine("DECLARE @AJUSTE NVARCHAR(250) ")
            ' Neither rule lookup filters by period, and with several matching rows each variable
            ' keeps the last one read. A Condicion longer than 250 characters is cut to fit the
            ' NVARCHAR(250) variable.
            lcStr.AppendLine("SELECT @CONDICION = condicion FROM REGLASCONCEPTOSVISOR WHERE CLAVE = 51 ")
            lcStr.AppendLine("SELECT @AJUSTE = condicion FROM REGLASCONCEPTOSVISOR WHERE CLAVE = 5 ")
            ' #TMP holds both kinds of row. The first column carries the perception or deduction
            ' type, and Tipo marks 'P' or 'D' so the catalogue join can tell them apart.
            lcStr.AppendLine("CREATE TABLE #TMP(TipoPercepcion NVARCHAR(5), ImporteExento DECIMAL(18,2), ImporteGravado DECIMAL(18,2), IMPORTE DECIMAL(18,2), Tipo NVARCHAR(1)) ")
            lcStr.AppendLine("INSERT INTO #TMP ")
            lcStr.AppendLine("SELECT ")
            lcStr.AppendFormat("{0}.{1}, ", "PercepcionesNomina_INV", "TipoPercepcion")
            lcStr.AppendFormat("SUM({0}.{1}) AS {1}, ", "PercepcionesNomina_INV", "ImporteExento")
            lcStr.AppendFormat("SUM({0}.{1}) AS {1}, ", "PercepcionesNomina_INV", "ImporteGravado")
            ' IMPORTE is exempt plus taxable. Example: 500.00 exempt and 1500.00 taxable give
            ' 2000.00.
            lcStr.AppendFormat("SUM({0}.{1})+SUM({0}.{2}) AS IMPORTE ", "PercepcionesNomina_INV", "ImporteGravado", "ImporteExento")
            lcStr.AppendLine(",'P'")
            lcStr.AppendFormat("FROM {0} ", "ReciboNomina_INV")
            lcStr.AppendFormat("INNER JOIN {0} ON {0}.{2} = {1}.{3} ", "ComplementoNomina_INV", "ReciboNomina_INV", "IdReciboNomina", "Num_Doc")
            lcStr.AppendFormat("INNER JOIN {0} ON {0}.{2} = {1}.{3} ", "PercepcionesNomina_INV", "ComplementoNomina_INV", "IdComplementoNomina", "NUM_DOC")
            lcStr.AppendFormat("WHERE ")
            lcStr.AppendFormat("{0}.{1} = 0 ", "ReciboNomina_INV", "Cancelado")
            lcStr.AppendFormat("AND {0}.{1} = '{2}' ", "ReciboNomina_INV", "EmisorRFC", Replace(RFC, "'", "''"))
            lcStr.AppendFormat("AND YEAR({0}.{1}) = {2} ", "ComplementoNomina_INV", "FechaPago", Anio)
            lcStr.AppendFormat("AND MONTH({0}.{1}) = {2} ", "ComplementoNomina_INV", "FechaPago", Mes)
            lcStr.AppendFormat("AND {0}.{1} IN (SELECT VALUE FROM DBO.UTILFN_SPLIT(@CONDICION,',')) ", "PercepcionesNomina_INV", "TipoPercepcion")
            lcStr.AppendFormat("GROUP BY {0}.{1} ", "PercepcionesNomina_INV", "TipoPercepcion")
            ' UNION ALL appends the deduction rows without removing duplicates. Column order must
            ' match #TMP, because the INSERT names no columns.
            lcStr.AppendLine("UNION ALL ")
            lcStr.AppendLine("SELECT ")
            lcStr.AppendFormat("{0}.{1}, ", "DeduccionesNomina_INV", "TipoDeduccion")
            lcStr.AppendLine("0,0, ")
            ' Deductions are negated here, so a 300.00 deduction becomes -300.00, and summing
            ' IMPORTE over all rows gives perceptions minus deductions. Their exempt and taxable
            ' columns are 0.
            lcStr.AppendFormat("SUM({0}.{1})*-1 ", "DeduccionesNomina_INV", "Importe")
            lcStr.AppendLine(",'D'")
            lcStr.AppendFormat("FROM {0} ", "ReciboNomina_INV")
            lcStr.AppendFormat("INNER JOIN {0} ON {0}.{2} = {1}.{3} ", "ComplementoNomina_INV", "ReciboNomina_INV", "IdReciboNomina", "Num_Doc")
            lcStr.AppendFormat("INNER JOIN {0} ON {0}.{2} = {1}.{3} ", "DeduccionesNomina_INV", "ComplementoNomina_INV", "IdComplementoNomina", "NUM_DOC")
            lcStr.AppendFormat("WHERE ")
            lcStr.AppendFormat("{0}.{1} = 0 ", "ReciboNomina_INV", "Cancelado")
            lcStr.AppendFormat("AND {0}.{1} = '{2}' ", "ReciboNomina_INV", "EmisorRFC", Replace(RFC, "'", "''"))
            lcStr.AppendFormat("AND YEAR({0}.{1}) = {2} ", "ComplementoNomina_INV", "FechaPago", Anio)
            lcStr.AppendFormat("AND MONTH({0}.{1}) = {2} ", "ComplementoNomina_INV", "FechaPago", Mes)

            ' The deduction types come from @AJUSTE, the Condicion of rule Clave 5.
            lcStr.AppendFormat("AND {0}.{1} IN (SELECT VALUE FROM DBO.UTILFN_SPLIT(@AJUSTE,',')) ", "DeduccionesNomina_INV", "TipoDeduccion")
            lcStr.AppendFormat("GROUP BY {0}.{1} ", "DeduccionesNomina_INV", "TipoDeduccion")
            lcStr.AppendLine("SELECT #TMP.*,dbPERCDEDUSAT.DESCRIPCION  FROM #TMP ")
            ' Columns of a temporary table take the tempdb collation. COLLATE DATABASE_DEFAULT
            ' aligns both sides so the comparison does not fail with a collation conflict. Because
            ' this is an inner join, any type missing from dbPERCDEDUSAT drops out of the result.
            lcStr.AppendLine("INNER JOIN dbPERCDEDUSAT ON dbPERCDEDUSAT.CLAVE = #TMP.TipoPercepcion COLLATE DATABASE_DEFAULT AND dbPERCDEDUSAT.TIPO = #TMP.TIPO COLLATE DATABASE_DEFAULT")
            lcStr.AppendLine(" DROP TABLE #TMP ")
            Dim dt = SqlHelper.ExecuteDatatable(lcStr.ToString, CONFIG.SystemConnectionString, 999)

            Return dt


        Catch ex As Exception

            Throw ex
        End Try

    End Function

    Public Function DetalleMes(RFC As String, Anio As Integer)

        Try
            Dim lcStr As New StringBuilder
            lcStr.AppendLine("DECLARE @CONDICION NVARCHAR(MAX) ")
            lcStr.AppendLine("DECLARE @AJUSTE NVARCHAR(MAX) ")
            lcStr.AppendLine("DECLARE @CVE_PES_EXENTO NVARCHAR(10) ")
            lcStr.AppendLine("DECLARE @CVE_PES_AJUSTE_EXENTO NVARCHAR(10) ")
            lcStr.AppendLine("DECLARE @TIPOREGIMEN NVARCHAR(MAX) ")
            lcStr.AppendLine("DECLARE @TIPOREGIMENAJUSTE NVARCHAR(MAX) ")
            lcStr.AppendLine("SET @CVE_PES_EXENTO = '7'")
            lcStr.AppendLine("SET @CVE_PES_AJUSTE_EXENTO = '8'")
            lcStr.AppendFormat("IF {0} >= 2024", Anio)
            lcStr.AppendLine("BEGIN")
            lcStr.AppendLine("SET @CVE_PES_EXENTO = '7'")
            lcStr.AppendLine("END")
            lcStr.AppendFormat("IF {0} >= 2024", Anio)
            lcStr.AppendLine("BEGIN")
            lcStr.AppendLine("SET @CVE_PES_AJUSTE_EXENTO = '8'")
            lcStr.AppendLine("END")
            ' Both lookups filter by Clave and by Periodo = Anio, and each fills a type list and a
            ' regime list from the same rule row. A year without matching rule rows leaves the
            ' lists NULL.
            lcStr.AppendLine(String.Format(" SELECT @CONDICION = condicion, @TIPOREGIMEN = TipoRegimen FROM REGLASCONCEPTOSVISOR WHERE CLAVE = @CVE_PES_EXENTO AND Periodo = {0} ", Anio))
            lcStr.AppendLine(String.Format(" SELECT @AJUSTE = condicion, @TIPOREGIMENAJUSTE = TipoRegimen FROM REGLASCONCEPTOSVISOR WHERE CLAVE = @CVE_PES_AJUSTE_EXENTO AND Periodo = {0} ", Anio))
            ' IdMes records the payment month, so one type can appear up to twelve times for each
            ' of 'P' and 'D'.
            lcStr.AppendLine("CREATE TABLE #TMP(ClaveSat NVARCHAR(5), ImporteExento DECIMAL(18,2), ImporteGravado DECIMAL(18,2), IMPORTE DECIMAL(18,2), Tipo NVARCHAR(1), IdMes INT) ")
            lcStr.AppendLine("INSERT INTO #TMP ")
            lcStr.AppendLine("SELECT ")
            lcStr.AppendFormat("{0}.{1}, ", "PercepcionesNomina_INV", "TipoPercepcion")
            lcStr.AppendFormat("SUM({0}.{1}) AS {1}, ", "PercepcionesNomina_INV", "ImporteExento")
            lcStr.AppendFormat("SUM({0}.{1}) AS {1}, ", "PercepcionesNomina_INV", "ImporteGravado")
            lcStr.AppendFormat("SUM({0}.{1})+SUM({0}.{2}) AS IMPORTE ", "PercepcionesNomina_INV", "ImporteGravado", "ImporteExento")
            lcStr.AppendLine(",'P'")
            lcStr.AppendFormat(",MONTH({0}.{1}) AS IdMes ", "ComplementoNomina_INV", "FechaPago")
            lcStr.AppendFormat("FROM {0} ", "ReciboNomina_INV")
            lcStr.AppendFormat("INNER JOIN {0} ON {0}.{2} = {1}.{3} ", "ComplementoNomina_INV", "ReciboNomina_INV", "IdReciboNomina", "Num_Doc")
            lcStr.AppendFormat("INNER JOIN {0} ON {0}.{2} = {1}.{3} ", "PercepcionesNomina_INV", "ComplementoNomina_INV", "IdComplementoNomina", "NUM_DOC")
            lcStr.AppendFormat("WHERE ")
            lcStr.AppendFormat("{0}.{1} = 0 ", "ReciboNomina_INV", "Cancelado")
            lcStr.AppendFormat("AND {0}.{1} = '{2}' ", "ReciboNomina_INV", "EmisorRFC", Replace(RFC, "'", "''"))
            lcStr.AppendFormat("AND YEAR({0}.{1}) = {2} ", "ComplementoNomina_INV", "FechaPago", Anio)
            lcStr.AppendFormat("AND {0}.{1} IN (SELECT VALUE FROM DBO.UTILFN_SPLIT(@CONDICION,',')) ", "PercepcionesNomina_INV", "TipoPercepcion")
            ' A perception passes only when both its type and its complement's regime appear in
            ' the rule's comma lists.
            lcStr.AppendFormat("AND {0}.{1} IN (SELECT VALUE FROM DBO.UTILFN_SPLIT(@TIPOREGIMEN,',')) ", "ComplementoNomina_INV", "TipoRegimen")
            ' Grouping by type and month gives one row per perception type per month.
            lcStr.AppendFormat("GROUP BY {0}.{1},MONTH({2}.{3}) ", "PercepcionesNomina_INV", "TipoPercepcion", "ComplementoNomina_INV", "FechaPago")
            lcStr.AppendLine("UNION ALL ")
            lcStr.AppendLine("SELECT ")
            lcStr.AppendFormat("{0}.{1}, ", "DeduccionesNomina_INV", "TipoDeduccion")
            lcStr.AppendLine("0,0, ")
            ' No negation here: a 300.00 deduction stays 300.00 in IMPORTE.
            lcStr.AppendFormat("SUM({0}.{1})", "DeduccionesNomina_INV", "Importe")
            lcStr.AppendLine(",'D'")
            lcStr.AppendFormat(",MONTH({0}.{1}) AS IdMes ", "ComplementoNomina_INV", "FechaPago")
            lcStr.AppendFormat("FROM {0} ", "ReciboNomina_INV")
            lcStr.AppendFormat("INNER JOIN {0} ON {0}.{2} = {1}.{3} ", "ComplementoNomina_INV", "ReciboNomina_INV", "IdReciboNomina", "Num_Doc")
            lcStr.AppendFormat("INNER JOIN {0} ON {0}.{2} = {1}.{3} ", "DeduccionesNomina_INV", "ComplementoNomina_INV", "IdComplementoNomina", "NUM_DOC")
            lcStr.AppendFormat("WHERE ")
            lcStr.AppendFormat("{0}.{1} = 0 ", "ReciboNomina_INV", "Cancelado")
            lcStr.AppendFormat("AND {0}.{1} = '{2}' ", "ReciboNomina_INV", "EmisorRFC", Replace(RFC, "'", "''"))
            lcStr.AppendFormat("AND YEAR({0}.{1}) = {2} ", "ComplementoNomina_INV", "FechaPago", Anio)
            ' Deductions are filtered the same way, by the adjustment rule's type list and its own
            ' regime list.
            lcStr.AppendFormat("AND {0}.{1} IN (SELECT VALUE FROM DBO.UTILFN_SPLIT(@AJUSTE,',')) ", "DeduccionesNomina_INV", "TipoDeduccion")
            lcStr.AppendFormat("AND {0}.{1} IN (SELECT VALUE FROM DBO.UTILFN_SPLIT(@TIPOREGIMENAJUSTE,',')) ", "ComplementoNomina_INV", "TipoRegimen")
            lcStr.AppendFormat("GROUP BY {0}.{1},MONTH({2}.{3}) ", "DeduccionesNomina_INV", "TipoDeduccion", "ComplementoNomina_INV", "FechaPago")
            ' The catalogue join works as in the monthly overload, and types absent from
            ' dbPERCDEDUSAT are dropped.
            lcStr.AppendLine("SELECT #TMP.*,dbPERCDEDUSAT.DESCRIPCION  FROM #TMP ")
            lcStr.AppendLine("INNER JOIN dbPERCDEDUSAT ON dbPERCDEDUSAT.CLAVE = #TMP.ClaveSat COLLATE DATABASE_DEFAULT AND dbPERCDEDUSAT.TIPO = #TMP.TIPO COLLATE DATABASE_DEFAULT")
            lcStr.AppendLine(" DROP TABLE #TMP ")
            Dim dt = SqlHelper.ExecuteDatatable(lcStr.ToString, CONFIG.SystemConnectionString, 999)

            Return dt


        Catch ex As Exception

            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Year-wide detail by payroll concept. Each row also carries the payroll Clave (stored in
    ''' TipoNomina) and Concepto, so a type split across several payroll concepts returns one row
    ''' per concept and month. Declared without As, it returns Object.
    ''' </summary>
    Public Function DetalleNominaMes(RFC As String, Anio As Integer)

        Try

            Dim lcStr As New StringBuilder
            lcStr.AppendLine("DECLARE @CONDICION NVARCHAR(MAX) ")
            lcStr.AppendLine("DECLARE @AJUSTE NVARCHAR(MAX) ")
            ' Rules 51 and 5 are read without a period filter, and no regime list applies in this
            ' method.
            lcStr.AppendLine("SELECT @CONDICION = condicion FROM REGLASCONCEPTOSVISOR WHERE CLAVE = 51 ")
            lcStr.AppendLine("SELECT @AJUSTE = condicion FROM REGLASCONCEPTOSVISOR WHERE CLAVE = 5 ")
            ' The select lists below must follow this column order, because the INSERT names no
            ' columns: type, payroll Clave, Concepto, exempt, taxable, total, kind and month.
            lcStr.AppendLine("CREATE TABLE #TMP(ClaveSat NVARCHAR(5),TipoNomina NVARCHAR(15),Concepto NVARCHAR(100), ImporteExento DECIMAL(18,2), ImporteGravado DECIMAL(18,2), IMPORTE DECIMAL(18,2), Tipo NVARCHAR(1), IdMes INT) ")
            lcStr.AppendLine("INSERT INTO #TMP ")
            lcStr.AppendLine("SELECT ")
            lcStr.AppendFormat("{0}.{1}, ", "PercepcionesNomina_INV", "TipoPercepcion")
            lcStr.AppendFormat("{0}.{1}, ", "PercepcionesNomina_INV", "Clave")
            lcStr.AppendFormat("{0}.{1}, ", "PercepcionesNomina_INV", "Concepto")

            lcStr.AppendFormat("SUM({0}.{1}) AS {1}, ", "PercepcionesNomina_INV", "ImporteExento")
            lcStr.AppendFormat("SUM({0}.{1}) AS {1}, ", "PercepcionesNomina_INV", "ImporteGravado")
            lcStr.AppendFormat("SUM({0}.{1})+SUM({0}.{2}) AS IMPORTE ", "PercepcionesNomina_INV", "ImporteGravado", "ImporteExento")
            lcStr.AppendLine(",'P'")
            lcStr.AppendFormat(",MONTH({0}.{1}) AS IdMes ", "ComplementoNomina_INV", "FechaPago")
            lcStr.AppendFormat("FROM {0} ", "ReciboNomina_INV")
            lcStr.AppendFormat("INNER JOIN {0} ON {0}.{2} = {1}.{3} ", "ComplementoNomina_INV", "ReciboNomina_INV", "IdReciboNomina", "Num_Doc")
            lcStr.AppendFormat("INNER JOIN {0} ON {0}.{2} = {1}.{3} ", "PercepcionesNomina_INV", "ComplementoNomina_INV", "IdComplementoNomina", "NUM_DOC")
            lcStr.AppendFormat("WHERE ")
            lcStr.AppendFormat("{0}.{1} = 0 ", "ReciboNomina_INV", "Cancelado")
            lcStr.AppendFormat("AND {0}.{1} = '{2}' ", "ReciboNomina_INV", "EmisorRFC", Replace(RFC, "'", "''"))
            lcStr.AppendFormat("AND YEAR({0}.{1}) = {2} ", "ComplementoNomina_INV", "FechaPago", Anio)
            lcStr.AppendFormat("AND {0}.{1} IN (SELECT VALUE FROM DBO.UTILFN_SPLIT(@CONDICION,',')) ", "PercepcionesNomina_INV", "TipoPercepcion")
            ' Grouping by Clave and Concepto, besides type and month, keeps each payroll concept
            ' in its own row.
            lcStr.AppendFormat("GROUP BY {0}.{1},MONTH({2}.{3}),{0}.{4},{0}.{5} ", "PercepcionesNomina_INV", "TipoPercepcion", "ComplementoNomina_INV", "FechaPago", "Clave", "Concepto")

            lcStr.AppendLine("UNION ALL ")
            lcStr.AppendLine("SELECT ")
            lcStr.AppendFormat("{0}.{1}, ", "DeduccionesNomina_INV", "TipoDeduccion")
            lcStr.AppendFormat("{0}.{1}, ", "DeduccionesNomina_INV", "Clave")
            lcStr.AppendFormat("{0}.{1}, ", "DeduccionesNomina_INV", "Concepto")

            lcStr.AppendLine("0,0, ")
            ' Deductions are negated here, as in the monthly DetalleMes.
            lcStr.AppendFormat("SUM({0}.{1})*-1 ", "DeduccionesNomina_INV", "Importe")
            lcStr.AppendLine(",'D'")
            lcStr.AppendFormat(",MONTH({0}.{1}) AS IdMes ", "ComplementoNomina_INV", "FechaPago")
            lcStr.AppendFormat("FROM {0} ", "ReciboNomina_INV")
            lcStr.AppendFormat("INNER JOIN {0} ON {0}.{2} = {1}.{3} ", "ComplementoNomina_INV", "ReciboNomina_INV", "IdReciboNomina", "Num_Doc")
            lcStr.AppendFormat("INNER JOIN {0} ON {0}.{2} = {1}.{3} ", "DeduccionesNomina_INV", "ComplementoNomina_INV", "IdComplementoNomina", "NUM_DOC")
            lcStr.AppendFormat("WHERE ")
            lcStr.AppendFormat("{0}.{1} = 0 ", "ReciboNomina_INV", "Cancelado")
            lcStr.AppendFormat("AND {0}.{1} = '{2}' ", "ReciboNomina_INV", "EmisorRFC", Replace(RFC, "'", "''"))
            lcStr.AppendFormat("AND YEAR({0}.{1}) = {2} ", "ComplementoNomina_INV", "FechaPago", Anio)
            lcStr.AppendFormat("AND {0}.{1} IN (SELECT VALUE FROM DBO.UTILFN_SPLIT(@AJUSTE,',')) ", "DeduccionesNomina_INV", "TipoDeduccion")

            lcStr.AppendFormat("GROUP BY {0}.{1},MONTH({2}.{3}),{0}.{4},{0}.{5} ", "DeduccionesNomina_INV", "TipoDeduccion", "ComplementoNomina_INV", "FechaPago", "Clave", "Concepto")

            ' No catalogue join is made, so every #TMP row is returned, including types without a
            ' description.
            lcStr.AppendLine("SELECT * FROM #TMP ")
            lcStr.AppendLine(" DROP TABLE #TMP ")
            Dim dt = SqlHelper.ExecuteDatatable(lcStr.ToString, CONFIG.SystemConnectionString, 999)

            Return dt


        Catch ex As Exception

            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Staged version of DetalleNominaMes. Complements for the RFC and year go into #COMPLEMENTO
    ''' with their month, and that year's rules with keys '7' and '8' supply both the type and
    ''' regime lists. Deductions keep their sign.
    ''' </summary>
    Public Function DetalleNominaMesv2(RFC As String, Anio As Integer)
        Try

            Dim lcStr As New StringBuilder
            lcStr.AppendLine("DECLARE @CONDICION NVARCHAR(MAX) ")
            lcStr.AppendLine("DECLARE @AJUSTE NVARCHAR(MAX) ")
            lcStr.AppendLine("DECLARE @CVE_PES_EXENTO NVARCHAR(10) ")
            lcStr.AppendLine("DECLARE @CVE_PES_AJUSTE_EXENTO NVARCHAR(10) ")
            lcStr.AppendLine("DECLARE @TIPOREGIMEN NVARCHAR(MAX) ")
            lcStr.AppendLine("DECLARE @TIPOREGIMENAJUSTE NVARCHAR(MAX) ")
            lcStr.AppendLine("SET @CVE_PES_EXENTO = '7'")
            lcStr.AppendLine("SET @CVE_PES_AJUSTE_EXENTO = '8'")
            lcStr.AppendFormat("IF {0} >= 2024", Anio)
            lcStr.AppendLine("BEGIN")
            lcStr.AppendLine("SET @CVE_PES_EXENTO = '7'")
            lcStr.AppendLine("END")
            lcStr.AppendFormat("IF {0} >= 2024", Anio)
            lcStr.AppendLine("BEGIN")
            lcStr.AppendLine("SET @CVE_PES_AJUSTE_EXENTO = '8'")
            lcStr.AppendLine("END")
            ' Only non-cancelled receipts of the RFC are staged.
            lcStr.AppendLine(String.Format("SELECT NUM_DOC INTO #RECIBO FROM {0} WHERE EmisorRFC = '{1}'  AND Cancelado = 0", "ReciboNomina_INV", Replace(RFC, "'", "''")))
            ' IdMes is computed once here, so both halves of the union group on C.IDMES instead of
            ' recomputing the month from the date.
            lcStr.AppendLine(String.Format("SELECT DATEPART(MONTH,C.FECHAPAGO) [IdMes],C.NUM_DOC,C.tiporegimen INTO #COMPLEMENTO  FROM {0} C
                                JOIN #RECIBO R ON R.NUM_DOC = C.IdReciboNomina
                                WHERE DATEPART(YEAR,C.FECHAPAGO) = {1}", "ComplementoNomina_INV", Anio))
            ' Each lookup matches the rule key and Periodo = Anio. If no row matches, the type and
            ' regime variables stay NULL.
            lcStr.AppendLine(String.Format(" SELECT @CONDICION = condicion, @TIPOREGIMEN = TipoRegimen FROM REGLASCONCEPTOSVISOR WHERE CLAVE = @CVE_PES_EXENTO AND Periodo = {0} ", Anio))
            lcStr.AppendLine(String.Format(" SELECT @AJUSTE = condicion, @TIPOREGIMENAJUSTE = TipoRegimen FROM REGLASCONCEPTOSVISOR WHERE CLAVE = @CVE_PES_AJUSTE_EXENTO AND Periodo = {0} ", Anio))
            lcStr.AppendLine("CREATE TABLE #TMP(ClaveSat NVARCHAR(5),TipoNomina NVARCHAR(15),Concepto NVARCHAR(100), ImporteExento DECIMAL(18,2), ImporteGravado DECIMAL(18,2), IMPORTE DECIMAL(18,2), Tipo NVARCHAR(1), IdMes INT) ")
            lcStr.AppendLine("INSERT INTO #TMP ")
            lcStr.AppendLine("SELECT ")
            lcStr.AppendFormat("{0}.{1}, ", "PercepcionesNomina_INV", "TipoPercepcion")
            lcStr.AppendFormat("{0}.{1}, ", "PercepcionesNomina_INV", "Clave")
            lcStr.AppendFormat("{0}.{1}, ", "PercepcionesNomina_INV", "Concepto")

            lcStr.AppendFormat("SUM({0}.{1}) AS {1}, ", "PercepcionesNomina_INV", "ImporteExento")
            lcStr.AppendFormat("SUM({0}.{1}) AS {1}, ", "PercepcionesNomina_INV", "ImporteGravado")
            lcStr.AppendFormat("SUM({0}.{1})+SUM({0}.{2}) AS IMPORTE ", "PercepcionesNomina_INV", "ImporteGravado", "ImporteExento")
            lcStr.AppendLine(",'P'")
            lcStr.AppendLine(",C.IdMes ")
            lcStr.AppendFormat("FROM #COMPLEMENTO C ", "ReciboNomina_INV")
            lcStr.AppendFormat("INNER JOIN {0} ON {0}.{1} = C.{2} ", "PercepcionesNomina_INV", "IdComplementoNomina", "NUM_DOC")
            lcStr.AppendFormat("WHERE ")
            lcStr.AppendFormat("{0}.{1} IN (SELECT VALUE FROM DBO.UTILFN_SPLIT(@CONDICION,',')) ", "PercepcionesNomina_INV", "TipoPercepcion")
            lcStr.AppendFormat("AND C.{0} IN (SELECT VALUE FROM DBO.UTILFN_SPLIT(@TIPOREGIMEN,',')) ", "TipoRegimen")
            ' Only placeholders {0}, {1}, {4} and {5} appear in the text. Grouping is therefore by
            ' type, the staged month, payroll Clave and Concepto.
            lcStr.AppendFormat("GROUP BY {0}.{1},C.IDMES,{0}.{4},{0}.{5} ", "PercepcionesNomina_INV", "TipoPercepcion", "ComplementoNomina_INV", "FechaPago", "Clave", "Concepto")

            lcStr.AppendLine("UNION ALL ")
            lcStr.AppendLine("SELECT ")
            lcStr.AppendFormat("{0}.{1}, ", "DeduccionesNomina_INV", "TipoDeduccion")
            lcStr.AppendFormat("{0}.{1}, ", "DeduccionesNomina_INV", "Clave")
            lcStr.AppendFormat("{0}.{1}, ", "DeduccionesNomina_INV", "Concepto")
            lcStr.AppendLine("0,0, ")
            ' The deduction amount is summed without changing its sign.
            lcStr.AppendFormat("SUM({0}.{1})", "DeduccionesNomina_INV", "Importe")
            lcStr.AppendLine(",'D'")
            lcStr.AppendFormat(",C.IdMes ", "ComplementoNomina_INV", "FechaPago")
            lcStr.AppendFormat("FROM #COMPLEMENTO C ", "ReciboNomina_INV")
            lcStr.AppendFormat("INNER JOIN {0} ON {0}.{1} = C.{2} ", "DeduccionesNomina_INV", "IdComplementoNomina", "NUM_DOC")
            lcStr.AppendFormat("WHERE ")
            lcStr.AppendFormat("{0}.{1} IN (SELECT VALUE FROM DBO.UTILFN_SPLIT(@AJUSTE,',')) ", "DeduccionesNomina_INV", "TipoDeduccion")
            lcStr.AppendFormat("AND C.{0} IN (SELECT VALUE FROM DBO.UTILFN_SPLIT(@TIPOREGIMENAJUSTE,',')) ", "TipoRegimen")
            lcStr.AppendFormat("GROUP BY {0}.{1},C.IDMES,{0}.{4},{0}.{5} ", "DeduccionesNomina_INV", "TipoDeduccion", "ComplementoNomina_INV", "FechaPago", "Clave", "Concepto")

            ' Returns every #TMP row with no description join.
            lcStr.AppendLine("SELECT * FROM #TMP ")
            lcStr.AppendLine(" DROP TABLE #TMP ")
            Dim dt = SqlHelper.ExecuteDatatable(lcStr.ToString, CONFIG.SystemConnectionString, 999)

            Return dt

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Sub CreateProcedureDetalleVisor()

        Try

            Dim lcConsultaDetVisor As String = My.Resources.DETALLE_VISOR
            Dim cBALReports As New LORVAVEX.CONSOFT.CoreFoundation.eBook.BusinessLayer.CLS_ReportBAL()
            Dim lrReportInfos As LORVAVEX.CONSOFT.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo =
                cBALReports.GetReport("REPDETALLEVISOR")
            ' If the report does not exist yet, a new object is built with ActualizarPorChk set,
            ' which makes the Save below run.
            If lrReportInfos Is Nothing Then
                lrReportInfos = New LORVAVEX.CONSOFT.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo
                lrReportInfos.ActualizarPorChk = True
            End If
            ' Name, description, type and SQL are also overwritten on an existing report, but they
            ' reach storage only when Save runs.
            lrReportInfos.Name = "REPDETALLEVISOR"
            lrReportInfos.Description = "Reporte detalle visor"
            lrReportInfos.ReportType = LORVAVEX.CONSOFT.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo.eReportType.TEXTO
            lrReportInfos.SQLStatement = lcConsultaDetVisor

            ' Filters are added in the order RFC, year, concept key, and each one is marked
            ' mandatory with an equality comparison.
            Dim lstFil As New List(Of LORVAVEX.CONSOFT.CoreFoundation.eBook.EntityObjects.CLS_ReportQuestionInfo)
            Dim qInfo As New LORVAVEX.CONSOFT.CoreFoundation.eBook.EntityObjects.CLS_ReportQuestionInfo
            qInfo.FilterName = "@RFC"
            qInfo.FilterPrompt = "RFC"
            qInfo.FieldType = "TEXTO"
            qInfo.CompareOperator = "="
            qInfo.Obligatorio = True
            lstFil.Add(qInfo)
            qInfo = New LORVAVEX.CONSOFT.CoreFoundation.eBook.EntityObjects.CLS_ReportQuestionInfo
            qInfo.FilterName = "@ANIO"
            qInfo.FilterPrompt = "Año proceso"
            qInfo.FieldType = "NUMERO"
            qInfo.CompareOperator = "="
            qInfo.Obligatorio = True
            lstFil.Add(qInfo)
            qInfo = New LORVAVEX.CONSOFT.CoreFoundation.eBook.EntityObjects.CLS_ReportQuestionInfo
            qInfo.FilterName = "@CLAVE"
            qInfo.FilterPrompt = "clave concepto"
            qInfo.FieldType = "NUMERO"
            qInfo.CompareOperator = "="
            qInfo.Obligatorio = True
            lstFil.Add(qInfo)
            Dim lnAfectados As Integer = 0
            ' A missing report is created; an existing one is saved only when its stored
            ' ActualizarPorChk is set. Otherwise the report catalogue is left unchanged.
            If lrReportInfos.ActualizarPorChk Then
                lnAfectados = cBALReports.Save(lrReportInfos, lstFil)
            End If
            If lrReportInfos.Id > 0 Then
                Dim idn = lrReportInfos.Id
            End If


        Catch exception As Exception
            Throw New Exception(String.Format("Create Import:{0}", exception.Message))
        End Try

    End Sub


    ''' <summary>
    ''' Performs the same registration for REPDETALLEXCONCEPTONOMINAVISOR using the
    ''' DETALLENOMINA_VISOR resource, and returns a report Id. Exceptions are not caught here and
    ''' reach the caller unchanged.
    ''' </summary>
    Public Function CreateProcedureDetalleXconceptoNomVisor() As Integer

        Dim lnReportId As Integer = 0

        Dim lDal As New LORVAVEX.CONSOFT.CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA
        Dim lcCadena As String = My.Resources.DETALLENOMINA_VISOR

        Dim cBALReports As New LORVAVEX.CONSOFT.CoreFoundation.eBook.BusinessLayer.CLS_ReportBAL()
        Dim lcNomReporte As String = "REPDETALLEXCONCEPTONOMINAVISOR"
        Dim lrReportInfos As LORVAVEX.CONSOFT.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo =
                cBALReports.GetReport(lcNomReporte)
        ' A stored report with an Id of 0 or less is treated as missing and replaced by a new
        ' object, so it gets saved.
        If lrReportInfos Is Nothing OrElse lrReportInfos.Id <= 0 Then
            lrReportInfos = New LORVAVEX.CONSOFT.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo
            lrReportInfos.ActualizarPorChk = True
        End If
        lrReportInfos.Name = lcNomReporte
        lrReportInfos.Description = "Reporte detalle por concepto nomina visor"
        lrReportInfos.ReportType = LORVAVEX.CONSOFT.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo.eReportType.TEXTO
        lrReportInfos.SQLStatement = lcCadena

        Dim lstFil As New List(Of LORVAVEX.CONSOFT.CoreFoundation.eBook.EntityObjects.CLS_ReportQuestionInfo)
        Dim qInfo As New LORVAVEX.CONSOFT.CoreFoundation.eBook.EntityObjects.CLS_ReportQuestionInfo
        qInfo.FilterName = "@RFC"
        qInfo.FilterPrompt = "RFC"
        qInfo.FieldType = "TEXTO"
        qInfo.CompareOperator = "="
        qInfo.Obligatorio = True
        lstFil.Add(qInfo)
        qInfo = New LORVAVEX.CONSOFT.CoreFoundation.eBook.EntityObjects.CLS_ReportQuestionInfo
        qInfo.FilterName = "@ANIO"
        qInfo.FilterPrompt = "Año proceso"
        qInfo.FieldType = "NUMERO"
        qInfo.CompareOperator = "="
        qInfo.Obligatorio = True
        lstFil.Add(qInfo)
        qInfo = New LORVAVEX.CONSOFT.CoreFoundation.eBook.EntityObjects.CLS_ReportQuestionInfo
        qInfo.FilterName = "@CLAVE"
        qInfo.FilterPrompt = "clave concepto"
        qInfo.FieldType = "NUMERO"
        qInfo.CompareOperator = "="
        qInfo.Obligatorio = True
        lstFil.Add(qInfo)
        If lrReportInfos.ActualizarPorChk Then
            lnReportId = cBALReports.Save(lrReportInfos, lstFil)
        End If
        ' A positive Id on the object takes precedence over what Save returned. Example: an
        ' existing report with Id 12 and ActualizarPorChk off skips Save and returns 12. When
        ' neither branch applies, the result stays 0.
        If lrReportInfos.Id > 0 Then
            lnReportId = lrReportInfos.Id
        End If

        Return lnReportId
    End Function

    Public Function GetConceptos(RFC As String, Periodo As Integer)

        Dim query As New Text.StringBuilder
        query.AppendLine("DECLARE @CONDICION NVARCHAR(MAX) ")
        query.AppendLine("DECLARE @TIPOREGIMEN NVARCHAR(MAX) ")
        query.AppendLine("DECLARE @CVE_PES NVARCHAR(10) ")
        query.AppendLine("DECLARE @CVE_PES_EXENTO NVARCHAR(10) ")
        query.AppendLine("SET @CVE_PES = '4'  ")
        query.AppendLine("SET @CVE_PES_EXENTO = '7'  ")
        query.AppendFormat("IF {0} >= 2024 BEGIN SET @CVE_PES = '4' END  ", Periodo)
        query.AppendFormat("IF {0} >= 2024 BEGIN SET @CVE_PES_EXENTO = '7' END  ", Periodo)
        ' Receipts and complements are staged once here and reused by all five queries.
        query.AppendLine(String.Format("SELECT NUM_DOC INTO #RECIBO FROM {0} WHERE EmisorRFC = '{1}' AND Cancelado = 0 ", "ReciboNomina_INV", Replace(RFC, "'", "''")))
        query.AppendLine(String.Format("SELECT C.NUM_DOC, FechaPago, TipoRegimen INTO #COMPLEMENTO FROM {0} C 
                                JOIN #RECIBO R ON R.NUM_DOC = C.IdReciboNomina
                                WHERE DATEPART(YEAR,C.FECHAPAGO) = {1}  ", "ComplementoNomina_INV", Periodo))

        ' @CONDICION and @TIPOREGIMEN are reassigned before the fourth and fifth queries, and each
        ' query reads the values set just above it. Moving a query changes the lists it uses.
        query.AppendLine(String.Format("SELECT @CONDICION = CONDICION , @TIPOREGIMEN=TIPOREGIMEN
                                FROM {0} WHERE CLAVE = @CVE_PES AND PERIODO={1} ", "ReglasConceptosVisor", Periodo))
        query.AppendLine(String.Format("SELECT 
                                DATEPART(MONTH,COMPLEMENTO.FechaPago) AS FechaPago,
                                COMPLEMENTO.TipoRegimen,
                                SUM(PERCEPCION.ImporteExento) AS ImporteExento,
                                SUM(PERCEPCION.ImporteGravado) AS ImporteGravado 
                                FROM #COMPLEMENTO COMPLEMENTO
                                INNER JOIN {0} AS PERCEPCION ON PERCEPCION.IdComplementoNomina = COMPLEMENTO.NUM_DOC 
                                WHERE PERCEPCION.TipoPercepcion IN (SELECT VALUE FROM DBO.UTILFN_SPLIT(@CONDICION,',')) 
                                AND COMPLEMENTO.TipoRegimen IN (SELECT VALUE FROM DBO.UTILFN_SPLIT(@TIPOREGIMEN,','))
                                GROUP BY 
                                DATEPART(MONTH,COMPLEMENTO.FechaPago),PERCEPCION.TIPOPERCEPCION, COMPLEMENTO.TIPOREGIMEN", "PercepcionesNomina_INV"))
        ' The second table has every deduction type, with no rule filter, grouped per month,
        ' regime, type, Clave and Concepto.
        query.AppendLine("SELECT DATEPART(MONTH,C.FechaPago) [FechaPago],C.TipoRegimen,  D.Clave,D.TipoDeduccion, sum(D.Importe) [Importe],D.Concepto  FROM DeduccionesNomina_INV D
                            JOIN #COMPLEMENTO C ON C.NUM_DOC = D.IdComplementoNomina
                            group by DATEPART(MONTH,FechaPago), c.TipoRegimen,d.TipoDeduccion,d.Clave,D.Concepto")

        ' The third table holds other payments of type '005'. Importe and SubsidioCausado in the
        ' GROUP BY keep different amounts as separate rows.
        query.AppendLine("SELECT 
                            MONTH(C.FechaPago) AS FechaPago,
                            C.TipoRegimen,
                            SUM(OTROSPAGOS.Importe) AS Importe 
                            FROM #COMPLEMENTO C
                            INNER JOIN OtrosPagosNomina_INV AS OTROSPAGOS ON OTROSPAGOS.IdComplementoNomina = C.NUM_DOC 
                            WHERE 
		                            OTROSPAGOS.TipoOtroPago = ('005') 
                            GROUP BY DATEPART(MONTH,C.FECHAPAGO),OTROSPAGOS.IMPORTE,OTROSPAGOS.SUBSIDIOCAUSADO,OTROSPAGOS.TIPOOTROPAGO,C.TIPOREGIMEN")


        ' If the year has no rule row for this key, the assignment matches nothing and both
        ' variables keep the values from the first lookup. They are not reset to NULL.
        query.AppendLine(String.Format("SELECT @CONDICION = CONDICION , @TIPOREGIMEN=TIPOREGIMEN
                                FROM {0} WHERE CLAVE = @CVE_PES_EXENTO AND PERIODO={1} ", "ReglasConceptosVisor", Periodo))
        ' The fourth table returns only the exempt amounts.
        query.AppendLine(String.Format("SELECT 
                                DATEPART(MONTH,COMPLEMENTO.FechaPago) AS FechaPago,
                                COMPLEMENTO.TipoRegimen,
                                SUM(PERCEPCION.ImporteExento) AS ImporteExento
                                FROM #COMPLEMENTO COMPLEMENTO
                                INNER JOIN {0} AS PERCEPCION ON PERCEPCION.IdComplementoNomina = COMPLEMENTO.NUM_DOC 
                                WHERE PERCEPCION.TipoPercepcion IN (SELECT VALUE FROM DBO.UTILFN_SPLIT(@CONDICION,',')) 
                                AND COMPLEMENTO.TipoRegimen IN (SELECT VALUE FROM DBO.UTILFN_SPLIT(@TIPOREGIMEN,','))
                                GROUP BY 
                                DATEPART(MONTH,COMPLEMENTO.FechaPago),PERCEPCION.TIPOPERCEPCION, COMPLEMENTO.TIPOREGIMEN ", "PercepcionesNomina_INV"))
        ' The fifth lookup uses key 8 as a literal, and the same carry-over applies when no row
        ' matches.
        query.AppendLine(String.Format("SELECT @CONDICION = CONDICION , @TIPOREGIMEN=TIPOREGIMEN
                                FROM {0} WHERE CLAVE = 8 AND PERIODO={1} ", "ReglasConceptosVisor", Periodo))

        query.AppendLine("SELECT DATEPART(MONTH,C.FechaPago) [FechaPago],C.TipoRegimen,  D.Clave,D.TipoDeduccion, sum(D.Importe) [Importe],D.Concepto  FROM DeduccionesNomina_INV D
                            JOIN #COMPLEMENTO C ON C.NUM_DOC = D.IdComplementoNomina
                            WHERE D.TipoDeduccion IN (SELECT VALUE FROM DBO.UTILFN_SPLIT(@CONDICION,','))
                            AND C.TipoRegimen IN (SELECT VALUE FROM DBO.UTILFN_SPLIT(@TIPOREGIMEN,','))
                            group by DATEPART(MONTH,FechaPago), c.TipoRegimen,d.TipoDeduccion,d.Clave,D.Concepto")

        query.AppendLine("DROP TABLE #RECIBO
                            DROP TABLE #COMPLEMENTO")

        ' DataSetResponse fills a DataSet, so each of the five result sets becomes its own table,
        ' named Table, Table1 and so on through Table4 by the adapter.
        Return DataSetResponse(query.ToString, CONFIG.SystemConnectionString)
    End Function

    ''' <summary>
    ''' Runs a query and returns all of its result sets in a DataSet. It is Shared, so it needs no
    ''' instance.
    ''' </summary>
    Public Shared Function DataSetResponse(Query As String, ConnectionString As String) As DataSet

        Try
            Dim SqlDb As New SqlClient.SqlConnection
            Dim SqlConnexion As SqlClient.SqlConnection = Nothing

            With SqlDb
                .ConnectionString = ConnectionString
            End With
            SqlConnexion = SqlDb

            Dim dt As New DataSet()
            ' Fill opens the closed connection itself and closes it again when done, so no
            ' explicit Open is needed. Using disposes the adapter afterwards.
            Using adapter As New SqlClient.SqlDataAdapter(Query, SqlConnexion)
                ' CommandTimeout is in seconds, so a batch may run for up to 999 seconds before it
                ' fails.
                adapter.SelectCommand.CommandTimeout = 999
                adapter.Fill(dt)
            End Using

            Return dt

        Catch ex As Exception
            ' Failures come back with the prefix "DataTableRecord:" and only the original message.
            Throw New Exception(String.Format("DataTableRecord: {0}", ex.Message))
        End Try

    End Function
End Class

End Namespace
