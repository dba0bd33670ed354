Imports System.Data.SqlClient

Namespace Global.LORVAVEX.ESPIRIT
    ''' <summary>
    ''' The worker as the employee capture (NC100010) reads and keeps him: the record of the worker tables
    ''' (dbENC77, dbENC70, dbENC73, dbENC76) and the rest of the capture, a row PROPIEDAD / VALOR each
    ''' (dbTRABAJADOR_CAPTURA); the hire, re-entry and change with their affiliation movement; and the checks
    ''' the capture makes before it keeps a worker.
    ''' </summary>
    Partial Public Class CLS_TRABAJADOR

        Public Property RespetaAntiguedad As Boolean
        Public Property cve_cambio_puesto As String = ""
        Public Property Req_Personal As String = "NO"
        Public Property ReemplazaSUC As Boolean
        Public Property ReemplazaDEP As Boolean
        Public Property ReemplazaPUE As Boolean
        Public Property ConservaSaldo As Boolean
        Public Property Localidad As String = ""
        Public Property EstadoNivel As Integer
        Public Property Cveinstituto As String = ""
        Public Property TurnoActual As String = ""
        Public Property Clave_Banco As String = ""
        Public Property Numero_Tarjeta As String = ""
        Public Property CLABE As String = ""
        Public Property Regimen As String = ""
        Public Property TipoJornada As String = ""
        Public Property CorreoElectronico As String = ""
        Public Property vig_tarjeta As String = ""
        Public Property OmiteCalculo As Integer
        Public Property Tiene_Notas As Boolean

        ''' <summary>How many documents the worker has of each hiring requisite (GetTrabajadorRequisitosContratacion), by the requisite's number 1 to 18.</summary>
        Public Property img_Acta As Integer
        Public Property img_Comprobante_dom As Integer
        Public Property img_Cred_elector As Integer
        Public Property img_Cons_estudios As Integer
        Public Property img_Imss As Integer
        Public Property img_Curp As Integer
        Public Property img_Rfc As Integer
        Public Property img_fotos As Integer
        Public Property img_Retencion As Integer
        Public Property img_Laborales As Integer
        Public Property img_Induccion As Integer
        Public Property img_Poliza As Integer
        Public Property img_Tarjeta_salud As Integer
        Public Property img_Croc As Integer
        Public Property img_Antecedentes As Integer
        Public Property img_Cartilla As Integer
        Public Property img_Licencia_manejo As Integer
        Public Property img_Nogravidez As Integer

        ''' <summary>What the capture keeps besides the worker tables, a row each.</summary>
        Private Shared ReadOnly Capturados As String() = {"Calle", "Numero", "Colonia", "CP", "Telefono1", "Telefono2", "Telefono3", "Poblacion", "Padre", "Madre",
            "EstadoCivil", "Nacionalidad", "Localidad", "EstadoNivel",
            "TurnoActual", "ControlInterno", "Descanso1", "Descanso2", "TipoPago", "PTU", "Clave_Banco",
            "Regimen", "Afore", "AportacionVoluntaria", "SemanaReducida",
            "UnidadMedica", "TipoJornada", "TarjetaSalud", "vig_tarjeta", "Induccion",
            "Locker", "VencimientoFM3", "LlamarAccidente", "TelefonoAccidente", "TipoSangre", "Puntuacion", "Beneficiario1", "Porcentaje1",
            "Beneficiario2", "Porcentaje2", "Beneficiario3", "Porcentaje3", "Beneficiario4", "Porcentaje4", "OmiteCalculo", "OficioPension",
            "FechaOtorgaPension", "Desplazado", "VencimientoFM2", "DocActa", "DocComprobante", "DocCredencial",
            "DocConstancia", "DocImss", "DocFotos", "DocCurp", "DocRfc", "DocTarjeta", "SINODocTarjeta", "DocCroc", "SINODocCroc", "DocAntecedentes",
            "SINODocAntecedentes", "DocCartilla", "SINODocCartilla", "DocLicencia", "SINODocLicencia", "DocRetencion", "DocLaborales", "DocNogravidez",
            "SINONogravidez", "DocInduccion", "DocPoliza", "TipoTrabajador", "Antiguedad",
            "Req_Personal", "RespetaAntiguedad", "FechaImss"}

        ''' <summary>The worker with the key as the capture shows him: his record, the rest of his capture and whether he has notes.</summary>
        Public Shared Function GetTrabajadorKardexTotal(ByVal ClaveTrabajador As String) As CLS_TRABAJADOR
            Dim t As New CLS_TRABAJADOR With {.Clave = ClaveTrabajador}
            For Each p As Reflection.PropertyInfo In GetType(CLS_TRABAJADOR).GetProperties()
                If p.PropertyType Is GetType(String) AndAlso p.CanWrite AndAlso p.GetIndexParameters().Length = 0 AndAlso p.GetValue(t) Is Nothing Then p.SetValue(t, "")
            Next
            For Each r As DataRow In Consulta("sp_CLS_TRABAJADOR_GetCaptura_", New SqlParameter("@CLAVE_TRABAJADOR", ClaveTrabajador)).Rows
                If Not IsDBNull(r("VALOR")) Then CallByName(t, CStr(r("PROPIEDAD")), CallType.Let, r("VALOR"))
            Next
            Dim dt As DataTable = Consulta("sp_CLS_TRABAJADOR_GetKardexTotal_", New SqlParameter("@CLAVE_TRABAJADOR", ClaveTrabajador))
            If dt.Rows.Count > 0 Then
                For Each c As DataColumn In dt.Columns
                    If c.ColumnName <> "Activo" AndAlso Not IsDBNull(dt.Rows(0)(c)) Then CallByName(t, c.ColumnName, CallType.Let, dt.Rows(0)(c))
                Next
                t.Activo = CStr(dt.Rows(0)("Activo")).Trim = "SI"
            End If
            t._kardex = Consulta("sp_CLS_TRABAJADOR_GetKardexBasico_", New SqlParameter("@CLAVE_TRABAJADOR", ClaveTrabajador), New SqlParameter("@FECHA", New Date(9999, 12, 31)))
            Return t
        End Function

        ''' <summary>The worker's latest contract (fecha_inicial, fecha_final, tipo_contrato), or Nothing.</summary>
        Public Shared Function GetContratoActivo(ByVal ClaveTrabajador As String) As DataRow
            Dim dt As DataTable = Consulta("sp_CLS_TRABAJADOR_GetContratoActivo_", New SqlParameter("@CLAVE_TRABAJADOR", ClaveTrabajador))
            If dt.Rows.Count = 0 Then Return Nothing
            Return dt.Rows(0)
        End Function

        ''' <summary>Hires the worker: his record, his capture and the hire movement (A) on FechaAlta.</summary>
        Public Sub Alta()
            Guarda("A")
        End Sub

        ''' <summary>Takes the worker back: his record, active again, his capture and the re-entry movement (R) on FechaIngreso.</summary>
        Public Sub Reingreso()
            Guarda("R")
        End Sub

        ''' <summary>Keeps the changes of the worker's record and capture; a change of salary is a movement (M) on FechaImss, a change of branch, department or position a row of his history on that date.</summary>
        Public Sub Modificacion()
            Guarda("M")
        End Sub

        Private Sub Guarda(ByVal Movimiento As String)
            Consulta("sp_CLS_TRABAJADOR_Guarda_", New SqlParameter("@MOVIMIENTO", Movimiento), New SqlParameter("@CLAVE_TRABAJADOR", Clave.Trim),
                     New SqlParameter("@PATERNO", Paterno), New SqlParameter("@MATERNO", Materno), New SqlParameter("@NOMBRE", Nombre),
                     New SqlParameter("@FECHA_INGRESO", Fecha(FechaIngreso)), New SqlParameter("@FECHA_ALTA", Fecha(FechaAlta)), New SqlParameter("@FECHA_IMSS", Fecha(FechaImss)),
                     New SqlParameter("@CLAVE_EMPRESA", ClaveCompania), New SqlParameter("@CLAVE_SUCURSAL", ClaveSucursal), New SqlParameter("@CLAVE_DEPTO", ClaveDepartamento),
                     New SqlParameter("@CLAVE_PUESTO", ClavePuesto), New SqlParameter("@TIPO_FACTOR", TipoFactor), New SqlParameter("@FACTOR", FactorIntegracion),
                     New SqlParameter("@REEMPLAZA_SUC", ReemplazaSUC), New SqlParameter("@REEMPLAZA_DEP", ReemplazaDEP), New SqlParameter("@REEMPLAZA_PUE", ReemplazaPUE),
                     New SqlParameter("@CAUSA_CAMBIO", cve_cambio_puesto),
                     New SqlParameter("@SUELDO_DIARIO", SueldoDiario), New SqlParameter("@SUELDO_VARIABLE", SueldoVariable), New SqlParameter("@SUELDO_INTEGRADO", SueldoIntegrado),
                     New SqlParameter("@SUELDO_INFONAVIT", SueldoInfonavit), New SqlParameter("@AFILIACION", Afiliacion), New SqlParameter("@TIPO_CONTRATO", TipoContratacion),
                     New SqlParameter("@TIPO_NOMINA", ClaveTipoNomina), New SqlParameter("@TURNO", ClaveTurno), New SqlParameter("@RFC", RFC),
                     New SqlParameter("@TIPO_PAGO", TipoPago), New SqlParameter("@BANCO", Clave_Banco), New SqlParameter("@PTU", PTU), New SqlParameter("@DESCANSO1", Descanso1), New SqlParameter("@DESCANSO2", Descanso2),
                     New SqlParameter("@FECHA_NACIMIENTO", Fecha(FechaNacimiento)), New SqlParameter("@SEXO", Sexo), New SqlParameter("@CUENTA_BANCARIA", CuentaBancaria),
                     New SqlParameter("@NUMERO_TARJETA", Numero_Tarjeta), New SqlParameter("@CUENTA_CLABE", CLABE), New SqlParameter("@CALCULAR_NOMINA", CalcularNomina),
                     New SqlParameter("@COMISIONES", Comisiones), New SqlParameter("@CUOTA_SINDICAL", CuotaSindical), New SqlParameter("@CURP", Curp), New SqlParameter("@REFERENCIA", Referencia),
                     New SqlParameter("@FECHA_INICIO_PENSION", Fecha(FechaInicioPension)), New SqlParameter("@TIPO_PENSION", TipoPension),
                     New SqlParameter("@TRATAMIENTO_PENSION", TratamientoPension), New SqlParameter("@VALOR_PENSION", ValorPension),
                     New SqlParameter("@FOLIO_CREDITO", FolioCredito), New SqlParameter("@FECHA_OTORGAMIENTO", Fecha(FechaOtorgamiento)), New SqlParameter("@FECHA_INICIA_CREDITO", Fecha(FechaIniciaCredito)),
                     New SqlParameter("@VALOR_CREDITO", ValorCredito), New SqlParameter("@VALOR_BIMESTRAL", ValorBimestral), New SqlParameter("@TIPO_CREDITO", TipoCredito),
                     New SqlParameter("@CORREO", CorreoElectronico),
                     New SqlParameter("@ESCOLARIDAD", If(Escolaridad, "")), New SqlParameter("@CARRERA", If(Carrera, "")), New SqlParameter("@CVE_INSTITUTO", If(Cveinstituto, "")),
                     New SqlParameter("@ESTADO", If(Estado, "")), New SqlParameter("@LUGAR_NACIMIENTO", If(LugarNacimiento, "")),
                     New SqlParameter("@FECHA_ANTIGUEDAD", Fecha(FechaAntiguedad)), New SqlParameter("@RESPETA_ANTIGUEDAD", RespetaAntiguedad), New SqlParameter("@SUELDO_MENSUAL", SueldoMensual))
            Using cn As New SqlConnection(gCONFIG.CONN_STRING_SIST)
                cn.Open()
                For Each nombre As String In Capturados
                    Dim cmd As New SqlCommand("sp_CLS_TRABAJADOR_InsertCaptura_", cn) With {.CommandType = CommandType.StoredProcedure}
                    cmd.Parameters.AddWithValue("@CLAVE_TRABAJADOR", Clave.Trim)
                    cmd.Parameters.AddWithValue("@PROPIEDAD", nombre)
                    Dim valor As Object = CallByName(Me, nombre, CallType.Get)
                    cmd.Parameters.AddWithValue("@VALOR", If(TypeOf valor Is Date, Fecha(CDate(valor)), Convert.ToString(valor, Globalization.CultureInfo.InvariantCulture)))
                    cmd.ExecuteNonQuery()
                Next
            End Using
        End Sub

        ''' <summary>A date the capture left empty (Nothing) goes as NULL.</summary>
        Private Shared Function Fecha(ByVal Valor As Date) As Object
            If Valor = Nothing Then Return DBNull.Value
            Return Valor.ToString("yyyy-MM-dd HH:mm:ss")
        End Function

        ''' <summary>Keeps the picture of the file (the path FormatPicture gives) as the worker's photo.</summary>
        Public Sub InsertFotografia(ByVal Ruta As String)
            Consulta("sp_CLS_TRABAJADOR_InsertFotografia_", New SqlParameter("@CLAVE_TRABAJADOR", Clave.Trim), New SqlParameter("@FOTO", IO.File.ReadAllBytes(Ruta)))
        End Sub

        ''' <summary>True when a worker has the key.</summary>
        Public Shared Function ValidaExisteTrabajador(ByVal ClaveTrabajador As String) As Boolean
            Return Consulta("sp_CLS_TRABAJADOR_GetDatosBasicos_", New SqlParameter("@CLAVE_TRABAJADOR", ClaveTrabajador)).Rows.Count > 0
        End Function

        Public Shared Function ExisteTrabajador(ByVal ClaveTrabajador As String) As Boolean
            Return ValidaExisteTrabajador(ClaveTrabajador)
        End Function

        ''' <summary>The key that follows the company's highest numeric worker key.</summary>
        Public Shared Function GetNextClaveTrabajadorByEmpresa(ByVal Empresa As String) As String
            Return CStr(Consulta("sp_CLS_TRABAJADOR_GetNextClaveTrabajadorByEmpresa_", New SqlParameter("@CLAVE_EMPRESA", Empresa)).Rows(0)("CLAVE"))
        End Function

        ''' <summary>True when another worker has the account (Tipo CTA), interbank key (CLA) or card (TAR).</summary>
        Public Function ValidaCuentas_(ByVal ClaveTrabajador As String, ByVal Cuenta As String, ByVal Tipo As String) As Boolean
            Dim propiedad As String = If(Tipo = "CTA", "CuentaBancaria", If(Tipo = "CLA", "CLABE", "Numero_Tarjeta"))
            Return Repetido(ClaveTrabajador, propiedad, Cuenta) <> ""
        End Function

        ''' <summary>True when another worker of the company has the social security number.</summary>
        Public Shared Function ValidaAfiliacionTrabajador(ByVal ClaveTrabajador As String, ByVal Afiliacion As String, ByVal Empresa As String) As Boolean
            Return ValidaAfiliacionTrabajadorRef(ClaveTrabajador, Afiliacion, Empresa) <> ""
        End Function

        ''' <summary>The key of the other worker of the company with the social security number, or "".</summary>
        Public Shared Function ValidaAfiliacionTrabajadorRef(ByVal ClaveTrabajador As String, ByVal Afiliacion As String, ByVal Empresa As String) As String
            Return Repetido(ClaveTrabajador, "Afiliacion", Afiliacion, Empresa)
        End Function

        ''' <summary>True when another worker of the company has the RFC.</summary>
        Public Shared Function ValidaRFCTrabajador(ByVal ClaveTrabajador As String, ByVal RFC As String, ByVal Empresa As String) As Boolean
            Return Repetido(ClaveTrabajador, "RFC", RFC, Empresa) <> ""
        End Function

        ''' <summary>True when another worker of the company has the CURP.</summary>
        Public Shared Function ValidaCURPTrabajador(ByVal ClaveTrabajador As String, ByVal Curp As String, ByVal Empresa As String) As Boolean
            Return Repetido(ClaveTrabajador, "Curp", Curp, Empresa) <> ""
        End Function

        Private Shared Function Repetido(ByVal ClaveTrabajador As String, ByVal Propiedad As String, ByVal Valor As String, Optional ByVal Empresa As String = "") As String
            Dim dt As DataTable = Consulta("sp_CLS_TRABAJADOR_GetRepetido_", New SqlParameter("@CLAVE_TRABAJADOR", ClaveTrabajador), New SqlParameter("@PROPIEDAD", Propiedad),
                                           New SqlParameter("@VALOR", Valor), New SqlParameter("@CLAVE_EMPRESA", Empresa))
            If dt.Rows.Count = 0 Then Return ""
            Return CStr(dt.Rows(0)("CLAVE_TRABAJADOR"))
        End Function

        ''' <summary>Deletes what was captured for the worker in the current period of the payroll type.</summary>
        Public Shared Sub BorraTrabajadorKardexNomina(ByVal Empresa As String, ByVal TipoNomina As String, ByVal ClaveTrabajador As String)
            Consulta("sp_CLS_TRABAJADOR_BorraTrabajadorKardexNomina_", New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@TIPO_NOMINA", TipoNomina),
                     New SqlParameter("@CLAVE_TRABAJADOR", ClaveTrabajador))
        End Sub

        ''' <summary>"SI" when the worker has a balance of the concept left in the company, else "NO".</summary>
        Public Shared Function ValidaSaldoActivoByConcepto_(ByVal Empresa As String, ByVal ClaveTrabajador As String, ByVal Concepto As String, ByVal Fecha As Date) As String
            Return CStr(Consulta("sp_CLS_TRABAJADOR_ValidaSaldoActivoByConcepto_", New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@CLAVE_TRABAJADOR", ClaveTrabajador),
                                 New SqlParameter("@CLAVE_CONCEPTO", Concepto)).Rows(0)("APLICA"))
        End Function

        ''' <summary>True when the worker already has a change of the kind (S branch, D department, P position) on the date.</summary>
        Public Shared Function ValidaFechaHistorialSDP(ByVal Empresa As String, ByVal ClaveTrabajador As String, ByVal Tipo As String, ByVal Fecha As String) As Boolean
            If Not IsDate(Fecha) Then Return False
            Return CStr(ValidaFechaHistorialDPS(ClaveTrabajador, Empresa, CDate(Fecha), Tipo).Rows(0)("APLICA")) = "NO"
        End Function

        ''' <summary>True when the branch the worker moves to has another employer registration than the one he leaves.</summary>
        Public Function AplicaAfiliatorioCRP(ByVal Empresa As String, ByVal ClaveTrabajador As String, ByVal SucursalAnterior As String, ByVal SucursalNueva As String, ByVal Fecha As String) As Boolean
            Return CInt(Consulta("sp_CLS_TRABAJADOR_AplicaAfiliatorioCRP_", New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@ANTERIOR", SucursalAnterior),
                                 New SqlParameter("@NUEVA", SucursalNueva)).Rows(0)("APLICA")) = 1
        End Function

        ''' <summary>Counts the worker's documents of each hiring requisite (img_Acta … img_Nogravidez, requisites 1 to 18).</summary>
        Public Sub GetTrabajadorRequisitosContratacion(ByVal Empresa As String)
            Dim nombres As String() = {"img_Acta", "img_Comprobante_dom", "img_Cred_elector", "img_Cons_estudios", "img_Imss", "img_Curp", "img_Rfc", "img_fotos", "img_Retencion",
                "img_Laborales", "img_Induccion", "img_Poliza", "img_Tarjeta_salud", "img_Croc", "img_Antecedentes", "img_Cartilla", "img_Licencia_manejo", "img_Nogravidez"}
            Dim dt As DataTable = Consulta("sp_CLS_TRABAJADOR_GetRequisitosContratacion_", New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@CLAVE_TRABAJADOR", Clave.Trim))
            For i As Integer = 0 To nombres.Length - 1
                CallByName(Me, nombres(i), CallType.Let, dt.Select("NUM_CAMPO = " & (i + 1)).Length)
            Next
        End Sub
    End Class
End Namespace
