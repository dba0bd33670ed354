Imports System.Data.SqlClient

Namespace Global.LORVAVEX.ESPIRIT
    ''' <summary>
    ''' More of what the capture screens (CAPTURAS_INVERT) read and write of workers: the records
    ''' that a user holds while editing them, and their release (NP220010); the documents that the
    ''' worker's hiring requires (NC770010).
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
    End Class
End Namespace
