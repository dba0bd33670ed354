Imports System.Data.SqlClient

Namespace Global.LORVAVEX.ESPIRIT
    ''' <summary>
    ''' What the capture screens (CAPTURAS_INVERT) read of a worker: the basic record that
    ''' LoadKardexBasico fills, the photo, the accumulated totals and the worker lists.
    ''' </summary>
    Partial Public Class CLS_TRABAJADOR

        ''' <summary>Fills the worker's names, dates, places and status from the worker's record (Clave).</summary>
        Protected Sub LoadDatosBasicos()
            Dim dt As DataTable = Consulta("sp_CLS_TRABAJADOR_GetDatosBasicos_", New SqlParameter("@CLAVE_TRABAJADOR", Clave.Trim))
            If dt.Rows.Count = 0 Then Return
            Dim r As DataRow = dt.Rows(0)
            Paterno = Convert.ToString(r("paterno"))
            Materno = Convert.ToString(r("materno"))
            Nombre = Convert.ToString(r("nombre"))
            FechaIngreso = If(IsDBNull(r("fecha_ingreso")), Nothing, CDate(r("fecha_ingreso")))
            FechaAlta = If(IsDBNull(r("fecha_alta")), Nothing, CDate(r("fecha_alta")))
            ClaveCompania = Convert.ToString(r("clave_compania"))
            ClaveSucursal = Convert.ToString(r("clave_sucursal"))
            ClaveDepartamento = Convert.ToString(r("clave_depto"))
            ClavePuesto = Convert.ToString(r("clave_puesto"))
            ClaveCentroDeCosto = Convert.ToString(r("clave_centro"))
            Activo = Convert.ToString(r("activo")).Trim = "SI"
            Imagen = If(IsDBNull(r("foto")), Nothing, CType(r("foto"), Byte()))
            TipoFactor = Convert.ToString(r("tipo_factor"))
            FactorIntegracion = If(IsDBNull(r("factor_integracion")), 0, CDbl(r("factor_integracion")))
        End Sub

        ''' <summary>The worker's photo, or Nothing when the record holds none.</summary>
        Public Function GetFotografia() As System.Drawing.Image
            If Imagen Is Nothing OrElse Imagen.Length = 0 Then Return Nothing
            Return System.Drawing.Image.FromStream(New IO.MemoryStream(Imagen))
        End Function

        ''' <summary>The year's totals by concept in the company (anual, aguinaldo, ptu, finiquito, fondoahorro).</summary>
        Public Function GetAcumuladosAnualesPorEmpresa(ByVal Anio As Integer, ByVal Empresa As String, ByVal Operacion As Integer) As DataTable
            Return Acumulados("sp_CLS_TRABAJADOR_GetAcumuladosAnuales_", Anio, Empresa, Operacion)
        End Function

        ''' <summary>The year's totals by concept and bimester (bimestre_1 to bimestre_6).</summary>
        Public Function GetAcumuladosBimestralesPorEmpresa(ByVal Anio As Integer, ByVal Empresa As String, ByVal Operacion As Integer) As DataTable
            Return Acumulados("sp_CLS_TRABAJADOR_GetAcumuladosBimestrales_", Anio, Empresa, Operacion)
        End Function

        ''' <summary>The year's totals by concept and month (enero to diciembre).</summary>
        Public Function GetAcumuladosMensualesPorEmpresa(ByVal Anio As Integer, ByVal Empresa As String, ByVal Operacion As Integer) As DataTable
            Return Acumulados("sp_CLS_TRABAJADOR_GetAcumuladosMensuales_", Anio, Empresa, Operacion)
        End Function

        Private Function Acumulados(ByVal Procedimiento As String, ByVal Anio As Integer, ByVal Empresa As String, ByVal Operacion As Integer) As DataTable
            Return Consulta(Procedimiento, New SqlParameter("@CLAVE_TRABAJADOR", Clave.Trim), New SqlParameter("@ANIO", Anio),
                            New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@OPERACION", Operacion))
        End Function

        ''' <summary>The company's workers, active or not, that the user may see (CLAVE_TRABAJADOR, nombre_completo).</summary>
        Public Shared Function GetTrabajadoresTodosPorEmpresa(ByVal Login As String, ByVal Empresa As String) As DataTable
            Return Consulta("sp_CLS_TRABAJADOR_GetTrabajadoresTodosPorEmpresa_", New SqlParameter("@LOGIN", Login), New SqlParameter("@CLAVE_EMPRESA", Empresa))
        End Function

        ''' <summary>All workers (CLAVE_TRABAJADOR, nombre_completo, clave_compania, activo).</summary>
        Public Shared Function GetTrabajadoresTodos() As DataTable
            Return Consulta("sp_CLS_TRABAJADOR_GetTrabajadoresTodos_", New SqlParameter("@ACTIVOS", 0))
        End Function

        ''' <summary>The active workers, as GetTrabajadoresTodos.</summary>
        Public Shared Function GetTrabajadoresActivos() As DataTable
            Return Consulta("sp_CLS_TRABAJADOR_GetTrabajadoresTodos_", New SqlParameter("@ACTIVOS", 1))
        End Function

        ''' <summary>The company's workers that the user's profile may see, as GetTrabajadoresTodosPorEmpresa.</summary>
        Public Shared Function GetTrabajadoresTodosEmpresaPfl(ByVal Empresa As String) As DataTable
            Return GetTrabajadoresTodosPorEmpresa(gUSUARIO.Login, Empresa)
        End Function

        ''' <summary>Releases the worker that the user held for the operation (the worker is no longer being edited).</summary>
        Public Shared Sub ExitTrabajadorenLinea(ByVal Empresa As String, ByVal ClaveTrabajador As String, ByVal Login As String, ByVal Operacion As String)
            Consulta("sp_CLS_TRABAJADOR_ExitTrabajadorenLinea_", New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@CLAVE_TRABAJADOR", ClaveTrabajador),
                     New SqlParameter("@LOGIN", Login), New SqlParameter("@OPERACION", Operacion))
        End Sub

        ''' <summary>Deletes every record of the worker (Clave) in the company (ClaveCompania).</summary>
        Public Sub BorradoFisico()
            Consulta("sp_CLS_TRABAJADOR_BorradoFisico_", New SqlParameter("@CLAVE_TRABAJADOR", Clave.Trim), New SqlParameter("@CLAVE_EMPRESA", ClaveCompania.Trim))
        End Sub
    End Class
End Namespace
