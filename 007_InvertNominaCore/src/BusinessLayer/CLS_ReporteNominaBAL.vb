Imports InvertNominaCore.DataLayer

Namespace BusinessLayer
    ''' <summary>The payroll report by worker and concept: the month's reconciliation of every worker of a company.</summary>
    Public Class CLS_ReporteNominaBAL
        ''' <summary>The years with accumulated totals (column Ejercicio), the latest first.</summary>
        Public Function GetEjerciciosAcumulados() As DataTable
            Return Execute("SELECT DISTINCT ANIO AS Ejercicio FROM dbTRABACUM_M ORDER BY ANIO DESC")
        End Function

        ''' <summary>Mes is the month's name, as the screen lists it.</summary>
        Public Function GetCatalogoNominaConciliacion(ByVal Ejercicio As Integer, ByVal Mes As String, ByVal Empresa As String) As DataTable
            Dim numero As Integer = Array.FindIndex(CLS_AcumuladosMensualBAL.Meses, Function(m) m.Equals(Trim(Mes), StringComparison.OrdinalIgnoreCase)) + 1
            Return CLS_AcumuladosMensualBAL.Conciliacion("dbTRABACUM_M", "a." & CLS_AcumuladosMensualBAL.Meses(numero - 1), "ImportePagado", Nothing, Empresa, Ejercicio, numero)
        End Function
    End Class
End Namespace
