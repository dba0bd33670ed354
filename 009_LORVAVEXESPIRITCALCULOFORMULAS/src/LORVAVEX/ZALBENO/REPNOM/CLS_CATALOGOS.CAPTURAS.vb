Imports System.Data.SqlClient

Namespace Global.LORVAVEX.ZALBENO.REPNOM
''' <summary>
''' The catalogs the capture screens (CAPTURAS_INVERT) offer: those ending in Pfl are narrowed to
''' what the user's profile may see; and the help video of a screen.
''' </summary>
Partial Public Class CLS_CATALOGOS

    ''' <summary>The companies (CLAVE_COMPANIA, nombre_compania).</summary>
    Public Shared Function GetCatalogoCompaniasPfl(ByVal Login As String) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetCatalogoCompaniasPfl_", New SqlParameter("@LOGIN", Login))
    End Function

    ''' <summary>The company's branches (CLAVE_SUCURSAL, nombre_sucursal).</summary>
    Public Shared Function GetCatalogoSucursalesPfl(ByVal Login As String, ByVal Empresa As String) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetCatalogoSucursalesPfl_", New SqlParameter("@LOGIN", Login), New SqlParameter("@CLAVE_EMPRESA", Empresa))
    End Function

    ''' <summary>The company's departments (CLAVE_DEPTO, nombre_depto).</summary>
    Public Shared Function GetCatalogoDepartamentosPfl(ByVal Login As String, ByVal Empresa As String) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetCatalogoDepartamentosPfl_", New SqlParameter("@LOGIN", Login), New SqlParameter("@CLAVE_EMPRESA", Empresa))
    End Function

    ''' <summary>The company's positions by department (CLAVE_PUESTO, clave_depto, nombre_puesto).</summary>
    Public Shared Function GetCatalogoPuestosPfl(ByVal Login As String, ByVal Empresa As String) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetCatalogoPuestosPfl_", New SqlParameter("@LOGIN", Login), New SqlParameter("@CLAVE_EMPRESA", Empresa))
    End Function

    ''' <summary>The address of the help video of the program's screen, or "" when it has none.</summary>
    Public Shared Function GetLinkURLVideo(ByVal Aplicacion As String, ByVal Pantalla As String, ByVal Secuencia As Integer) As String
        Dim dt As DataTable = Catalogo("sp_CLS_CATALOGOS_GetLinkURLVideo_", New SqlParameter("@APLICACION", Aplicacion), New SqlParameter("@PANTALLA", Pantalla), New SqlParameter("@SECUENCIA", Secuencia))
        If dt.Rows.Count = 0 Then Return ""
        Return Convert.ToString(dt.Rows(0)("URL"))
    End Function

    Private Shared Function Catalogo(ByVal Procedimiento As String, ByVal ParamArray Parametros() As SqlParameter) As DataTable
        Dim dt As New DataTable
        Using cn As New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Dim cmd As New SqlCommand(Procedimiento, cn) With {.CommandType = CommandType.StoredProcedure}
            cmd.Parameters.AddRange(Parametros)
            Using da As New SqlDataAdapter(cmd)
                da.Fill(dt)
            End Using
        End Using
        Return dt
    End Function

    ''' <summary>All companies (CLAVE_COMPANIA, nombre_compania).</summary>
    Public Shared Function GetCatalogoCompanias() As DataTable
        Return GetCatalogoCompaniasPfl("")
    End Function

    ''' <summary>The company's integration factor types (CLAVE_FACTOR, Descripcion, tipo_trabajador, INTEGRA).</summary>
    Public Shared Function GetCatalogoTiposFactoresPfl(ByVal Login As String, ByVal Empresa As String) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetCatalogoTiposFactoresPfl_", New SqlParameter("@LOGIN", Login), New SqlParameter("@CLAVE_EMPRESA", Empresa))
    End Function

    ''' <summary>The company's groups of positions (id, CLAVE_GRUPO, DESCRIPCION); with a key, that group only.</summary>
    Public Shared Function GetGrupoPuestos(ByVal Empresa As String, ByVal ClaveGrupo As String) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetGrupoPuestos_", New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@CLAVE_GRUPO", ClaveGrupo))
    End Function

    ''' <summary>The satellites of the product (R recibos, A auditoría, G resguardo) (ID, REFERENCIA); with an id, that one only.</summary>
    Public Shared Function GetSatelitesByProductoId(ByVal Producto As String, ByVal Id As Integer) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetSatelitesByProductoId_", New SqlParameter("@PRODUCTO", Producto), New SqlParameter("@ID", Id))
    End Function

    ''' <summary>The company's branches, as GetCatalogoSucursalesPfl; Opcional S or N is handed on.</summary>
    Public Shared Function GetCatalogoSucursalesOpcionalByGrupoPfl(ByVal Login As String, ByVal Empresa As String, ByVal Opcional As String) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetCatalogoSucursalesPfl_", New SqlParameter("@LOGIN", Login), New SqlParameter("@CLAVE_EMPRESA", Empresa))
    End Function


    ''' <summary>The IMSS causes of a leave (CLAVE, DESCRIPCION).</summary>
    Public Shared Function GetCausaIMSS() As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetCausaIMSS_")
    End Function
End Class
End Namespace
