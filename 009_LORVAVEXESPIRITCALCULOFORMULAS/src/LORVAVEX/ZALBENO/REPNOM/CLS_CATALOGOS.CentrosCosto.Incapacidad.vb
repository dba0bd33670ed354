Imports System.Data.SqlClient

Namespace Global.LORVAVEX.ZALBENO.REPNOM
''' <summary>The catalogs that the staffing, contract, incapacity and incidence screens of CAPTURAS_INVERT offer.</summary>
Partial Public Class CLS_CATALOGOS

    ''' <summary>The company's cost centers (CLAVE_CENTRO, nombre_centro).</summary>
    Public Shared Function GetCatalogoCentrosCostoByEmpresa(ByVal Empresa As String) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetCatalogoCentrosCostoByEmpresa_", New SqlParameter("@CLAVE_EMPRESA", Empresa))
    End Function

    ''' <summary>The company's departments of the cost center (CLAVE_DEPTO, nombre_depto, clave_centro).</summary>
    Public Shared Function GetCatalogoDepartamentosByCentroCostoPfl(ByVal Login As String, ByVal Empresa As String, ByVal Centro As String) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetCatalogoDepartamentosByCentroCostoPfl_", New SqlParameter("@LOGIN", Login), New SqlParameter("@CLAVE_EMPRESA", Empresa),
                        New SqlParameter("@CLAVE_CENTRO", Centro))
    End Function

    ''' <summary>The IMSS insurance branches of an incapacity (CLAVE_RAMA, descripcion).</summary>
    Public Shared Function GetCatalogoRamaImss() As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetCatalogoRamaImss_")
    End Function

    ''' <summary>The work risks, by branch (CLAVE_RAMA, CLAVE_RIESGO, descripcion).</summary>
    Public Shared Function GetCatalogoRiesgosTrabajo() As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetCatalogoRiesgosTrabajo_")
    End Function

    ''' <summary>The sequels of an incapacity, by branch (CLAVE_RAMA, CLAVE_SECUELA, descripcion).</summary>
    Public Shared Function GetCatalogoSecuelasIncapacidad() As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetCatalogoSecuelasIncapacidad_")
    End Function
End Class
End Namespace
