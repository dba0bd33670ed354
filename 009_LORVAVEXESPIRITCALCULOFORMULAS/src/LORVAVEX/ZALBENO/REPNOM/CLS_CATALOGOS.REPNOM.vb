Imports System.Data.SqlClient

Namespace Global.LORVAVEX.ZALBENO.REPNOM
''' <summary>The catalogs the payroll report screens (RepNom_INVERT) offer; those ending in Pfl are narrowed to the user's profile.</summary>
Partial Public Class CLS_CATALOGOS

    ''' <summary>The company's payroll types (CLAVE_NOMINA, descripcion).</summary>
    Public Shared Function GetCatalogoTiposNominaPfl(ByVal Login As String, ByVal Empresa As String) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetCatalogoTiposNominaNomiExcelPfl_", New SqlParameter("@LOGIN", Login), New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@TODOS", ""))
    End Function

    ''' <summary>The SAT's banks (CLAVE, NOMBRE).</summary>
    Public Shared Function GetCatalogoBancosSAT() As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetCatalogoBancosSAT_")
    End Function

    ''' <summary>The company's signatures of a receipt format (TITULO1-4, RAYA1-4, SUBTITULO1A-4A, SUBTITULO1B-4B).</summary>
    Public Shared Function GetFirmasByEmpresa(ByVal Empresa As String, ByVal Operacion As Integer) As DataTable
        Return Catalogo("sp_GetFirmasByEmpresa_", New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@OPERACION", Operacion))
    End Function
    ''' <summary>The receipt formats (cve40, txt29 name, txt30 report file, INFORMACION); "*" gives them all.</summary>
    Public Shared Function GetCatalogoRecibos(ByVal Clave As String) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetCatalogoRecibos_", New SqlParameter("@CLAVE", Clave))
    End Function

    ''' <summary>The company's supervisors (clave_trabajador, Nombre).</summary>
    Public Shared Function GetRelojSupervisores(ByVal Empresa As String) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetRelojSupervisores_", New SqlParameter("@CLAVE_EMPRESA", Empresa))
    End Function

    ''' <summary>The company's branches with their ReciboNet project (CLAVE_SUCURSAL, nombre_sucursal, ID_RECIBONET, DES_SUCURSAL).</summary>
    Public Shared Function GetCatalogoSucursalesUUID(ByVal Login As String, ByVal Empresa As String) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetCatalogoSucursalesUUID_", New SqlParameter("@LOGIN", Login), New SqlParameter("@CLAVE_EMPRESA", Empresa))
    End Function

    ''' <summary>The closed periods of the payroll type in the year (PERIODO).</summary>
    Public Shared Function GetFrecuenciasPeriodosCerradosTimbradoByEjercicio(ByVal Empresa As String, ByVal TipoNomina As String, ByVal Ejercicio As String) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetFrecuenciasPeriodosCerradosTimbradoByEjercicio_", New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@TIPO_NOMINA", TipoNomina), New SqlParameter("@EJERCICIO", Ejercicio))
    End Function

    ''' <summary>The groups of companies (CLAVE, DESCRIPCION); with a key, that group only.</summary>
    Public Shared Function GetCatalogoGrupo(ByVal Clave As String) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetCatalogoGrupo_", New SqlParameter("@CLAVE", Clave))
    End Function

    ''' <summary>The group's companies (CLAVE_COMPANIA, descripcion_compania), after "*" (all of them) unless Todos is given.</summary>
    Public Shared Function GetCatalogoCompaniasByGrupoPfl(ByVal Login As String, ByVal Grupo As String, ByVal Todos As String) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetCatalogoCompaniasByGrupoPfl_", New SqlParameter("@LOGIN", Login), New SqlParameter("@CLAVE_GRUPO", Grupo), New SqlParameter("@TODOS", Todos))
    End Function

    ''' <summary>The company, or with "*" the group's companies (cve153, txt204).</summary>
    Public Shared Function GetCatEmpresasByGrupo(ByVal Empresa As String, ByVal Grupo As String) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetCatEmpresasByGrupo_", New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@CLAVE_GRUPO", Grupo))
    End Function

    ''' <summary>The branches of the company, or with "*" of the group's companies (CLAVE_SUCURSAL, nombre_sucursal).</summary>
    Public Shared Function GetCatalogoSucursalesByGrupoPfl(ByVal Login As String, ByVal Empresa As String, ByVal Grupo As String) As DataTable
        Return ByGrupo("GetCatalogoSucursalesByGrupoPfl", Login, Empresa, Grupo)
    End Function

    ''' <summary>The integration factor types of the company or group (CLAVE_FACTOR, nombre_factor).</summary>
    Public Shared Function GetCatalogoTiposFactoresByGrupoPfl(ByVal Login As String, ByVal Empresa As String, ByVal Grupo As String) As DataTable
        Return ByGrupo("GetCatalogoTiposFactoresByGrupoPfl", Login, Empresa, Grupo)
    End Function

    ''' <summary>The departments of the company or group (CLAVE_DEPTO, clave_nombre).</summary>
    Public Shared Function GetCatalogoDepartamentosByGruposPfl(ByVal Login As String, ByVal Empresa As String, ByVal Grupo As String) As DataTable
        Return ByGrupo("GetCatalogoDepartamentosByGruposPfl", Login, Empresa, Grupo)
    End Function

    ''' <summary>The positions of the company or group (CLAVE_PUESTO, clave_nombre).</summary>
    Public Shared Function GetCatalogoPuestosByGrupoPfl(ByVal Login As String, ByVal Empresa As String, ByVal Grupo As String) As DataTable
        Return ByGrupo("GetCatalogoPuestosByGrupoPfl", Login, Empresa, Grupo)
    End Function

    ''' <summary>The employer registrations of the company or group (registro_patronal, descripcion_registro).</summary>
    Public Shared Function GetCatalogoRegistrosPatronalesByGrupoPfl(ByVal Login As String, ByVal Empresa As String, ByVal Grupo As String) As DataTable
        Return ByGrupo("GetCatalogoRegistrosPatronalesByGrupoPfl", Login, Empresa, Grupo)
    End Function

    ''' <summary>The payroll types of the company or group (CLAVE_NOMINA, descripcion).</summary>
    Public Shared Function GetCatalogoTiposNominaByGrupoPfl(ByVal Login As String, ByVal Empresa As String, ByVal Grupo As String) As DataTable
        Return ByGrupo("GetCatalogoTiposNominaByGrupoPfl", Login, Empresa, Grupo)
    End Function

    ''' <summary>The cost centers of the company or group (cve1, txt1), or the one named.</summary>
    Public Shared Function GetCatCentroCostoByGrupo(ByVal Empresa As String, ByVal Clave As String, ByVal Grupo As String) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetCatCentroCostoByGrupo_", New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@CLAVE", Clave), New SqlParameter("@CLAVE_GRUPO", Grupo))
    End Function

    ''' <summary>The divisions of the company or group (CLAVE, DESCRIPCION), or the one named.</summary>
    Public Shared Function GetCatDivisionesByGrupo(ByVal Empresa As String, ByVal Clave As String, ByVal Grupo As String) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetCatDivisionesByGrupo_", New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@CLAVE", Clave), New SqlParameter("@CLAVE_GRUPO", Grupo))
    End Function

    ''' <summary>The periods of the payroll type of the company or group in the year (CLAVE_PERIODO).</summary>
    Public Shared Function GetPeriodosByTipoNominaEmpresaByGrupoEjercicio(ByVal TipoNomina As String, ByVal Empresa As String, ByVal Grupo As String, ByVal Ejercicio As Integer) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetPeriodosByTipoNominaEmpresaByGrupoEjercicio_", New SqlParameter("@TIPO_NOMINA", TipoNomina), New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@CLAVE_GRUPO", Grupo), New SqlParameter("@EJERCICIO", Ejercicio))
    End Function

    Private Shared Function ByGrupo(ByVal Nombre As String, ByVal Login As String, ByVal Empresa As String, ByVal Grupo As String) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_" & Nombre & "_", New SqlParameter("@LOGIN", Login), New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@CLAVE_GRUPO", Grupo))
    End Function
End Class
End Namespace
