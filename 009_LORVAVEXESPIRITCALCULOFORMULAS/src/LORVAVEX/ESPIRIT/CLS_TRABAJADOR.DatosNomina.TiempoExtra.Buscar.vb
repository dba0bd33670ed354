Imports System.Data.SqlClient

Namespace Global.LORVAVEX.ESPIRIT
    ''' <summary>
    ''' What the overtime capture (NC380010), the payroll review by worker (NC420010) and the worker
    ''' search by account or identifier (NC910010) read and write.
    ''' </summary>
    Partial Public Class CLS_TRABAJADOR

        ''' <summary>The worker's payroll data: payroll type, shift, RFC and how the worker is paid.</summary>
        Public Overridable Sub GetTrabajadorDatosNomina()
            Dim dt As DataTable = Consulta("sp_CLS_TRABAJADOR_GetDatosNomina_", New SqlParameter("@CLAVE_TRABAJADOR", Clave.Trim))
            If dt.Rows.Count = 0 Then Return
            Dim r As DataRow = dt.Rows(0)
            RFC = Convert.ToString(r("rfc"))
            ClaveTipoNomina = Convert.ToString(r("CLAVE_TIPO_NOMINA"))
            ClaveTurno = Convert.ToString(r("CLAVE_TURNO"))
            TipoPago = Convert.ToString(r("tipo_pago"))
        End Sub

        ''' <summary>True when the worker already has overtime on the date, in the week and period, in the company.</summary>
        Public Function ValidaTiempoExtra(ByVal Periodo As String, ByVal Semana As Integer, ByVal Empresa As String, ByVal Fecha As Date, ByVal TiempoExtra As Integer,
                                          ByVal Descanso As Integer, ByVal Festivo As Integer, ByVal ExtraFijo As Integer, ByVal CuartosExtras As Integer) As Boolean
            Return Consulta("sp_CLS_TRABAJADOR_ValidaTiempoExtra_", New SqlParameter("@CLAVE_TRABAJADOR", Clave.Trim), New SqlParameter("@CLAVE_PERIODO", Periodo),
                            New SqlParameter("@SEMANA", Semana), New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@FECHA", Fecha.Date)).Rows.Count > 0
        End Function

        ''' <summary>Records the worker's overtime hours, rest days, holidays, fixed extras and extra quarter-hours of the day.</summary>
        Public Sub InsertTiempoExtraEmpresa(ByVal Periodo As String, ByVal Fecha As Date, ByVal Semana As Integer, ByVal TiempoExtra As Double, ByVal Descanso As Double,
                                            ByVal Festivo As Double, ByVal ExtraFijo As Double, ByVal CuartosExtras As Double, ByVal Empresa As String)
            Consulta("sp_CLS_TRABAJADOR_InsertTiempoExtraEmpresa_", New SqlParameter("@CLAVE_TRABAJADOR", Clave.Trim), New SqlParameter("@CLAVE_PERIODO", Periodo),
                     New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@FECHA", Fecha.Date), New SqlParameter("@SEMANA", Semana),
                     New SqlParameter("@HORAS", TiempoExtra), New SqlParameter("@DESCANSOS", Descanso), New SqlParameter("@FESTIVOS", Festivo),
                     New SqlParameter("@EXTRA_FIJOS", ExtraFijo), New SqlParameter("@CUARTOS_EXTRAS", CuartosExtras))
        End Sub

        Public Sub DeleteTiempoExtra(ByVal Id As Double)
            Consulta("sp_CLS_TRABAJADOR_DeleteTiempoExtra_", New SqlParameter("@ID", CInt(Id)))
        End Sub

        ''' <summary>The worker's overtime of the year (ID, CLAVE_PERIODO, fecha, semana, tiempo_extra, descansos, festivos, extrafijos, cuartos_extras).</summary>
        Public Function GetTiempoExtraByEjercicio(ByVal Ejercicio As Integer) As DataTable
            Return Consulta("sp_CLS_TRABAJADOR_GetTiempoExtraByEjercicio_", New SqlParameter("@CLAVE_TRABAJADOR", Clave.Trim), New SqlParameter("@EJERCICIO", Ejercicio))
        End Function

        ''' <summary>The workers of the company's payroll type calculated in its current period (CLAVE_TRABAJADOR, nombre_completo).</summary>
        Public Shared Function GetTrabajadoresCalculoNominaPorEmpresa(ByVal Login As String, ByVal Empresa As String, ByVal TipoNomina As String) As DataTable
            Return Consulta("sp_CLS_TRABAJADOR_GetTrabajadoresCalculoNominaPorEmpresa_", New SqlParameter("@LOGIN", Login), New SqlParameter("@CLAVE_EMPRESA", Empresa),
                            New SqlParameter("@TIPO_NOMINA", TipoNomina))
        End Function

        ''' <summary>
        ''' The workers whose bank account (Tipo 0), card number (1), CLABE (2), social security number
        ''' (3), RFC (4) or CURP (5) holds the text: CLAVE_EMPRESA, CLAVE_TRABAJADOR, NOMBRE, ACTIVO and that column.
        ''' </summary>
        Public Shared Function GetBuscar(ByVal Tipo As Integer, ByVal Texto As String) As DataTable
            Return Consulta("sp_CLS_TRABAJADOR_GetBuscar_", New SqlParameter("@TIPO", Tipo), New SqlParameter("@TEXTO", Texto))
        End Function

    End Class
End Namespace
