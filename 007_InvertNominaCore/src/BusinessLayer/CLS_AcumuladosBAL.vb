Imports InvertNominaCore.DataLayer

Namespace BusinessLayer
    ''' <summary>
    ''' A worker's accumulated totals per concept for a year, as the payroll keeps them: by month
    ''' (dbTRABACUM_M), by bimester (dbTRABACUM_B) and by year (dbTRABACUM_A), each concept with its
    ''' description (txt79), type (Tipo) from the concepts book (dbENC49) and SAT key (clave_sat) as 51 keeps it (dbCONCEPTOS_CONFIG.REFERENCIA_SAT).
    ''' </summary>
    Public Class CLS_AcumuladosMensualBAL
        Friend Shared ReadOnly Meses As String() = {"Enero", "Febrero", "Marzo", "Abril", "Mayo", "Junio", "Julio", "Agosto", "Septiembre", "Octubre", "Noviembre", "Diciembre"}

        Friend Shared Function GetAcum(ByVal Tabla As String, ByVal Columnas As String, ByVal Trabajador As String, ByVal Empresa As String, ByVal Anio As String) As DataTable
            Return Execute(String.Format("SELECT a.CLAVE_CONCEPTO, c.txt79, {1}, c.cve94 AS Tipo, k.REFERENCIA_SAT AS clave_sat FROM {0} a " &
                                         "LEFT JOIN dbENC49 c ON c.cve93 = a.CLAVE_CONCEPTO LEFT JOIN dbCONCEPTOS_CONFIG k ON k.CLAVE_CONCEPTO = a.CLAVE_CONCEPTO WHERE a.CLAVE_TRABAJADOR = @p0 AND a.CLAVE_EMPRESA = @p1 AND a.ANIO = @p2 " &
                                         "ORDER BY a.CLAVE_CONCEPTO", Tabla, Columnas), Trabajador, Empresa, Anio)
        End Function

        ''' <summary>
        ''' The payroll's accumulated amount per worker and concept (Importe, named Nombre: ImportePagado,
        ''' or Anual for the year) beside what the company's imported receipts, not cancelled, of the worker
        ''' (NumEmpleado) show for that concept (Clave) in the month (Mes 0: the year): the exempt part
        ''' (Exento), the taxable part or the deduction (BaseGravada) and their sum (Comprobacion);
        ''' verificacion is 1 where the sum is the accumulated amount. Trabajador Nothing: every worker.
        ''' </summary>
        Friend Shared Function Conciliacion(ByVal Tabla As String, ByVal Importe As String, ByVal Nombre As String, ByVal Trabajador As String, ByVal Empresa As String, ByVal Anio As String, ByVal Mes As Integer) As DataTable
            Dim recibos As String = "SELECT C.NumEmpleado, X.Clave, SUM(X.Exento) AS Exento, SUM(X.Gravado) AS BaseGravada FROM " &
                "(SELECT IdComplementoNomina, Clave, ImporteExento AS Exento, ImporteGravado AS Gravado FROM PercepcionesNomina_INV " &
                "UNION ALL SELECT IdComplementoNomina, Clave, 0, Importe FROM DeduccionesNomina_INV) X " &
                "INNER JOIN ComplementoNomina_INV C ON C.NUM_DOC = X.IdComplementoNomina INNER JOIN ReciboNomina_INV R ON R.NUM_DOC = C.IdReciboNomina " &
                "WHERE R.Cancelado = 0 AND R.EmisorRFC = (SELECT txt205 FROM dbENC102 WHERE cve153 = @p1) AND YEAR(C.FechaPago) = @p2 AND (@p3 = 0 OR MONTH(C.FechaPago) = @p3) " &
                "GROUP BY C.NumEmpleado, X.Clave"
            Return Execute(String.Format("SELECT a.CLAVE_TRABAJADOR, a.CLAVE_CONCEPTO, c.txt79 AS Descripcion, a.ANIO, c.cve94 AS Tipo, k.REFERENCIA_SAT AS clave_sat, {1} AS {3}, " &
                                         "x.Exento, x.BaseGravada, IFNULL(x.Exento, 0) + IFNULL(x.BaseGravada, 0) AS Comprobacion, " &
                                         "CASE WHEN ROUND(IFNULL(x.Exento, 0) + IFNULL(x.BaseGravada, 0), 2) = ROUND(IFNULL({1}, 0), 2) THEN 1 ELSE 0 END AS verificacion " &
                                         "FROM {0} a LEFT JOIN dbENC49 c ON c.cve93 = a.CLAVE_CONCEPTO LEFT JOIN dbCONCEPTOS_CONFIG k ON k.CLAVE_CONCEPTO = a.CLAVE_CONCEPTO " &
                                         "LEFT JOIN ({2}) x ON x.NumEmpleado = a.CLAVE_TRABAJADOR AND x.Clave = a.CLAVE_CONCEPTO " &
                                         "WHERE (@p0 IS NULL OR a.CLAVE_TRABAJADOR = @p0) AND a.CLAVE_EMPRESA = @p1 AND a.ANIO = @p2 " &
                                         "ORDER BY a.CLAVE_TRABAJADOR, a.CLAVE_CONCEPTO", Tabla, Importe, recibos, Nombre), Trabajador, Empresa, CInt(Anio), Mes)
        End Function

        ''' <summary>The years with accumulated totals of the company (column anio), the latest first.</summary>
        Public Function GetAniosProcesos(ByVal Empresa As String) As DataTable
            Return Execute("SELECT DISTINCT ANIO AS anio FROM dbTRABACUM_M WHERE CLAVE_EMPRESA = @p0 ORDER BY ANIO DESC", Empresa)
        End Function

        Public Function GetAcum(ByVal Trabajador As String, ByVal Empresa As String, ByVal Anio As String, ByVal Tipo As String) As DataTable
            Return GetAcum("dbTRABACUM_M", String.Join(", ", Meses.Select(Function(m) "a." & m & " AS " & m)), Trabajador, Empresa, Anio)
        End Function

        ''' <summary>The month's reconciliation of the worker (Mes: the month's name, as the screen lists it).</summary>
        Public Function GetAcumConciliacion(ByVal Trabajador As String, ByVal Anio As String, ByVal Mes As String, ByVal Tipo As String, ByVal Empresa As String) As DataTable
            Dim numero As Integer = Array.FindIndex(Meses, Function(m) m.Equals(Trim(Mes), StringComparison.OrdinalIgnoreCase)) + 1
            Return Conciliacion("dbTRABACUM_M", "a." & Meses(numero - 1), "ImportePagado", Trabajador, Empresa, Anio, numero)
        End Function
    End Class

    Public Class CLS_AcomuladosBimestralBAL
        Public Function GetAcum(ByVal Trabajador As String, ByVal Empresa As String, ByVal Anio As String, ByVal Tipo As String) As DataTable
            Return CLS_AcumuladosMensualBAL.GetAcum("dbTRABACUM_B", "a.bimestre_1 AS Bimestre_1, a.bimestre_2 AS Bimestre_2, a.bimestre_3 AS Bimestre_3, a.bimestre_4 AS Bimestre_4, a.bimestre_5 AS Bimestre_5, a.bimestre_6 AS Bimestre_6", Trabajador, Empresa, Anio)
        End Function
    End Class

    Public Class CLS_AcumuladosAnualBAL
        Public Function GetAcum(ByVal Trabajador As String, ByVal Empresa As String, ByVal Anio As String, ByVal Tipo As String) As DataTable
            Return CLS_AcumuladosMensualBAL.GetAcum("dbTRABACUM_A", "a.ANUAL AS Anual", Trabajador, Empresa, Anio)
        End Function

        ''' <summary>The year's reconciliation of the worker.</summary>
        Public Function GetAcumConciliacionAnual(ByVal Trabajador As String, ByVal Anio As String, ByVal Tipo As String, ByVal Empresa As String) As DataTable
            Return CLS_AcumuladosMensualBAL.Conciliacion("dbTRABACUM_A", "a.ANUAL", "Anual", Trabajador, Empresa, Anio, 0)
        End Function
    End Class
End Namespace
