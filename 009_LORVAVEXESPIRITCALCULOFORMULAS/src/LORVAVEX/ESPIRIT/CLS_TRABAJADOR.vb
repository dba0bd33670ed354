Imports System.Data.SqlClient

Namespace Global.LORVAVEX.ESPIRIT
    ''' <summary>
    ''' A worker: the worker's record (CLS_TrabajadorInfo) with what the payroll calculation reads
    ''' besides: benefit factors, Infonavit credit days, prior-period totals and the kardex (the
    ''' worker's affiliation movements with their salaries).
    ''' </summary>
    Public Class CLS_TRABAJADOR
        Inherits LORVAVEX.ESPIRIT.Layers.CLS_TrabajadorInfo

        Public Property SueldoMensual As Double
        Public Property CuotaSindPuesto As Double
        Public Property FACTOR_SD As Double
        Public Property Puesto_Tope_Sm As Double
        Public Property Puesto_Proy_Importe As Double
        Public Property CategoriaFactor As String = ""
        Public Property AntFactor As Double
        Public Property f_agui As Double
        Public Property f_vaca As Double
        Public Property f_pvaca As Double
        Public Property Dias_AntiguedadVig As Integer
        Public Property AltaEnPeriodo As Boolean
        Public Property EsPagadora As Boolean
        Public Property Aplica_Dev_ISR As Boolean
        Public Property Aplica_Cobro_Subs As Boolean
        Public Property Aplica_PsFiscal As String = "NO"
        Public Property Aplica_Uma As String = "NO"

        Public Property Vales_Frecuencia As Integer
        Public Property Vales_Mes As Integer
        Public Property Vales_Tipo As Integer
        Public Property Vales_Valor As Double

        Public Property Rel_permitir_checar As String
        Public Property Rel_horas_extras As String
        Public Property Rel_horario_flexible As String
        Public Property Rel_prima_dominical As String
        Public Property Rel_festivos_trabajados As String
        Public Property Rel_clave_supervisor As String

        Public Property AplicaInfonavit As Boolean
        Public Property InfonavitProporcional As Boolean
        Public Property DiasTopeInfonavit As Integer
        Public Property DiasConfianzaInfonavit As Integer
        Public Property DiasCalculoInfonavit As Integer
        Public Property Tipo_mov_infonavit As Integer
        Public Property Fecha_mov_infonavit As Date

        ''' <summary>The totals of the prior period, by concept (GetDatosAnterioresCalculo).</summary>
        Public Property ISR_anterior2 As Double
        Public Property PGR1_anterior2 As Double
        Public Property DVIG_anterior2 As Double
        Public Property DIAS_anterior2 As Double
        Public Property DVAC_anterior2 As Double
        Public Property DPEND_anterior2 As Double
        Public Property IMP1_anterior2 As Double
        Public Property SUBS_anterior2 As Double
        Public Property SUBN_anterior2 As Double
        Public Property AJUSTE_anterior2 As Double
        Public Property CRED_anterior2 As Double

        ''' <summary>The salaries in force by the salary validity table (MovimientoEnPeriodoActualVigenciasSueldoDiario).</summary>
        Protected _vig_sueldo_diario As Double
        Protected _vig_sueldo_integrado As Double
        Protected _vig_septimo_dia As Double
        Protected _vig_sueldo_diario_Prom As Double
        Protected _vig_sueldo_integrado_Prom As Double

        ''' <summary>The worker's affiliation movements (fecha_movimiento, tipo_movimiento and salaries).</summary>
        Protected _kardex As DataTable

        Public Sub LoadKardexBasico()
            LoadKardexBasicoByFecha(New Date(9999, 12, 31))
        End Sub

        ''' <summary>The kardex of a remainder payroll: the same movements.</summary>
        Public Sub LoadKardexBasicoRema()
            LoadKardexBasico()
        End Sub

        ''' <summary>The movements up to the date (a termination date leaves out later ones).</summary>
        Public Sub LoadKardexBasicoByFecha(ByVal Fecha As Date)
            LoadDatosBasicos()
            _kardex = Consulta("sp_CLS_TRABAJADOR_GetKardexBasico_", New SqlParameter("@CLAVE_TRABAJADOR", Clave.Trim), New SqlParameter("@FECHA", Fecha))
            ' The salaries in force on the date: those of the last movement up to it.
            For Each row As DataRow In _kardex.Select("", "fecha_movimiento DESC").Take(1)
                SueldoDiario = CDbl(row("salario_diario"))
                SueldoIntegrado = CDbl(row("salario_integrado"))
            Next
        End Sub

        ''' <summary>
        ''' The latest movement of the type ("A" alta, "R" reingreso, "M" salary change; "" any type) up to
        ''' the date, or Nothing; the kardex must have been loaded.
        ''' </summary>
        Public Function GetUltimoMovimiento(ByVal Fecha As Date, ByVal Tipo As String) As DataRow
            For Each row As DataRow In _kardex.Select("", "fecha_movimiento DESC")
                If (Tipo = "" OrElse CStr(row("tipo_movimiento")).Trim = Tipo) AndAlso CDate(row("fecha_movimiento")) <= Fecha Then Return row
            Next
            Return Nothing
        End Function

        ''' <summary>The worker's salaries in force for the payroll type (SUELDO_D, SUELDO_I, SEP_DIA, SD_PROM, SI_PROM), or Nothing.</summary>
        Public Function GetVigenciasSueldoDiario(ByVal CveCompania As String, ByVal TipoNomina As String) As DataRow
            Dim dt As DataTable = Consulta("sp_CLS_TRABAJADOR_GetVigenciasSueldoDiario_", New SqlParameter("@CLAVE_TRABAJADOR", Clave.Trim), New SqlParameter("@CVEEMPRESA", CveCompania.Trim), New SqlParameter("@TIPONOMINA", TipoNomina.Trim))
            If dt.Rows.Count = 0 Then Return Nothing
            Return dt.Rows(0)
        End Function

        ''' <summary>The daily salary in force by the salary validity table (MovimientoEnPeriodoActualVigenciasSueldoDiario).</summary>
        Public ReadOnly Property vig_sueldo_diario As Double
            Get
                Return _vig_sueldo_diario
            End Get
        End Property

        ''' <summary>The worker's absences, a row a day (fecha_ausentismo, tipo_ausentismo, clasificacion, duracion).</summary>
        Public Function GetAusentismos() As DataTable
            Return Consulta("sp_CLS_TRABAJADOR_GetAusentismos_", New SqlParameter("@CLAVE_TRABAJADOR", Clave.Trim))
        End Function

        ''' <summary>True when the salary validity table holds the worker's salaries for the payroll type.</summary>
        Public Function GetValidaSueldosVigenciaMovimiento(ByVal CveCompania As String, ByVal TipoNomina As String) As Boolean
            Return GetVigenciasSueldoDiario(CveCompania, TipoNomina) IsNot Nothing
        End Function

        Protected Shared Function Consulta(ByVal Procedimiento As String, ByVal ParamArray Parametros() As SqlParameter) As DataTable
            Dim dt As New DataTable
            Using cn As New SqlConnection(gCONFIG.CONN_STRING_SIST)
                Dim cmd As New SqlCommand(Procedimiento, cn) With {.CommandType = CommandType.StoredProcedure, .CommandTimeout = 30000}
                cmd.Parameters.AddRange(Parametros)
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(dt)
                End Using
            End Using
            Return dt
        End Function

    End Class
End Namespace
