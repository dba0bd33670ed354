' Turns one instance of the class into a bag of parameters for the HR program's stored procedures.
' Any property a screen has set is sent under its own name, so the fields keep their values from
' one call to the next and go out again until the screen sets them back to Nothing. Ejecuta does
' the database work. Importa turns its result into a stop-or-go Boolean, and shows a message box
' when the call throws. The Exporta… methods hand the rows back unchanged. The shared helpers at
' the end read catalogs and count rows without using any of the fields.
Imports System.Data.SqlClient

Namespace Global.LORVAVEX.ZALBENO.REPNOM
''' <summary>
''' The catalog import and transfer of the HR reports program (RepRh_INVERT): a screen sets the fields of
''' a row and calls Importa… (Operacion "I" clears the catalog for a first load, "C" loads the row),
''' ValidaIntegridadCatalogos checks the row and keeps what is wrong for GetImportarVerErrores, and
''' Exporta… reads a catalog of CveEmpresaOri to copy to CveEmpresaDes. Each runs the procedure
''' sp_CLS_CATALOGOS_NAME_ with the fields set (Operacion among them) as @parameters of
''' their names.
''' </summary>
Partial Public Class CLS_CATALOGOS

    ''' <summary>
    ''' Each property name is also a parameter name, so renaming a property renames the parameter
    ''' the procedure receives. The Object type lets a screen set a string, a number, a date or
    ''' DBNull. A property left at Nothing is not sent at all, so the procedure must declare a
    ''' default for it or SQL Server rejects the call.
    ''' </summary>
    Public Property a_materno As Object
    Public Property a_paterno As Object
    Public Property abono As Object
    Public Property abril As Object
    Public Property Actividad As Object
    Public Property Actividad1 As Object
    Public Property Actividad2 As Object
    Public Property activo As Object
    Public Property AfectaMovs As Object
    Public Property afiliacion As Object
    Public Property agosto As Object
    Public Property Aguinaldo As Object
    Public Property alta_reingreso As Object
    Public Property Anio As Object
    Public Property anio_fin As Object
    Public Property anio_inicio As Object
    Public Property Aplica_RespAnt As Object
    Public Property Aplica_Sepd As Object
    Public Property Aplica_Subs As Object
    Public Property AuditaNet As Object
    Public Property bim_fin As Object
    Public Property bim_inicio As Object
    Public Property bisiesto As Object
    Public Property Calle As Object
    Public Property Cap1 As Object
    Public Property Cap2 As Object
    Public Property Cap3 As Object
    Public Property carrera As Object
    Public Property Categoria As Object
    Public Property CategoriaT As Object
    Public Property CatFactor As Object
    Public Property CatNomina As Object
    Public Property cheque As Object
    Public Property Clase As Object
    Public Property clasi_baja As Object
    Public Property clasi_mov As Object
    Public Property Clave_Causa As Object
    Public Property Clave_Finiquito As Object
    Public Property Clave_Instructor As Object
    Public Property Colonia As Object
    Public Property Comman As Object
    Public Property control As Object
    Public Property correo As Object
    Public Property corte_final As Object
    Public Property corte_inicio As Object
    Public Property Costo_Gastos As Object
    Public Property CostoInstructor As Object
    Public Property CostoRecursos As Object
    Public Property CostoXPersona As Object
    Public Property Cp As Object
    Public Property Cuenta As Object
    Public Property cuota As Object
    Public Property CupoMax As Object
    Public Property CupoMin As Object
    Public Property curp As Object
    Public Property cve_clasi As Object
    Public Property cve_riesgo As Object
    Public Property CveAusentismo As Object
    Public Property CveBanco As Object
    Public Property CveCentroCosto As Object
    Public Property CveConcepto As Object
    Public Property CveCurso As Object
    Public Property CveDepartamento As Object
    Public Property CveDivision As Object
    Public Property CveEmpresa As Object
    Public Property CveEmpresaDes As Object
    Public Property CveEmpresaOri As Object
    Public Property CveFactor As Object
    Public Property cvegrupo As Object
    Public Property CveLogin As Object
    Public Property CvePerfil As Object
    Public Property CvePuesto As Object
    Public Property CveRegPatronal As Object
    Public Property CveSTPSModalidad As Object
    Public Property CveSTPSObjetivo As Object
    Public Property CveSTPSTematica As Object
    Public Property CveSucursal As Object
    Public Property CveTrab As Object
    Public Property derecho_ptu As Object
    Public Property descanso1 As Object
    Public Property descanso2 As Object
    Public Property DesCCosto As Object
    Public Property Descripcion As Object
    Public Property descuento As Object
    Public Property DesDepto As Object
    Public Property DesEmpresa As Object
    Public Property DesFactor As Object
    Public Property DesNomina As Object
    Public Property DesPerfil As Object
    Public Property DesPuesto As Object
    Public Property DesRegPatronal As Object
    Public Property DesSucursal As Object
    Public Property DesTurno As Object
    Public Property dias As Object
    Public Property diasbim As Object
    Public Property diciembre As Object
    Public Property Dirigido As Object
    Public Property duracion As Object
    Public Property edo_civil As Object
    Public Property ejercicio As Object
    Public Property enero As Object
    Public Property escolaridad As Object
    Public Property Estado As Object
    Public Property Exento As Object
    Public Property Extra1 As Object
    Public Property Extra2 As Object
    Public Property f_nacimiento As Object
    Public Property Factor As Object
    Public Property febrero As Object
    Public Property fec_inicio_credito As Object
    Public Property fec_otorgamiento As Object
    Public Property fecha_ant As Object
    Public Property Fecha_Aplicacion As Object
    Public Property Fecha_Baja As Object
    Public Property fecha_final As Object
    Public Property Fecha_Ingreso As Object
    Public Property fecha_inicio As Object
    Public Property fecha_pago As Object
    Public Property fechaf As Object
    Public Property fechai As Object
    Public Property forma_pago As Object
    Public Property formulario As Object
    Public Property gen_idse As Object
    Public Property Gerente As Object
    Public Property Guardata As Object
    Public Property Guia As Object
    Public Property Hr_entcom As Object
    Public Property Hr_entrada As Object
    Public Property Hr_salcom As Object
    Public Property Hr_salida As Object
    Public Property importe As Object
    Public Property ImporteTotal As Object
    Public Property incbajas As Object
    Public Property intereses As Object
    Public Property julio As Object
    Public Property junio As Object
    Public Property l_nacimiento As Object
    Public Property linea As Object
    Public Property llamar_a As Object
    Public Property localidad As Object
    Public Property Lugar As Object
    Public Property marzo As Object
    Public Property mayo As Object
    Public Property mes_acumula As Object
    Public Property mes_fin As Object
    Public Property mes_inicio As Object
    Public Property Modo As Object
    Public Property movimiento As Object
    Public Property Municipio As Object
    Public Property nacionalidad As Object
    Public Property nom_madre As Object
    Public Property nom_padre As Object
    Public Property nombre As Object
    Public Property NomComercial As Object
    Public Property NomCurso As Object
    Public Property nota As Object
    Public Property noviembre As Object
    Public Property num_credito As Object
    Public Property Numero As Object
    Public Property numero_tarjeta As Object
    Public Property NumHoras As Object
    Public Property Obligatorio As Object
    Public Property Observaciones As Object
    Public Property octubre As Object
    Public Property Ocupacion As Object
    Public Property Ocupacion2 As Object
    Public Property Omite_Empresa As Object
    Public Property p_actual As Object
    Public Property periodo_mes As Object
    Public Property Plazas As Object
    Public Property Poblacion As Object
    Public Property Pvaca As Object
    Public Property ReciboNet As Object
    Public Property ReclasificarTrab As Object
    Public Property Representante As Object
    Public Property Representante2 As Object
    Public Property Requisitos As Object
    Public Property Rfc As Object
    Public Property Rfc_Empresa As Object
    Public Property Riesgo As Object
    Public Property s_diario As Object
    Public Property s_infonavit As Object
    Public Property s_integrado As Object
    Public Property s_variable As Object
    Public Property saldo As Object
    Public Property secuencia As Object
    Public Property semana_reducida As Object
    Public Property septiembre As Object
    Public Property sexo As Object
    Public Property SubCveEmpresa As Object
    Public Property SueldoBase As Object
    Public Property Telefono1 As Object
    Public Property Telefono2 As Object
    Public Property Telefono3 As Object
    Public Property telefono_a As Object
    Public Property Temario As Object
    Public Property tipo_baja As Object
    Public Property tipo_contrato As Object
    Public Property tipo_credito As Object
    Public Property tipo_inca As Object
    Public Property Tipo_Instructor As Object
    Public Property tipo_mov_infonavit As Object
    Public Property tipo_nomina As Object
    Public Property tipo_periodo As Object
    Public Property tipo_sangre As Object
    Public Property TipoCurso As Object
    Public Property TipoFactor As Object
    Public Property tope_sm As Object
    Public Property Total As Object
    Public Property turno As Object
    Public Property unidad_medica As Object
    Public Property Vacaciones As Object
    Public Property ValorCurricular As Object
    Public Property variable As Object
    Public Property Zona As Object

    ''' <summary>Runs sp_CLS_CATALOGOS_Procedimiento_ with the fields set; the rows it returns.</summary>
    Private Function Ejecuta(ByVal Procedimiento As String) As DataTable
        ' The table is created outside the Using blocks so it can still be returned after the
        ' connection is disposed. If the call throws, the exception leaves the method and no table
        ' is returned.
        Dim dt As New DataTable
        ' Each call opens a fresh connection from gCONFIG.CONN_STRING_SIST. There is no explicit
        ' Open because SqlDataAdapter.Fill opens a closed connection itself and closes it again
        ' afterwards.
        Using cn As New SqlConnection(gCONFIG.CONN_STRING_SIST)
            ' The procedure name is built from the argument: "ImportaCatDeptos" becomes
            ' sp_CLS_CATALOGOS_ImportaCatDeptos_. CommandTimeout is in seconds, so 30000 lets one
            ' call run for about 8.3 hours before it is cancelled.
            Dim cmd As New SqlCommand("sp_CLS_CATALOGOS_" & Procedimiento & "_", cn) With {.CommandType = CommandType.StoredProcedure, .CommandTimeout = 30000}
            ' GetProperties() with no arguments returns the public properties, both instance and
            ' Shared. Indexed properties are filtered out because GetValue without index values
            ' would throw for them. Stored procedure parameters bind by name, so the order in
            ' which reflection lists the properties does not matter.
            For Each p In Me.GetType().GetProperties().Where(Function(x) x.GetIndexParameters().Length = 0)
                Dim v As Object = p.GetValue(Me)
                ' Nothing and Date.MinValue both count as "not set". A Date that was never given a
                ' value holds MinValue, so it is skipped rather than sent. An empty string, 0 or
                ' DBNull.Value is sent. AddWithValue infers the SQL type from the runtime value,
                ' for example String becomes NVarChar and Integer becomes Int.
                If v IsNot Nothing AndAlso Not v.Equals(Date.MinValue) Then cmd.Parameters.AddWithValue("@" & p.Name, v)
            Next
            Using da As New SqlDataAdapter(cmd)
                ' Fill adds the columns and rows of the first result set. If the procedure returns
                ' no result set, the table has no columns and Rows.Count is 0.
                da.Fill(dt)
            End Using
        End Using
        Return dt
    End Function

    ''' <summary>True when the procedure fails or returns what is wrong with the row, as the screens stop on.</summary>
    Private Function Importa(ByVal Procedimiento As String) As Boolean
        ' A procedure that returns zero rows has accepted the row, and the method returns False.
        ' Any returned row is taken as a complaint about the row, and the method returns True.
        Try
            Return Ejecuta(Procedimiento).Rows.Count > 0
        Catch ex As Exception
            ' The message names the procedure, for example "ImportaCatDeptos : " followed by the
            ' error text. This lets the user see which step failed before the screen stops.
            MessageBox.Show(Procedimiento & " : " & ex.Message)
            ' A failed call returns True, the same as a row reported as wrong, so callers cannot
            ' tell the two apart from the return value.
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Every Importa… wrapper passes its own name verbatim, so a method name and its procedure name
    ''' must stay identical. Each wrapper sends the full set of fields, including any left over from
    ''' an earlier import on this instance.
    ''' </summary>
    Public Function ImportaAcumulados() As Boolean
        Return Importa("ImportaAcumulados")
    End Function
    Public Function ImportaCatCenCostos() As Boolean
        Return Importa("ImportaCatCenCostos")
    End Function
    Public Function ImportaCatDeptos() As Boolean
        Return Importa("ImportaCatDeptos")
    End Function
    Public Function ImportaCatDivisiones() As Boolean
        Return Importa("ImportaCatDivisiones")
    End Function
    Public Function ImportaCatEmpresas() As Boolean
        Return Importa("ImportaCatEmpresas")
    End Function
    Public Function ImportaCatFactores() As Boolean
        Return Importa("ImportaCatFactores")
    End Function
    Public Function ImportaCatGrupos() As Boolean
        Return Importa("ImportaCatGrupos")
    End Function
    Public Function ImportaCatPuestos() As Boolean
        Return Importa("ImportaCatPuestos")
    End Function
    Public Function ImportaCatRegPatronal() As Boolean
        Return Importa("ImportaCatRegPatronal")
    End Function
    Public Function ImportaCatSucursales() As Boolean
        Return Importa("ImportaCatSucursales")
    End Function
    Public Function ImportaCatTrabajadores() As Boolean
        Return Importa("ImportaCatTrabajadores")
    End Function
    Public Function ImportaCatTrabajadoresIntegral() As Boolean
        Return Importa("ImportaCatTrabajadoresIntegral")
    End Function
    Public Function ImportaCatTurnos() As Boolean
        Return Importa("ImportaCatTurnos")
    End Function
    Public Function ImportaCatalogoCursos() As Boolean
        Return Importa("ImportaCatalogoCursos")
    End Function
    Public Function ImportaCatalogoInstructores() As Boolean
        Return Importa("ImportaCatalogoInstructores")
    End Function
    Public Function ImportaFiniquitos() As Boolean
        Return Importa("ImportaFiniquitos")
    End Function
    Public Function ImportaFrecuenciaPago() As Boolean
        Return Importa("ImportaFrecuenciaPago")
    End Function
    Public Function ImportaHistInfonavit() As Boolean
        Return Importa("ImportaHistInfonavit")
    End Function
    Public Function ImportaHistorialesSDP() As Boolean
        Return Importa("ImportaHistorialesSDP")
    End Function
    Public Function ImportaMovimientosAfiliatorios() As Boolean
        Return Importa("ImportaMovimientosAfiliatorios")
    End Function
    Public Function ImportaProgramacionCursos() As Boolean
        Return Importa("ImportaProgramacionCursos")
    End Function
    Public Function ImportaRegistroAusentismos() As Boolean
        Return Importa("ImportaRegistroAusentismos")
    End Function
    Public Function ImportaRegistroIncapacidades() As Boolean
        Return Importa("ImportaRegistroIncapacidades")
    End Function
    Public Function ImportaRegistroVacaciones() As Boolean
        Return Importa("ImportaRegistroVacaciones")
    End Function
    Public Function ImportaRelacionInstCurso() As Boolean
        Return Importa("ImportaRelacionInstCurso")
    End Function
    Public Function ImportaRelacionProgTrabajadores() As Boolean
        Return Importa("ImportaRelacionProgTrabajadores")
    End Function
    Public Function ImportaSaldos() As Boolean
        Return Importa("ImportaSaldos")
    End Function
    ''' <summary>
    ''' The integrity check goes through Importa as well. True therefore means either that something
    ''' is wrong with the row or that the check itself failed. The details are then read with
    ''' GetImportarVerErrores.
    ''' </summary>
    Public Function ValidaIntegridadCatalogos() As Boolean
        Return Importa("ValidaIntegridadCatalogos")
    End Function
    ''' <summary>
    ''' The Exporta… methods call Ejecuta directly. Unlike the imports they show no message, and any
    ''' exception reaches the caller. CveEmpresaOri and the other set fields travel with the call
    ''' exactly as for an import.
    ''' </summary>
    Public Function ExportaAcumulados() As DataTable
        Return Ejecuta("ExportaAcumulados")
    End Function
    Public Function ExportaCatCenCostos() As DataTable
        Return Ejecuta("ExportaCatCenCostos")
    End Function
    Public Function ExportaCatDeptos() As DataTable
        Return Ejecuta("ExportaCatDeptos")
    End Function
    Public Function ExportaCatDivisiones() As DataTable
        Return Ejecuta("ExportaCatDivisiones")
    End Function
    Public Function ExportaCatFactores() As DataTable
        Return Ejecuta("ExportaCatFactores")
    End Function
    Public Function ExportaCatPuestos() As DataTable
        Return Ejecuta("ExportaCatPuestos")
    End Function
    Public Function ExportaCatSucursales() As DataTable
        Return Ejecuta("ExportaCatSucursales")
    End Function
    Public Function ExportaCatTrabajadores() As DataTable
        Return Ejecuta("ExportaCatTrabajadores")
    End Function
    Public Function ExportaCatTurnos() As DataTable
        Return Ejecuta("ExportaCatTurnos")
    End Function
    Public Function ExportaFrecuenciaPago() As DataTable
        Return Ejecuta("ExportaFrecuenciaPago")
    End Function
    Public Function ExportaHistInfonavit() As DataTable
        Return Ejecuta("ExportaHistInfonavit")
    End Function
    Public Function ExportaHistorialesSDP() As DataTable
        Return Ejecuta("ExportaHistorialesSDP")
    End Function
    Public Function ExportaMovimientosAfiliatorios() As DataTable
        Return Ejecuta("ExportaMovimientosAfiliatorios")
    End Function
    Public Function ExportaRegistroAusentismos() As DataTable
        Return Ejecuta("ExportaRegistroAusentismos")
    End Function
    Public Function ExportaRegistroIncapacidades() As DataTable
        Return Ejecuta("ExportaRegistroIncapacidades")
    End Function
    Public Function ExportaRegistroVacaciones() As DataTable
        Return Ejecuta("ExportaRegistroVacaciones")
    End Function
    Public Function ExportaSaldos() As DataTable
        Return Ejecuta("ExportaSaldos")
    End Function
    ''' <summary>
    ''' The error listing also sends every set field. This means the fields of the last row checked
    ''' still shape the call unless the screen clears them first.
    ''' </summary>
    Public Function GetImportarVerErrores() As DataTable
        Return Ejecuta("GetImportarVerErrores")
    End Function

    ''' <summary>The payroll types of the company (CLAVE_NOMINA, descripcion); Todos "T" puts TODOS first.</summary>
    Public Shared Function GetCatalogoTiposNominaNomiExcelPfl(ByVal Login As String, ByVal Empresa As String, ByVal Todos As String) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetCatalogoTiposNominaNomiExcelPfl_", New SqlParameter("@LOGIN", Login), New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@TODOS", Todos))
    End Function

    ''' <summary>The workers that supervise others (clave_trabajador, Nombre).</summary>
    Public Shared Function GetSupervisoresCatalogo() As DataTable
        ' No parameters are sent, so the result does not depend on the user or the company.
        Return Catalogo("sp_CLS_CATALOGOS_GetSupervisoresCatalogo_")
    End Function

    ''' <summary>True when the table holds rows.</summary>
    Public Shared Function ValidaExisteRegistros(ByVal Tabla As String) As Boolean
        ' Uses its own connection and command, independent of Ejecuta and of the instance fields.
        ' The table name is inserted into the query text as given, so it must name an existing
        ' table or view, otherwise the exception reaches the caller.
        Using cn As New SqlConnection(gCONFIG.CONN_STRING_SIST), cmd As New SqlCommand("SELECT COUNT(*) FROM " & Tabla, cn)
            ' An explicit Open is needed here because ExecuteScalar, unlike Fill, does not open
            ' the connection itself.
            cn.Open()
            ' ExecuteScalar returns the first column of the first row, which here is the count. An
            ' empty table gives 0 and therefore False; a table with 3 rows gives True.
            Return Convert.ToInt32(cmd.ExecuteScalar()) > 0
        End Using
    End Function
End Class
End Namespace
