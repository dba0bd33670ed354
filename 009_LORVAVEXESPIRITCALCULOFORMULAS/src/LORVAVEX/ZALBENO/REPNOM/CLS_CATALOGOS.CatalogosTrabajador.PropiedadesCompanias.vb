Imports System.Data.SqlClient

Namespace Global.LORVAVEX.ZALBENO.REPNOM
''' <summary>The catalogs that the concept, company and employee captures of CAPTURAS_INVERT offer (NC510011, NC560011, NC100010).</summary>
Partial Public Class CLS_CATALOGOS

    ''' <summary>The adjustment concepts of the type (CVE_CON, CVE_DES) that a deduction may name as its negative reference, after the blank key.</summary>
    Public Shared Function GetConceptosAjustes(ByVal Tipo As String) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetConceptosAjustes_", New SqlParameter("@TIPO", Tipo))
    End Function

    ''' <summary>The SAT's tax regimes (CLAVE, DESCRIPCION).</summary>
    Public Shared Function GetRegimenFiscalSAT() As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetRegimenFiscalSAT_")
    End Function

    ''' <summary>The banks the payroll is paid through (clave, nombre).</summary>
    Public Shared Function GetCatalogoBancos() As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetCatalogoBancos_")
    End Function

    ''' <summary>How a period's ISR is projected (CLAVE, DESCRIPCION).</summary>
    Public Shared Function GetCatalogoCriteriosISR() As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetCatalogoCriteriosISR_")
    End Function

    ''' <summary>The ways a company operates (CLAVE, DESCRIPCION).</summary>
    Public Shared Function GetCatalogoModoOperacion() As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetCatalogoModoOperacion_")
    End Function

    ''' <summary>The positions of the department a hire may take (as GetCatalogoPuestosDeptoPfl).</summary>
    Public Shared Function GetCatalogoPuestosDeptoABCPfl(ByVal Login As String, ByVal Empresa As String, ByVal Depto As String) As DataTable
        Return GetCatalogoPuestosDeptoPfl(Login, Empresa, Depto)
    End Function

    ''' <summary>The SAT's kinds of working day (ID, DESCRIPCION).</summary>
    Public Shared Function GetCatalogoTiposJornada() As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetCatalogoTiposJornada_")
    End Function

    ''' <summary>The SAT's hiring regimes (CLAVE, DESCRIPCION).</summary>
    Public Shared Function GetCatalogoRegimenContratacion() As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetCatalogoRegimenContratacion_")
    End Function

    ''' <summary>The documents that prove a level of studies (clave, descripcion).</summary>
    Public Shared Function GetCatalogoSTPSProbatorios() As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetCatalogoSTPSProbatorios_")
    End Function

    ''' <summary>The ways a worker is paid (descripcion).</summary>
    Public Shared Function GetCatalogoTiposPago() As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetCatalogoTiposPago_")
    End Function

    ''' <summary>The change reasons of every company (CLAVE_CAUSA, descripcion).</summary>
    Public Shared Function GetCatalogoCambioPuesto() As DataTable
        Return GetCatalogoCambioPuestoByEmpresa("")
    End Function

    ''' <summary>The company's change reasons (CLAVE_CAUSA, descripcion); with "" those of every company.</summary>
    Public Shared Function GetCatalogoCambioPuestoByEmpresa(ByVal Empresa As String) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetCatalogoCambioPuestoByEmpresa_", New SqlParameter("@CLAVE_EMPRESA", Empresa))
    End Function

    ''' <summary>Each position with its department (CLAVE_DEPTO, CLAVE_PUESTO).</summary>
    Public Shared Function GetRelacionDepartamentoPuesto() As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetRelacionDepartamentoPuesto_")
    End Function

    ''' <summary>The company's integration factors by seniority (CLAVE_FACTOR, nombre_factor, tipo_trabajador, antiguedad, factor_integracion).</summary>
    Public Shared Function GetCatalogoTiposIntegracionPfl(ByVal Login As String, ByVal Empresa As String) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetCatalogoTiposIntegracionPfl_", New SqlParameter("@LOGIN", Login), New SqlParameter("@CLAVE_EMPRESA", Empresa))
    End Function

    ''' <summary>The company's shifts (CLAVE_HORARIO, descripcion).</summary>
    Public Shared Function GetCatalogoTurnosByEmpresa(ByVal Empresa As String) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetCatalogoTurnosByEmpresa_", New SqlParameter("@CLAVE_EMPRESA", Empresa))
    End Function

    ''' <summary>The worker's clock settings in the company (CLAVE_TRABAJADOR, CLAVE_JEFE, permitir_checar, requiere_checar, horas_extras, horario_flexible, prima_dominical, festivos_trabajados).</summary>
    Public Shared Function GetRelojKardexByTrabajadorABC_(ByVal ClaveTrabajador As String, ByVal Empresa As String) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetRelojKardexByTrabajadorABC_", New SqlParameter("@CLAVE_TRABAJADOR", ClaveTrabajador), New SqlParameter("@CLAVE_EMPRESA", Empresa))
    End Function

    ''' <summary>Whether the company gives workers' keys itself (GetPropiedadesCatalogoCompanias).</summary>
    Public Property CLAVE_AUTOMATICA As Boolean
    ''' <summary>Whether a given key is kept as typed (RESPETA_CVETRAB SI).</summary>
    Public Property RESPETA_CVETRAB As Boolean
    ''' <summary>The hours (CC_HORAINI to CC_HORAFIN, as "yyyy-MM-dd HH:mm:ss") and days in which workers' changes take the same day.</summary>
    Public Property CC_APLICA As Boolean
    Public Property CC_APLICADIASIG As Boolean
    Public Property CC_APLICAFINSEM As Boolean
    Public Property CC_LUN As Boolean
    Public Property CC_MAR As Boolean
    Public Property CC_MIE As Boolean
    Public Property CC_JUE As Boolean
    Public Property CC_VIE As Boolean
    Public Property CC_SAB As Boolean
    Public Property CC_DOM As Boolean
    Public Property CC_HORAINI As String = ""
    Public Property CC_HORAFIN As String = ""

    ''' <summary>Reads what the company capture (NC560011) keeps of the company: how workers' keys are given and the hours of changes.</summary>
    Public Sub GetPropiedadesCatalogoCompanias(ByVal Empresa As String)
        Dim dt As DataTable = Catalogo("sp_CAT_GetEmpresas_", New SqlParameter("@CLAVE_COMPANIA", Empresa))
        If dt.Rows.Count = 0 Then Return
        Dim r As DataRow = dt.Rows(0)
        CLAVE_AUTOMATICA = CInt(r("CLAVE_AUTOMATICA")) = 1
        RESPETA_CVETRAB = CStr(r("RESPETA_CVETRAB")) = "SI"
        CC_APLICA = CInt(r("CC_APLICA")) = 1
        CC_APLICADIASIG = CInt(r("CC_APLICADIASIG")) = 1
        CC_APLICAFINSEM = CInt(r("CC_APLICAFINSEM")) = 1
        CC_LUN = CInt(r("CC_LUN")) = 1
        CC_MAR = CInt(r("CC_MAR")) = 1
        CC_MIE = CInt(r("CC_MIE")) = 1
        CC_JUE = CInt(r("CC_JUE")) = 1
        CC_VIE = CInt(r("CC_VIE")) = 1
        CC_SAB = CInt(r("CC_SAB")) = 1
        CC_DOM = CInt(r("CC_DOM")) = 1
        CC_HORAINI = CDate(r("CC_HORAINI")).ToString("yyyy-MM-dd HH:mm:ss")
        CC_HORAFIN = CDate(r("CC_HORAFIN")).ToString("yyyy-MM-dd HH:mm:ss")
    End Sub

    ''' <summary>True when the date is one of the holidays (day and month) of the company read last (GetPropiedadesCatalogoCompanias) or of every company.</summary>
    Public Function GetEsFestivoByFecha(ByVal Fecha As Date) As Boolean
        Return Catalogo("sp_CLS_CATALOGOS_GetEsFestivoByFecha_", New SqlParameter("@DIA", Fecha.Day), New SqlParameter("@MES", Fecha.Month)).Rows.Count > 0
    End Function
End Class
End Namespace
