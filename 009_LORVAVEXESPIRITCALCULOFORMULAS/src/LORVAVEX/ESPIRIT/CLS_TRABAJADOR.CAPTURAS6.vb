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
    End Class
End Namespace
