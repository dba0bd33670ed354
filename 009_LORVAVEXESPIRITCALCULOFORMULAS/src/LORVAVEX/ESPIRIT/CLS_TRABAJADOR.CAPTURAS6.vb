Imports System.Data.SqlClient

Namespace Global.LORVAVEX.ESPIRIT
    ''' <summary>What the incapacity, vacation, incidence and contract screens of CAPTURAS_INVERT read of a worker.</summary>
    Partial Public Class CLS_TRABAJADOR

        ''' <summary>The worker's absences in the company, a row a day (fecha_ausentismo, tipo_ausentismo, clasificacion, duracion).</summary>
        Public Function GetAusentismosReloj(ByVal Empresa As String) As DataTable
            Return Consulta("sp_CLS_TRABAJADOR_GetAusentismosReloj_", New SqlParameter("@CLAVE_TRABAJADOR", Clave.Trim), New SqlParameter("@CLAVE_EMPRESA", Empresa))
        End Function

        ''' <summary>The company's workers for the lookups (CLAVE_TRABAJADOR, nombre_completo, nombre, paterno, materno, activo).</summary>
        Public Shared Function GetTrabajadoresAyuda(ByVal Login As String, ByVal Empresa As String) As DataTable
            Return Consulta("sp_CLS_TRABAJADOR_GetTrabajadoresAyuda_", New SqlParameter("@LOGIN", Login), New SqlParameter("@CLAVE_EMPRESA", Empresa))
        End Function

        ''' <summary>The company's active worker with the key, of the payroll type (CLAVE_TRABAJADOR, nombre_completo, tipo_nomina).</summary>
        Public Shared Function GetTrabajadoresActivosPorEmpresaVacacionesByNomina(ByVal Login As String, ByVal Empresa As String, ByVal ClaveTrabajador As String, ByVal TipoNomina As String) As DataTable
            Return Consulta("sp_CLS_TRABAJADOR_GetTrabajadoresActivosPorEmpresaVacaciones_", New SqlParameter("@LOGIN", Login), New SqlParameter("@CLAVE_EMPRESA", Empresa),
                            New SqlParameter("@CLAVE_TRABAJADOR", ClaveTrabajador), New SqlParameter("@TIPO_NOMINA", If(CObj(TipoNomina), DBNull.Value)))
        End Function

        ''' <summary>Reads the worker's address (Calle, Numero, Colonia, Poblacion, Estado, CP) for the contracts; empty where the worker has none.</summary>
        Public Sub GetTrabajadorDatosRh()
            Dim dt As DataTable = Consulta("sp_CLS_TRABAJADOR_GetDatosRh_", New SqlParameter("@CLAVE_TRABAJADOR", Clave.Trim))
            Dim r As DataRow = If(dt.Rows.Count > 0, dt.Rows(0), dt.NewRow())
            Calle = Convert.ToString(r("CALLE"))
            Numero = Convert.ToString(r("NUMERO"))
            Colonia = Convert.ToString(r("COLONIA"))
            Poblacion = Convert.ToString(r("POBLACION"))
            Estado = Convert.ToString(r("ESTADO"))
            CP = If(IsDBNull(r("CP")), 0, CDbl(r("CP")))
        End Sub

        ''' <summary>The company's worker with the key (CLAVE_TRABAJADOR, nombre_completo, activo), none when the key is not the company's.</summary>
        Public Shared Function GetTrabajadorContEmpresaPfl(ByVal Empresa As String, ByVal ClaveTrabajador As String) As DataTable
            Return Consulta("sp_CLS_TRABAJADOR_GetTrabajadorContEmpresaPfl_", New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@CLAVE_TRABAJADOR", ClaveTrabajador))
        End Function
    End Class
End Namespace
