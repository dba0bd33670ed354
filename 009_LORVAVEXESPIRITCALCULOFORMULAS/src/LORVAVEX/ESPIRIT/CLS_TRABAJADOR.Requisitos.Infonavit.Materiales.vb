Imports System.Data.SqlClient

Namespace Global.LORVAVEX.ESPIRIT
    ''' <summary>
    ''' More of what the capture screens (CAPTURAS_INVERT) read and write of workers: the records
    ''' that a user holds while editing them, and their release (NP220010); the documents that the
    ''' worker's hiring requires (NC770010); the worker's Infonavit credit movements (CTRL_INFONAVIT) and
    ''' the materials in the worker's custody (CTRL_RESGUARDOS).
    ''' </summary>
    Partial Public Class CLS_TRABAJADOR

        ''' <summary>The company's workers held by a user (CLAVE_TRABAJADOR, nombre_completo, USUARIO, OPCION): in the
        ''' worker captures (Origen A) or in the settlements (F).</summary>
        Public Shared Function GetTrabajadoresDesbloqueo(ByVal Empresa As String, ByVal Origen As String) As DataTable
            Return Consulta("sp_CLS_TRABAJADOR_GetTrabajadoresDesbloqueo_", New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@ORIGEN", Origen))
        End Function

        ''' <summary>Releases the worker held in the worker captures (Origen A) or in the settlements (F).</summary>
        Public Shared Function DesbloqueoRegistro(ByVal Empresa As String, ByVal ClaveTrabajador As String, ByVal Origen As String) As DataTable
            Return Consulta("sp_CLS_TRABAJADOR_DesbloqueoRegistro_", New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@CLAVE_TRABAJADOR", ClaveTrabajador), New SqlParameter("@ORIGEN", Origen))
        End Function

        ''' <summary>The worker's document of the hiring requisite NumCampo (IMAGEN, RUTA).</summary>
        Public Function GetTrabajadorDocumentoRequisitosContratacion(ByVal ClaveTrabajador As String, ByVal Empresa As String, ByVal NumCampo As Integer) As DataTable
            Return Consulta("sp_CLS_TRABAJADOR_GetDocumentoRequisitos_", New SqlParameter("@CLAVE_TRABAJADOR", ClaveTrabajador), New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@NUM_CAMPO", NumCampo))
        End Function

        ''' <summary>Stores the file of the path as the worker's document of the requisite, in place of the one before.</summary>
        Public Sub InsertDocumentoRequisitos(ByVal NumCampo As Integer, ByVal ClaveTrabajador As String, ByVal Empresa As String, ByVal Ruta As String)
            Consulta("sp_CLS_TRABAJADOR_InsertDocumentoRequisitos_", New SqlParameter("@NUM_CAMPO", NumCampo), New SqlParameter("@CLAVE_TRABAJADOR", ClaveTrabajador), New SqlParameter("@CLAVE_EMPRESA", Empresa),
                     New SqlParameter("@IMAGEN", IO.File.ReadAllBytes(Ruta)), New SqlParameter("@RUTA", Ruta))
        End Sub

        ''' <summary>Deletes the worker's document of the requisite.</summary>
        Public Sub BorraDocumentoRequisitos(ByVal NumCampo As Integer, ByVal ClaveTrabajador As String, ByVal Empresa As String)
            Consulta("sp_CLS_TRABAJADOR_BorraDocumentoRequisitos_", New SqlParameter("@NUM_CAMPO", NumCampo), New SqlParameter("@CLAVE_TRABAJADOR", ClaveTrabajador), New SqlParameter("@CLAVE_EMPRESA", Empresa))
        End Sub

        ''' <summary>The entity (abreviacion) and municipality (desmun) of the postal code.</summary>
        Public Function GetCodigosPostales(ByVal CodigoPostal As String) As DataTable
            Return Consulta("sp_CLS_TRABAJADOR_GetCodigosPostales_", New SqlParameter("@CODIGO_POSTAL", CodigoPostal))
        End Function

        ''' <summary>The worker's Infonavit credit movements (ID, NUM_CREDITO, FECHA_MOV, DES_TIPO, DES_MOV, VALOR, FECHA_OTOR,
        ''' FECHA_INICIO, TIPO_CRED, TIPO_MOV, ACTIVO NO once the credit's last movement suspends it).</summary>
        Public Function GetMovimientosInfonavit() As DataTable
            Return Consulta("sp_CLS_TRABAJADOR_GetMovimientosInfonavit_", New SqlParameter("@CLAVE_EMPRESA", ClaveCompania.Trim), New SqlParameter("@CLAVE_TRABAJADOR", Clave.Trim))
        End Function

        ''' <summary>The worker's last Infonavit movement (CLAVE_TRABAJADOR, NUM_CRED, FEC_OTOR, FEC_INICIO, TIP_CRED, VALOR).</summary>
        Public Function GetMovimientoActualInfonavit() As DataTable
            Return Consulta("sp_CLS_TRABAJADOR_GetMovimientoActualInfonavit_", New SqlParameter("@CLAVE_EMPRESA", ClaveCompania.Trim), New SqlParameter("@CLAVE_TRABAJADOR", Clave.Trim))
        End Function

        ''' <summary>Adds (Operacion N, A), changes (E) or deletes (B) the worker's Infonavit movement Id.</summary>
        Public Sub ActualizaMovimientoInfonavit(ByVal Operacion As String, ByVal Id As Integer, ByVal NumCredito As String, ByVal FechaOtorga As Date, ByVal FechaInicio As Date,
                                                ByVal TipoCredito As Integer, ByVal FechaMovimiento As Date, ByVal TipoMovimiento As Integer, ByVal Valor As Double)
            Consulta("sp_CLS_TRABAJADOR_ActualizaMovimientoInfonavit_", New SqlParameter("@OPERACION", Operacion), New SqlParameter("@ID", Id), New SqlParameter("@CLAVE_EMPRESA", ClaveCompania.Trim),
                     New SqlParameter("@CLAVE_TRABAJADOR", Clave.Trim), New SqlParameter("@NUM_CREDITO", NumCredito), New SqlParameter("@FECHA_OTOR", FechaOtorga), New SqlParameter("@FECHA_INICIO", FechaInicio),
                     New SqlParameter("@TIPO_CRED", TipoCredito), New SqlParameter("@FECHA_MOV", FechaMovimiento), New SqlParameter("@TIPO_MOV", TipoMovimiento), New SqlParameter("@VALOR", Valor))
        End Sub

        ''' <summary>The materials in the worker's custody (id, fecha, clave, descripcion, costo, unidades, importe, suma of all importes).</summary>
        Public Function GetMaterialResguardo(ByVal Empresa As String) As DataTable
            Return Consulta("sp_CLS_TRABAJADOR_GetMaterialResguardo_", New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@CLAVE_TRABAJADOR", Clave.Trim))
        End Function

        ''' <summary>The company's materials (clave, nombre): to add (Operacion A), those not yet in the worker's custody.</summary>
        Public Function GetCatalogoMaterialTrabajador(ByVal Operacion As String, ByVal Empresa As String) As DataTable
            Return Consulta("sp_CLS_TRABAJADOR_GetCatalogoMaterialTrabajador_", New SqlParameter("@OPERACION", Operacion), New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@CLAVE_TRABAJADOR", Clave.Trim))
        End Function

        ''' <summary>Adds (Operacion A), changes (E) or deletes (B) the material Id in the worker's custody.</summary>
        Public Sub ActualizaMovimientoMateriales(ByVal Operacion As String, ByVal Id As Integer, ByVal Material As String, ByVal Fecha As Date, ByVal Unidades As Decimal, ByVal Empresa As String)
            Consulta("sp_CLS_TRABAJADOR_ActualizaMovimientoMateriales_", New SqlParameter("@OPERACION", Operacion), New SqlParameter("@ID", Id), New SqlParameter("@CLAVE", Material), New SqlParameter("@FECHA", Fecha),
                     New SqlParameter("@UNIDADES", Unidades), New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@CLAVE_TRABAJADOR", Clave.Trim))
        End Sub
    End Class
End Namespace
