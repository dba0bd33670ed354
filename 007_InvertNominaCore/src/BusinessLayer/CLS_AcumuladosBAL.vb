Imports InvertNominaCore.DataLayer

Namespace BusinessLayer
    ''' <summary>
    ''' A worker's accumulated totals per concept for a year, as the payroll keeps them: by month
    ''' (dbTRABACUM_M), by bimester (dbTRABACUM_B) and by year (dbTRABACUM_A), each concept with its
    ''' description (txt79), type (Tipo) and SAT key (clave_sat) from the concepts book (dbENC49).
    ''' </summary>
    Public Class CLS_AcumuladosMensualBAL
        Private Shared ReadOnly Meses As String() = {"Enero", "Febrero", "Marzo", "Abril", "Mayo", "Junio", "Julio", "Agosto", "Septiembre", "Octubre", "Noviembre", "Diciembre"}

        Friend Shared Function GetAcum(ByVal Tabla As String, ByVal Columnas As String, ByVal Trabajador As String, ByVal Empresa As String, ByVal Anio As String) As DataTable
            Return Execute(String.Format("SELECT a.CLAVE_CONCEPTO, c.txt79, {1}, c.cve94 AS Tipo, c.cve95 AS clave_sat FROM {0} a " &
                                         "LEFT JOIN dbENC49 c ON c.cve93 = a.CLAVE_CONCEPTO WHERE a.CLAVE_TRABAJADOR = @p0 AND a.CLAVE_EMPRESA = @p1 AND a.ANIO = @p2 " &
                                         "ORDER BY a.CLAVE_CONCEPTO", Tabla, Columnas), Trabajador, Empresa, Anio)
        End Function

        ''' <summary>The years with accumulated totals of the company (column anio), the latest first.</summary>
        Public Function GetAniosProcesos(ByVal Empresa As String) As DataTable
            Return Execute("SELECT DISTINCT ANIO AS anio FROM dbTRABACUM_M WHERE CLAVE_EMPRESA = @p0 ORDER BY ANIO DESC", Empresa)
        End Function

        Public Function GetAcum(ByVal Trabajador As String, ByVal Empresa As String, ByVal Anio As String, ByVal Tipo As String) As DataTable
            Return GetAcum("dbTRABACUM_M", String.Join(", ", Meses.Select(Function(m) "a." & m & " AS " & m)), Trabajador, Empresa, Anio)
        End Function

        ''' <summary>
        ''' The month's paid amount per concept (ImportePagado) for the worker; Mes is the month's
        ''' name as the screen lists it.
        ''' </summary>
        Public Function GetAcumConciliacion(ByVal Trabajador As String, ByVal Anio As String, ByVal Mes As String, ByVal Tipo As String, ByVal Empresa As String) As DataTable
            Dim mesColumna As String = Meses.First(Function(m) m.Equals(Trim(Mes), StringComparison.OrdinalIgnoreCase))
            Dim dt As DataTable = GetAcum("dbTRABACUM_M", "a." & mesColumna & " AS ImportePagado", Trabajador, Empresa, Anio)
            dt.Columns("txt79").ColumnName = "Descripcion"
            Return dt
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

        ''' <summary>The year's accumulated amount per concept (Anual) for the worker, with its year.</summary>
        Public Function GetAcumConciliacionAnual(ByVal Trabajador As String, ByVal Anio As String, ByVal Tipo As String, ByVal Empresa As String) As DataTable
            Dim dt As DataTable = CLS_AcumuladosMensualBAL.GetAcum("dbTRABACUM_A", "a.ANUAL AS Anual, a.ANIO", Trabajador, Empresa, Anio)
            dt.Columns("txt79").ColumnName = "Descripcion"
            Return dt
        End Function
    End Class
End Namespace
