Imports System.Data.SqlClient

Namespace Global.LORVAVEX.ESPIRIT
    ''' <summary>
    ''' What the worker's tabs of the capture screens (CTRL_NOTAS, CTRL_PENSIONES, CTRL_DEPTOS,
    ''' CTRL_PUESTOS, CTRL_SUCURSALES) read and write: notes, alimony orders and the history of
    ''' departments, positions and branches.
    ''' </summary>
    Partial Public Class CLS_TRABAJADOR

        ''' <summary>The worker with the key, the kardex loaded (LoadKardexBasico).</summary>
        Public Shared Function GetTrabajadorKardexBasico(ByVal ClaveTrabajador As String) As CLS_TRABAJADOR
            Dim t As New CLS_TRABAJADOR With {.Clave = ClaveTrabajador}
            t.LoadKardexBasico()
            Return t
        End Function

        ''' <summary>
        ''' Holds the worker for the user's operation, unless another user holds it already: the holder
        ''' (CLAVE_EMPRESA, CLAVE_TRABAJADOR, USUARIO, OPCION) and ENLINEA, 1 when that is another user.
        ''' </summary>
        Public Shared Function GetTrabajadorenLinea(ByVal Empresa As String, ByVal ClaveTrabajador As String, ByVal Login As String, ByVal Operacion As String) As DataTable
            Return Consulta("sp_CLS_TRABAJADOR_GetTrabajadorenLinea_", New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@CLAVE_TRABAJADOR", ClaveTrabajador),
                            New SqlParameter("@LOGIN", Login), New SqlParameter("@OPERACION", Operacion))
        End Function

        ''' <summary>The company's active workers (CLAVE_TRABAJADOR, nombre_completo).</summary>
        Public Shared Function GetTrabajadoresActivosPorEmpresa(ByVal Login As String, ByVal Empresa As String) As DataTable
            Return Consulta("sp_CLS_TRABAJADOR_GetTrabajadoresActivosPorEmpresa_", New SqlParameter("@LOGIN", Login), New SqlParameter("@CLAVE_EMPRESA", Empresa))
        End Function

        ''' <summary>The company's workers that supervise active workers (CLAVE_TRABAJADOR, nombre_completo).</summary>
        Public Shared Function GetSupervisoresByEmpresa(ByVal Empresa As String) As DataTable
            Return Consulta("sp_CLS_TRABAJADOR_GetSupervisoresByEmpresa_", New SqlParameter("@CLAVE_EMPRESA", Empresa))
        End Function

        ''' <summary>The worker's open settlement takes the termination date and reason.</summary>
        Public Sub FiniquitoBaja()
            Consulta("sp_CLS_TRABAJADOR_FiniquitoBaja_", New SqlParameter("@CLAVE_TRABAJADOR", Clave.Trim), New SqlParameter("@FECHA_BAJA", FechaBaja),
                     New SqlParameter("@MOTIVO", MotivoBaja))
        End Sub

        ''' <summary>Terminates the worker: inactive, a "B" movement on the date (FechaBaja, FechaImss), and the reason and classification.</summary>
        Public Sub Baja()
            Consulta("sp_CLS_TRABAJADOR_Baja_", New SqlParameter("@CLAVE_TRABAJADOR", Clave.Trim), New SqlParameter("@CLAVE_EMPRESA", ClaveCompania.Trim),
                     New SqlParameter("@FECHA_BAJA", FechaBaja), New SqlParameter("@FECHA_IMSS", FechaImss), New SqlParameter("@MOTIVO", MotivoBaja),
                     New SqlParameter("@CLASIFICACION", ClasificacionBaja))
        End Sub

        ''' <summary>Records an absence of the type on the date for the worker (Clave) in the company; gives its ID.</summary>
        Public Function InsertAusentismo(ByVal Fecha As Date, ByVal Tipo As String, ByVal Empresa As String) As Integer
            Return CInt(Consulta("sp_CLS_TRABAJADOR_InsertAusentismo_", New SqlParameter("@CLAVE_TRABAJADOR", Clave.Trim), New SqlParameter("@FECHA", Fecha),
                                 New SqlParameter("@TIPO", Tipo), New SqlParameter("@CLAVE_EMPRESA", Empresa)).Rows(0)("ID"))
        End Function

        Public Sub DeleteAusentismo(ByVal Id As Integer)
            Consulta("sp_CLS_TRABAJADOR_DeleteAusentismo_", New SqlParameter("@ID", Id))
        End Sub

        ''' <summary>The days (fecha) of the closed periods (periodo) of the worker's payroll type, where no capture is taken.</summary>
        Public Function GetFechasBloqueoCalendario() As DataTable
            Dim dt As New DataTable
            dt.Columns.Add("fecha", GetType(Date))
            dt.Columns.Add("periodo", GetType(String))
            For Each r As DataRow In Consulta("sp_CLS_TRABAJADOR_GetPeriodosCerrados_", New SqlParameter("@CLAVE_TRABAJADOR", Clave.Trim)).Rows
                Dim d As Date = CDate(r("fecha_inicial")).Date
                Do While d <= CDate(r("fecha_final")).Date
                    dt.Rows.Add(d, r("CLAVE_PERIODO").ToString.Trim)
                    d = d.AddDays(1)
                Loop
            Next
            Return dt
        End Function

        ''' <summary>The worker's notes in the company (ID, CLAVE_TRABAJADOR, fecha, nota, NIVEL).</summary>
        Public Function GetNotas(ByVal Empresa As String) As DataTable
            Return Consulta("sp_CLS_TRABAJADOR_GetNotas_", New SqlParameter("@CLAVE_TRABAJADOR", Clave.Trim), New SqlParameter("@CLAVE_EMPRESA", Empresa))
        End Function

        ''' <summary>Adds a note to the worker and gives its ID.</summary>
        Public Function InsertNota(ByVal Fecha As Date, ByVal Nota As String, ByVal Empresa As String, ByVal Nivel As String) As Integer
            Return CInt(Consulta("sp_CLS_TRABAJADOR_InsertNota_", New SqlParameter("@CLAVE_TRABAJADOR", Clave.Trim), New SqlParameter("@FECHA", Fecha),
                                 New SqlParameter("@NOTA", Nota), New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@NIVEL", Nivel)).Rows(0)("ID"))
        End Function

        ''' <summary>Changes the text and level of the note.</summary>
        Public Sub UpdateNota(ByVal Id As Integer, ByVal Nota As String, ByVal Nivel As String)
            Consulta("sp_CLS_TRABAJADOR_UpdateNota_", New SqlParameter("@ID", Id), New SqlParameter("@NOTA", Nota), New SqlParameter("@NIVEL", Nivel))
        End Sub

        Public Sub DeleteNota(ByVal Id As Integer)
            Consulta("sp_CLS_TRABAJADOR_DeleteNota_", New SqlParameter("@ID", Id))
        End Sub

        ''' <summary>The worker's alimony orders (ID, OFICIO, F_OTORGAMIENTO, F_INICIO, TIPO and TRATAMIENTO as the combos show them, VALOR, BENEFICIARIO).</summary>
        Public Function GetMovimientosPensiones() As DataTable
            Return Consulta("sp_CLS_TRABAJADOR_GetMovimientosPensiones_", New SqlParameter("@CLAVE_TRABAJADOR", Clave.Trim))
        End Function

        ''' <summary>Adds ("A"), changes ("E") or deletes ("B") the alimony order; Tipo and Tratamiento are the combos' positions.</summary>
        Public Sub ActualizaMovimientoPensiones(ByVal Operacion As String, ByVal Id As Integer, ByVal Oficio As String, ByVal FechaOtorga As Date, ByVal FechaInicio As Date,
                                                ByVal Tipo As Integer, ByVal Tratamiento As Integer, ByVal Valor As String, ByVal Beneficiario As String)
            Consulta("sp_CLS_TRABAJADOR_ActualizaMovimientoPensiones_", New SqlParameter("@OPERACION", Operacion), New SqlParameter("@ID", Id),
                     New SqlParameter("@CLAVE_TRABAJADOR", Clave.Trim), New SqlParameter("@OFICIO", Oficio), New SqlParameter("@F_OTORGAMIENTO", FechaOtorga),
                     New SqlParameter("@F_INICIO", FechaInicio), New SqlParameter("@TIPO", Tipo), New SqlParameter("@TRATAMIENTO", Tratamiento),
                     New SqlParameter("@VALOR", Val(Valor)), New SqlParameter("@BENEFICIARIO", Beneficiario))
        End Sub

        ''' <summary>
        ''' APLICA "NO" when the worker already has a change of the kind (D department, P position,
        ''' S branch) on the date in the company, else "SI".
        ''' </summary>
        Public Shared Function ValidaFechaHistorialDPS(ByVal ClaveTrabajador As String, ByVal Empresa As String, ByVal Fecha As Date, ByVal Tipo As String) As DataTable
            Return Consulta("sp_CLS_TRABAJADOR_ValidaFechaHistorialDPS_", New SqlParameter("@CLAVE_TRABAJADOR", ClaveTrabajador), New SqlParameter("@CLAVE_EMPRESA", Empresa),
                            New SqlParameter("@FECHA", Fecha), New SqlParameter("@TIPO", Tipo))
        End Function

        ''' <summary>The worker's department changes in the company (ID, CLAVE_TRABAJADOR, Fecha_Cambio, Clave_Depto, Nombre_Depto, tipo_cambio).</summary>
        Public Function GetHistorialDepartamentosEmpByEmpresa(ByVal Empresa As String) As DataTable
            Return Consulta("sp_CLS_TRABAJADOR_GetHistorialDepartamentos_", New SqlParameter("@CLAVE_TRABAJADOR", Clave.Trim), New SqlParameter("@CLAVE_EMPRESA", Empresa))
        End Function

        ''' <summary>The worker's position changes in the company (ID, CLAVE_TRABAJADOR, fecha_cambio, CLAVE_PUESTO, nombre_puesto, motivo_cambio, tipo_cambio).</summary>
        Public Function GetHistorialPuestosEmpByEmpresa(ByVal Empresa As String) As DataTable
            Return Consulta("sp_CLS_TRABAJADOR_GetHistorialPuestos_", New SqlParameter("@CLAVE_TRABAJADOR", Clave.Trim), New SqlParameter("@CLAVE_EMPRESA", Empresa))
        End Function

        ''' <summary>The worker's branch changes in the company (ID, CLAVE_TRABAJADOR, fecha_cambio, CLAVE_SUCURSAL, nombre_sucursal, tipo_cambio).</summary>
        Public Function GetHistorialSucursalesEmpByEmpresa(ByVal Empresa As String) As DataTable
            Return Consulta("sp_CLS_TRABAJADOR_GetHistorialSucursales_", New SqlParameter("@CLAVE_TRABAJADOR", Clave.Trim), New SqlParameter("@CLAVE_EMPRESA", Empresa))
        End Function

        Public Sub UpdateMovimientoHistorialDepto(ByVal Id As Integer, ByVal Fecha As Date, ByVal ClaveDepto As String, ByVal Empresa As String)
            UpdateHistorialDPS(Id, Fecha, ClaveDepto, Empresa)
        End Sub

        Public Sub UpdateMovimientoHistorialPuesto(ByVal Id As Integer, ByVal Fecha As Date, ByVal ClavePuesto As String, ByVal Empresa As String)
            UpdateHistorialDPS(Id, Fecha, ClavePuesto, Empresa)
        End Sub

        Public Sub UpdateMovimientoHistorialSucursal(ByVal Id As Integer, ByVal Fecha As Date, ByVal ClaveSucursal As String, ByVal Empresa As String)
            UpdateHistorialDPS(Id, Fecha, ClaveSucursal, Empresa)
        End Sub

        Public Sub DeleteMovimientoHistorialDepto(ByVal Id As Integer, ByVal Fecha As Date)
            Consulta("sp_CLS_TRABAJADOR_DeleteHistorialDPS_", New SqlParameter("@ID", Id))
        End Sub

        Public Sub DeleteMovimientoHistorialPuesto(ByVal Id As Integer, ByVal Fecha As Date)
            Consulta("sp_CLS_TRABAJADOR_DeleteHistorialDPS_", New SqlParameter("@ID", Id))
        End Sub

        Public Sub DeleteMovimientoHistorialSucursal(ByVal Id As Integer, ByVal Fecha As Date)
            Consulta("sp_CLS_TRABAJADOR_DeleteHistorialDPS_", New SqlParameter("@ID", Id))
        End Sub

        Private Sub UpdateHistorialDPS(ByVal Id As Integer, ByVal Fecha As Date, ByVal ClaveNueva As String, ByVal Empresa As String)
            Consulta("sp_CLS_TRABAJADOR_UpdateHistorialDPS_", New SqlParameter("@ID", Id), New SqlParameter("@FECHA", Fecha),
                     New SqlParameter("@CLAVE", ClaveNueva.Trim), New SqlParameter("@CLAVE_EMPRESA", Empresa))
        End Sub
    End Class
End Namespace
