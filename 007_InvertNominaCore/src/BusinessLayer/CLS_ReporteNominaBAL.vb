Imports InvertNominaCore.DataLayer

Namespace BusinessLayer
    ''' <summary>The payroll report by worker and concept, on the payroll's accumulated totals (dbTRABACUM_M).</summary>
    Public Class CLS_ReporteNominaBAL
        ''' <summary>The years with accumulated totals (column Ejercicio), the latest first.</summary>
        Public Function GetEjerciciosAcumulados() As DataTable
            Return Execute("SELECT DISTINCT ANIO AS Ejercicio FROM dbTRABACUM_M ORDER BY ANIO DESC")
        End Function

        ''' <summary>
        ''' The month's paid amount (ImportePagado) of every worker of the company per concept; Mes
        ''' is the month's name as the screen lists it.
        ''' </summary>
        Public Function GetCatalogoNominaConciliacion(ByVal Ejercicio As Integer, ByVal Mes As String, ByVal Empresa As String) As DataTable
            Return Execute(String.Format("SELECT a.CLAVE_TRABAJADOR, a.CLAVE_CONCEPTO, c.txt79 AS Descripcion, c.cve94 AS Tipo, a.{0} AS ImportePagado, c.cve95 AS clave_sat " &
                                         "FROM dbTRABACUM_M a LEFT JOIN dbENC49 c ON c.cve93 = a.CLAVE_CONCEPTO WHERE a.ANIO = @p0 AND a.CLAVE_EMPRESA = @p1 " &
                                         "ORDER BY a.CLAVE_TRABAJADOR, a.CLAVE_CONCEPTO", MonthName(Array.IndexOf(MonthNames, Trim(Mes).ToLower) + 1)), Ejercicio, Empresa)
        End Function

        Private Shared ReadOnly MonthNames As String() = {"enero", "febrero", "marzo", "abril", "mayo", "junio", "julio", "agosto", "septiembre", "octubre", "noviembre", "diciembre"}

        Private Shared Function MonthName(ByVal Month As Integer) As String
            Return MonthNames(Month - 1)
        End Function
    End Class
End Namespace
