' Loads a company's payroll parameters into one object, one property per parameter, from a stored
' procedure that returns name and value pairs. Each of the three load methods only picks the
' procedure and its keys; Load runs it and assigns each returned value to the property whose name
' matches. Because assignment goes by name, the PARAMETRO values the procedures return must match
' these property names. A parameter the procedure doesn't return keeps whatever the object held
' before.
Imports System.Data.SqlClient

Namespace Global.LORVAVEX.ESPIRIT
''' <summary>
''' The calculation parameters of a company as they apply to one worker: wage bases, cut-off types,
''' premiums and the formulario that calculates the payroll. The date ranges are set from the
''' period by MOD_GLOBAL.SetVariablesDeEntorno and MOD_TABLAS.
''' </summary>
Public Class CLS_PARAMS02

    ''' <summary>
    ''' String properties start as empty strings, so a parameter that is missing or NULL reads as ""
    ''' rather than Nothing. Numeric, Boolean and Date properties keep their type defaults: 0, False
    ''' and Date.MinValue.
    ''' </summary>
    Public Property ClaveCompania As String = ""
    Public Property ClaveFormulario As String = ""
    Public Property Modo_Operacion As String = ""
    Public Property TipoTrabajador As String = ""
    Public Property SINDICALIZADOS As String = ""
    Public Property SocioActivo As String = ""
    Public Property PagoVigencia As String = ""
    Public Property PagoConfianza As Boolean
    Public Property PagoSindical As Boolean
    Public Property DiasAplica As Integer
    Public Property TipoCorteAusentismo As String = ""
    Public Property TipoCorteVacaciones As String = ""
    Public Property TipoCorteIncapacidades As String = ""
    Public Property FechaFaltaInicial As Date
    Public Property FechaFaltaFinal As Date
    Public Property FechaVacacionesInicial As Date
    Public Property FechaVacacionesFinal As Date
    Public Property FechaIncapacidadInicial As Date
    Public Property FechaIncapacidadFinal As Date
    Public Property SalarioMinimoDf As Double
    Public Property SalarioMinimoZona As Double
    Public Property UMA_Diario As Double
    Public Property FactorSubcidio As Double
    Public Property Subsidio_Incap As Integer
    Public Property ISPTProyectaPeriodo As Integer
    Public Property DiasProyecta As Double
    Public Property TipoCambio As Double
    Public Property PrimaDominical As Double
    Public Property PrimaDominicalAutomatica As Boolean
    Public Property NoPagaPrimaDominicalDepto As String = ""
    Public Property NoPagaPrimaDominicalPuesto As String = ""
    Public Property NoPagaPrimaDominicalTT As String = ""
    Public Property TipoPrimaVacacional As String = ""
    Public Property Frecuencia_PrimaVac As String = ""
    Public Property CuartosExtras As Double
    Public Property Alimentos As Double
    Public Property DescuentoComedor As Boolean
    Public Property CuotaSindicalMonto As Double
    Public Property CuotaSindicalPorcentaje As Double
    Public Property InscripcionSindical As Double
    Public Property SeguroVidaConfianza As Double
    Public Property SeguroVidaSindicato As Double
    Public Property PolizaSeguroInfonavit As Double
    Public Property PremioAsistenciaCp As Double
    Public Property PremioAsistenciaCc As Double
    Public Property PremioAsistenciaSp As Double
    Public Property PremioAsistenciaSc As Double
    Public Property PremioPuntualidadCp As Double
    Public Property PremioPuntualidadCc As Double
    Public Property PremioPuntualidadSp As Double
    Public Property PremioPuntualidadSc As Double
    Public Property Trab_p_asis As String = ""
    Public Property Trab_p_punt As String = ""
    Public Property FondoAhorroCp As Double
    Public Property FondoAhorroCc As Double
    Public Property FondoAhorroSp As Double
    Public Property FondoAhorroSc As Double
    Public Property NoPagaFondoDepto As String = ""
    Public Property NoPagaFondoPuesto As String = ""
    Public Property ValesDespensaCp As Double
    Public Property ValesDespensaCc As Double
    Public Property ValesDespensaSP As Double
    Public Property ValesDespensaSc As Double
    Public Property ValesFormaPago As Integer
    Public Property ConceptosIETU As String = ""
    Public Property ConceptosPrevisionSocial As String = ""
    Public Property Conceptos2pSn As String = ""
    Public Property _2PorcientoSobreNomina As Double
    Public Property PS_Mensual As Double
    Public Property SocioPorcentaje As Double

    ''' <summary>The parameters of the worker's company.</summary>
    Public Sub LoadParametrosByTrabajador(ClaveTrabajador As String, CveEmpresa As String)
        ' The key is trimmed before Load's Try, so a Nothing ClaveTrabajador or CveEmpresa throws
        ' to the caller instead of showing a message.
        Load("sp_CLS_PARAMS02_GetParametrosByTrabajador_", New SqlParameter("@CLAVE_TRABAJADOR", ClaveTrabajador.Trim), New SqlParameter("@CVEEMPRESA", CveEmpresa.Trim))
    End Sub

    ''' <summary>The parameters of the worker's company for a fiscal year.</summary>
    Public Sub LoadParametrosByTrabajadorByEjercicio(ClaveTrabajador As String, Ejercicio As Integer)
        ' Ejercicio goes to the procedure as an Integer; only the worker key is trimmed.
        Load("sp_CLS_PARAMS02_GetParametrosByTrabajadorByEjercicio_", New SqlParameter("@CLAVE_TRABAJADOR", ClaveTrabajador.Trim), New SqlParameter("@EJERCICIO", Ejercicio))
    End Sub

    ''' <summary>The parameters of the system, with no worker.</summary>
    Public Sub LoadParametrosSistema()
        ' With no parameters the ParamArray is empty, and AddRange adds nothing.
        Load("sp_CLS_PARAMS02_GetParametrosSistema_")
    End Sub

    ''' <summary>
    ''' Runs the procedure on the SIST connection: each row (PARAMETRO, VALOR) sets the property of
    ''' that name. A parameter with no row keeps its value; an error is shown.
    ''' </summary>
    Private Sub Load(Procedimiento As String, ParamArray Parametros() As SqlParameter)
        ' Every failure inside is shown and not rethrown, so the caller can't tell a failed load
        ' from a good one. Properties already assigned keep their new values.
        Try
            Dim dt As New DataTable
            Using cn As New SqlConnection(gCONFIG.CONN_STRING_SIST)
                ' CommandTimeout is in seconds.
                Dim cmd As New SqlCommand(Procedimiento, cn) With {.CommandType = CommandType.StoredProcedure, .CommandTimeout = 30000}
                cmd.Parameters.AddRange(Parametros)
                Using da As New SqlDataAdapter(cmd)
                    ' Fill opens the closed connection and closes it again. The Using still
                    ' disposes it if Fill throws.
                    da.Fill(dt)
                End Using
            End Using
            ' Rows are applied in the order the procedure returns them. If a name appears twice,
            ' the later row's value wins.
            For Each row As DataRow In dt.Rows
                ' CallByName with CallType.Let assigns through late binding, converting VALOR to
                ' the property's type; for example, "30" for DiasAplica becomes 30. A name that
                ' matches no property, or a value that won't convert, throws and ends the loop.
                ' Renaming a property therefore breaks the load of that parameter.
                If Not IsDBNull(row("VALOR")) Then CallByName(Me, CStr(row("PARAMETRO")).Trim, CallType.Let, row("VALOR"))
            Next
        Catch ex As Exception
            ' The procedure name in the message shows which of the three loads failed.
            MessageBox.Show("CLS_PARAMS02." & Procedimiento & " : " & ex.Message)
        End Try
    End Sub

End Class
End Namespace
