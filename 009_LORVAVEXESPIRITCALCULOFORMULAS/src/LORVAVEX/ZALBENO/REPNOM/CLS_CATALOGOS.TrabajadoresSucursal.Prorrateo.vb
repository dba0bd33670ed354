Imports System.Data.SqlClient

Namespace Global.LORVAVEX.ZALBENO.REPNOM
''' <summary>
''' More catalogs of the capture screens (CAPTURAS_INVERT): the workers of a branch, and the
''' proration of workers' wages between companies and branches (NC800010).
''' </summary>
Partial Public Class CLS_CATALOGOS

    ''' <summary>The company's branches with their employer registration (CLAVE_SUCURSAL, nombre_sucursal, registro_patronal).</summary>
    Public Shared Function GetCatalogoSucursalesRegPatronalPfl(ByVal Login As String, ByVal Empresa As String) As DataTable
        Return GetCatalogoSucursalesPfl(Login, Empresa)
    End Function

    ''' <summary>The branch's workers (CLAVE_TRABAJADOR, nombre_completo, vigente SI/NO).</summary>
    Public Shared Function GetTrabajadoresTodosEmpresaSucursalByGrupoPfl(ByVal Empresa As String, ByVal Sucursal As String) As DataTable
        Return GetTrabajadoresTodosEmpresaSucursalByGrupoEstadoPflABC(Empresa, Sucursal, "TODOS")
    End Function

    ''' <summary>The branch's workers, as GetTrabajadoresTodosEmpresaSucursalByGrupoPfl, in the state SI or NO, or TODOS.</summary>
    Public Shared Function GetTrabajadoresTodosEmpresaSucursalByGrupoEstadoPflABC(ByVal Empresa As String, ByVal Sucursal As String, ByVal Estado As String) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetTrabajadoresTodosEmpresaSucursal_", New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@CLAVE_SUCURSAL", Sucursal), New SqlParameter("@ESTADO", Estado))
    End Function

    ''' <summary>The workers whose wage is prorated to the branch (ID, CLAVE_TRABAJADOR, nombre_completo, PORC_PRORRATEO, PORC_TOTAL of all the worker's branches).</summary>
    Public Shared Function GetConfigTrabajadoresProrrateo(ByVal Empresa As String, ByVal Sucursal As String) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetConfigTrabajadoresProrrateo_", New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@CLAVE_SUCURSAL", Sucursal))
    End Function

    ''' <summary>Prorates the worker of the origin company and branch to the target branch with the percentage.</summary>
    Public Shared Sub ActualizaConfigTrabajadoresProrrateo(ByVal EmpresaOri As String, ByVal SucursalOri As String, ByVal Trabajador As String, ByVal Empresa As String, ByVal Sucursal As String, ByVal Porcentaje As Double)
        Catalogo("sp_CLS_CATALOGOS_ActualizaConfigTrabajadoresProrrateo_", New SqlParameter("@CLAVE_EMPRESA_ORI", EmpresaOri), New SqlParameter("@CLAVE_SUCURSAL_ORI", SucursalOri), New SqlParameter("@CLAVE_TRABAJADOR", Trabajador),
                 New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@CLAVE_SUCURSAL", Sucursal), New SqlParameter("@PORC_PRORRATEO", Porcentaje))
    End Sub

    ''' <summary>The worker is no longer prorated to the branch.</summary>
    Public Shared Sub BorraConfigTrabajadoresProrrateo(ByVal Trabajador As String, ByVal Empresa As String, ByVal Sucursal As String)
        Catalogo("sp_CLS_CATALOGOS_BorraConfigTrabajadoresProrrateo_", New SqlParameter("@CLAVE_TRABAJADOR", Trabajador), New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@CLAVE_SUCURSAL", Sucursal))
    End Sub

    ''' <summary>Sets the percentage of the proration (Id); returns SUMA_PORC, the worker's percentages over all branches.</summary>
    Public Shared Function ActualizaPorcConfigTrabajadoresProrrateo(ByVal Trabajador As String, ByVal Empresa As String, ByVal Sucursal As String, ByVal Porcentaje As Double, ByVal Id As Integer) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_ActualizaPorcConfigTrabajadoresProrrateo_", New SqlParameter("@CLAVE_TRABAJADOR", Trabajador), New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@CLAVE_SUCURSAL", Sucursal),
                        New SqlParameter("@PORC_PRORRATEO", Porcentaje), New SqlParameter("@ID", Id))
    End Function

    ''' <summary>The company's branches (NUM_DOC, CLAVE_SUCURSAL, nombre_sucursal).</summary>
    Public Shared Function GetCatalogoSucursalesByEmpresa(ByVal Empresa As String) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetCatalogoSucursalesByEmpresa_", New SqlParameter("@CLAVE_EMPRESA", Empresa))
    End Function

    ''' <summary>The federal entities (abreviacion, descripcion).</summary>
    Public Shared Function GetCatalogoEstados2() As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetCatalogoEstados2_")
    End Function
End Class
End Namespace
