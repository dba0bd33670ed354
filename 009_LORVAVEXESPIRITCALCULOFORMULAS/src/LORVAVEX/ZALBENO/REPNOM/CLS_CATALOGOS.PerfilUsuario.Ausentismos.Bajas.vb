Imports System.Data.SqlClient

Namespace Global.LORVAVEX.ZALBENO.REPNOM
''' <summary>The catalogs that the worker's tabs and the termination screens of CAPTURAS_INVERT offer.</summary>
Partial Public Class CLS_CATALOGOS

    ''' <summary>Whether the user's profile sees the requisition workers ("SI"), read by GetPropiedadesPerfilUsuario.</summary>
    Public Property Perfil_ReqAcceso As String = "NO"
    ''' <summary>Whether the user's profile may change the requisition workers ("SI").</summary>
    Public Property Perfil_ReqModifica As String = "NO"

    ''' <summary>Reads the properties of the user's profile (Perfil_ReqAcceso, Perfil_ReqModifica); "NO" when the user has none.</summary>
    Public Sub GetPropiedadesPerfilUsuario(ByVal Login As String)
        Dim dt As DataTable = Catalogo("sp_CLS_CATALOGOS_GetPropiedadesPerfilUsuario_", New SqlParameter("@LOGIN", Login))
        If dt.Rows.Count = 0 Then Return
        Perfil_ReqAcceso = Convert.ToString(dt.Rows(0)("REQ_ACCESO"))
        Perfil_ReqModifica = Convert.ToString(dt.Rows(0)("REQ_MODIFICAR"))
    End Sub

    ''' <summary>The company's absence types (CLAVE_AUSENTISMO, descripcion).</summary>
    Public Shared Function GetCatalogoTipoAusentismosEmpresa(ByVal Empresa As String) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetCatalogoTipoAusentismosEmpresa_", New SqlParameter("@CLAVE_EMPRESA", Empresa))
    End Function

    ''' <summary>The employer registrations of the company's branches (registro_patronal, descripcion_registro).</summary>
    Public Shared Function GetCatalogoRegistrosPatronalesPfl(ByVal Login As String, ByVal Empresa As String) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetCatalogoRegistrosPatronalesPfl_", New SqlParameter("@LOGIN", Login), New SqlParameter("@CLAVE_EMPRESA", Empresa))
    End Function

    ''' <summary>The positions of the department in the company (CLAVE_PUESTO, clave_depto, nombre_puesto), as GetCatalogoPuestosPfl.</summary>
    Public Shared Function GetCatalogoPuestosDeptoPfl(ByVal Login As String, ByVal Empresa As String, ByVal Depto As String) As DataTable
        Dim dt As DataTable = GetCatalogoPuestosPfl(Login, Empresa)
        For Each r As DataRow In dt.Select("clave_depto <> '" & Depto.Replace("'", "''") & "'")
            dt.Rows.Remove(r)
        Next
        Return dt
    End Function

    ''' <summary>The company's termination reasons (clave, descripcion).</summary>
    Public Shared Function GetCatalogoMotivoBaja2(ByVal Empresa As String) As DataTable
        Return Catalogo("sp_CAT_GetTiposBaja_", New SqlParameter("@CLAVE_COMPANIA", Empresa), New SqlParameter("@CLAVE_TIPO", ""))
    End Function

    ''' <summary>The classifications of the termination reason in the company (clave, descripcion).</summary>
    Public Shared Function GetCatalogoClasificacionBaja2(ByVal Empresa As String, ByVal TipoBaja As String) As DataTable
        Return Catalogo("sp_CAT_GetClasificacionBajas_", New SqlParameter("@CLAVE_TIPO", TipoBaja), New SqlParameter("@CLAVE_CLASIFICACION", ""), New SqlParameter("@CVEEMPRESA", Empresa))
    End Function
End Class
End Namespace
