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

        ''' <summary>The company's active worker with the key (CLAVE_TRABAJADOR, nombre_completo, tipo_nomina, vigente).</summary>
        Public Shared Function GetTrabajadoresActivosPorEmpresaVacaciones(ByVal Login As String, ByVal Empresa As String, ByVal ClaveTrabajador As String) As DataTable
            Return GetTrabajadoresActivosPorEmpresaVacacionesByNomina(Login, Empresa, ClaveTrabajador, Nothing)
        End Function

        ''' <summary>The name of the worker's payroll type.</summary>
        Public ReadOnly Property DescTipoNomina As String
            Get
                Dim dt As DataTable = Consulta("sp_CLS_TRABAJADOR_GetDescTipoNomina_", New SqlParameter("@CLAVE_TRABAJADOR", Clave.Trim))
                Return If(dt.Rows.Count = 0, "", Convert.ToString(dt.Rows(0)("descripcion")))
            End Get
        End Property

        ''' <summary>The years of service of the worker's integration factor type up to the one after Antiguedad (antiguedad, dias_vacaciones, CLAVE_FACTOR).</summary>
        Public Function GetTrabajadorTiposIntegracionByHistorialPuesto(ByVal Antiguedad As Double) As DataTable
            Return Consulta("sp_CLS_TRABAJADOR_GetTiposIntegracionByHistorialPuesto_", New SqlParameter("@CLAVE_TRABAJADOR", Clave.Trim), New SqlParameter("@ANTIGUEDAD", Antiguedad))
        End Function

        ''' <summary>The worker's vacations, all ("T") or those paid as Vacaciones ("V"), in order (ID, PERIODO, fecha_inicial, dias_vacaciones, duracion, D1, D2, fecha_final, saldo_dias, …).</summary>
        Public Function GetVacacionesByPagoDe(ByVal PagoDe As String) As DataTable
            Return Consulta("sp_CLS_TRABAJADOR_GetVacacionesByPagoDe_", New SqlParameter("@CLAVE_TRABAJADOR", Clave.Trim), New SqlParameter("@PAGODE", PagoDe))
        End Function

        ''' <summary>
        ''' Records the worker's vacation from the date, for the days given but the rest days D1 and D2 (1 Sunday … 7 Saturday, 0 none), in the year
        ''' of service given, with the balance left; each of its days becomes an absence of type V.
        ''' </summary>
        Public Sub InsertVacaciones(ByVal Fecha As Date, ByVal Duracion As Integer, ByVal D1 As Integer, ByVal D2 As Integer, ByVal Antiguedad As Double, ByVal Empresa As String,
                                   ByVal Anticipadas As String, ByVal Periodo As String, ByVal Saldo As Double, ByVal CancelaDias As String, ByVal PagoDe As String)
            Consulta("sp_CLS_TRABAJADOR_InsertVacaciones_", New SqlParameter("@CLAVE_TRABAJADOR", Clave.Trim), New SqlParameter("@FECHA", Fecha), New SqlParameter("@DURACION", Duracion),
                     New SqlParameter("@D1", D1), New SqlParameter("@D2", D2), New SqlParameter("@ANTIGUEDAD", Antiguedad), New SqlParameter("@CLAVE_EMPRESA", Empresa),
                     New SqlParameter("@ANTICIPADAS", Anticipadas), New SqlParameter("@PERIODO", Periodo), New SqlParameter("@SALDO", Saldo),
                     New SqlParameter("@CANCELA_DIAS", CancelaDias), New SqlParameter("@PAGODE", PagoDe))
        End Sub

        ''' <summary>Deletes the vacation and its days of absence.</summary>
        Public Sub DeleteVacaciones(ByVal Id As Integer)
            Consulta("sp_CLS_TRABAJADOR_DeleteVacaciones_", New SqlParameter("@ID", Id))
        End Sub
    End Class
End Namespace
