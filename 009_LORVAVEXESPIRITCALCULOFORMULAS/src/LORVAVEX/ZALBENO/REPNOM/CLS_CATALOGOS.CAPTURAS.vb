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

    ''' <summary>All companies (ID, CLAVE_COMPANIA, nombre_compania), as GetCatologoCompanias.</summary>
    Public Shared Function GetCatalogoCompanias() As DataTable
        Return GetCatologoCompanias()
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

    ''' <summary>The company's branches, as GetCatalogoSucursalesPfl; with Opcional S, first the row * TODAS (all of them).</summary>
    Public Shared Function GetCatalogoSucursalesOpcionalByGrupoPfl(ByVal Login As String, ByVal Empresa As String, ByVal Opcional As String) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetCatalogoSucursalesPfl_", New SqlParameter("@LOGIN", Login), New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@OPCIONAL", Opcional))
    End Function


    ''' <summary>The IMSS causes of a leave (CLAVE, DESCRIPCION).</summary>
    Public Shared Function GetCausaIMSS() As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetCausaIMSS_")
    End Function

    ''' <summary>The SAT's contract types (CLAVE, DESCRIPCION).</summary>
    Public Shared Function GetTiposContratosSAT() As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetTiposContratosSAT_")
    End Function

    ''' <summary>The company's contract types: their file, witnesses, SAT type and printing.</summary>
    Public Shared Function GetTiposContratosByEmpresa(ByVal Empresa As String) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetTiposContratosByEmpresa_", New SqlParameter("@CLAVE_EMPRESA", Empresa))
    End Function

    ''' <summary>Adds the company's contract type, or changes it where the key stands.</summary>
    Public Shared Sub ActualizaTiposContratos(ByVal Clave As String, ByVal Descripcion As String, ByVal Ruta As String, ByVal Categoria As Integer, ByVal Usuario As String,
                                              ByVal Testigo1 As String, ByVal Direccion1 As String, ByVal Testigo2 As String, ByVal Direccion2 As String, ByVal Informacion As Integer,
                                              ByVal ContratoSAT As String, ByVal ImpDefault As String, ByVal ImpRuta As String, ByVal Empresa As String, ByVal Aplica As Integer)
        Catalogo("sp_CLS_CATALOGOS_ActualizaTiposContratos_", New SqlParameter("@CLAVE", Clave), New SqlParameter("@DESCRIPCION", Descripcion), New SqlParameter("@RUTA", Ruta),
                 New SqlParameter("@CATEGORIA", Categoria), New SqlParameter("@USUARIO", Usuario), New SqlParameter("@TESTIGO1", Testigo1), New SqlParameter("@DIRECCION1", Direccion1),
                 New SqlParameter("@TESTIGO2", Testigo2), New SqlParameter("@DIRECCION2", Direccion2), New SqlParameter("@INFORMACION", Informacion),
                 New SqlParameter("@CONTRATO_SAT", If(ContratoSAT, "")), New SqlParameter("@IMP_DEFAULT", ImpDefault), New SqlParameter("@IMP_RUTA", ImpRuta),
                 New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@APLICA", Aplica))
    End Sub

    ''' <summary>The STPS occupations (CLAVE, CLAVE_DESCRIPCION).</summary>
    Public Shared Function GetCatalogoSTPSOcupaciones() As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetCatalogoSTPSOcupaciones_")
    End Function

    ''' <summary>The general minimum wage in force today, the least a position may pay (0 when none is set).</summary>
    Public Shared Function GetSalarioMinimoPuestos() As Double
        Dim dt As DataTable = Catalogo("sp_CLS_CATALOGOS_GetSalarioMinimoPuestos_", New SqlParameter("@FECHA", Date.Today))
        If dt.Rows.Count = 0 OrElse IsDBNull(dt.Rows(0)(0)) Then Return 0
        Return CDbl(dt.Rows(0)(0))
    End Function

    ''' <summary>The company's positions a position may report to (CLAVE, DES_PUESTO), the position itself left out.</summary>
    Public Shared Function GetCatPuestosJerarquicos(ByVal Empresa As String, ByVal Depto As String, ByVal Puesto As String) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetCatPuestosJerarquicos_", New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@CLAVE_DEPTO", Depto), New SqlParameter("@CLAVE_PUESTO", Puesto))
    End Function

    ''' <summary>The department categories that positions are replicated to (CLAVE_CAT, DESCRIPCION).</summary>
    Public Shared Function GetCategoriaDeptosByReplica() As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetCategoriaDeptosByReplica_")
    End Function

    ''' <summary>The company's positions, each once, that a position may report to (CLAVE, DES_PUESTO), the position itself left out.</summary>
    Public Shared Function GetCatPuestosUnicoJerarquicos(ByVal Empresa As String, ByVal Puesto As String) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetCatPuestosUnicoJerarquicos_", New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@CLAVE_PUESTO", Puesto))
    End Function

    ''' <summary>The company's departments whose positions can join a group (CLAVE_DEPTO, DESCRIPCION).</summary>
    Public Shared Function GetDepartamentoByGrupoPuestos(ByVal Empresa As String) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetDepartamentoByGrupoPuestos_", New SqlParameter("@CLAVE_EMPRESA", Empresa))
    End Function

    ''' <summary>The department's positions in no group yet (CLAVE_DEPTO, CLAVE_PUESTO, DESCRIPCION); the group's id is handed on.</summary>
    Public Shared Function GetPuestosByGrupoPuestos(ByVal Empresa As String, ByVal Depto As String, ByVal IdGrupo As Integer) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetPuestosByGrupoPuestos_", New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@CLAVE_DEPTO", Depto), New SqlParameter("@ID_GRUPO", IdGrupo))
    End Function

    ''' <summary>Puts the department's position in the group; T puts all its positions in no group yet.</summary>
    Public Shared Sub IntegraPuestoByGrupo(ByVal Empresa As String, ByVal Grupo As String, ByVal Depto As String, ByVal Puesto As String)
        Catalogo("sp_CLS_CATALOGOS_IntegraPuestoByGrupo_", New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@CLAVE_GRUPO", Grupo),
                 New SqlParameter("@CLAVE_DEPTO", Depto), New SqlParameter("@CLAVE_PUESTO", Puesto))
    End Sub

    ''' <summary>The positions in the group (ID, ID_GRUPO, CLAVE_GRUPO, CLAVE_DEPTO, DES_DEPTO, CLAVE_PUESTO, DES_PUESTO).</summary>
    Public Shared Function GetDetalleByGrupoPuestos(ByVal Empresa As String, ByVal Grupo As String) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetDetalleByGrupoPuestos_", New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@CLAVE_GRUPO", Grupo))
    End Function

    ''' <summary>Takes out of its group one position (I, by its row id) or all of a department's (G, by the group's id).</summary>
    Public Shared Sub QuitaPuestoByGrupo(ByVal Id As Integer, ByVal Tipo As String, ByVal Depto As String)
        Catalogo("sp_CLS_CATALOGOS_QuitaPuestoByGrupo_", New SqlParameter("@ID", Id), New SqlParameter("@TIPO", Tipo), New SqlParameter("@CLAVE_DEPTO", Depto))
    End Sub

    ''' <summary>The satellites with their server and databases (ID, PRODUCTO, REFERENCIA, DB_SQLSERVER, USR_LOGIN, USR_PASSWORD, DB_SISTEMA, DB_ESTUDER, DB_PASSWORD); 0 gives them all.</summary>
    Public Shared Function GetCatalogoSatelites(ByVal Id As Integer) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetCatalogoSatelites_", New SqlParameter("@ID", Id))
    End Function

    ''' <summary>Adds the satellite (id 0) or changes it.</summary>
    Public Shared Sub ActualizaSatelites(ByVal Id As Integer, ByVal Producto As String, ByVal Referencia As String, ByVal Instancia As String, ByVal Usuario As String,
                                         ByVal Password As String, ByVal DbEbook As String, ByVal DbEstuder As String, ByVal DbPassword As String)
        Catalogo("sp_CLS_CATALOGOS_ActualizaSatelites_", New SqlParameter("@ID", Id), New SqlParameter("@PRODUCTO", Producto), New SqlParameter("@REFERENCIA", Referencia),
                 New SqlParameter("@DB_SQLSERVER", Instancia), New SqlParameter("@USR_LOGIN", Usuario), New SqlParameter("@USR_PASSWORD", Password),
                 New SqlParameter("@DB_SISTEMA", DbEbook), New SqlParameter("@DB_ESTUDER", DbEstuder), New SqlParameter("@DB_PASSWORD", DbPassword))
    End Sub

    ''' <summary>The screens the company locks against capture (CLAVE_PANTALLA, BLOQUEO).</summary>
    Public Shared Function GetBloqueoPantalla(ByVal Empresa As String) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetBloqueoPantalla_", New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@CLAVE_PANTALLA", ""))
    End Function

    ''' <summary>True when the company locks the screen against capture (its BLOQUEO SI).</summary>
    Public Shared Function GetBloqueoByPantalla(ByVal Empresa As String, ByVal Pantalla As String) As Boolean
        Return Catalogo("sp_CLS_CATALOGOS_GetBloqueoPantalla_", New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@CLAVE_PANTALLA", Pantalla)).Select("BLOQUEO = 'SI'").Length > 0
    End Function

    ''' <summary>The companies but the one given, as GetCatalogoCompaniasPfl.</summary>
    Public Shared Function GetCatalogoSinCompaniasPfl(ByVal Login As String, ByVal Empresa As String) As DataTable
        Dim dt As DataTable = GetCatalogoCompaniasPfl(Login)
        For Each r As DataRow In dt.Select("CLAVE_COMPANIA = '" & Empresa.Replace("'", "''") & "'")
            dt.Rows.Remove(r)
        Next
        Return dt
    End Function
End Class
End Namespace
