Imports System.Data.SqlClient

Namespace Global.LORVAVEX.ESPIRIT.CALCULO
''' <summary>The incidences that the capture-by-concept and capture-by-worker screens (NC250010, NC260010) keep, and the loan concepts (NC390011).</summary>
Partial Public Class CLS_CONCEPTO

    ''' <summary>The concepts that keep a balance (loans): CLAVE_CONCEPTO, descripcion, resta_saldo (True when the payments lessen it).</summary>
    Public Shared Function GetCatalogoConceptosPrestamosTabla() As DataTable
        Return Catalogo("sp_CLS_CONCEPTO_GetCatalogoConceptosPrestamos_", New SqlParameter("@CLAVE_TRABAJADOR", ""))
    End Function

    ''' <summary>The loan concepts the worker may take, as GetCatalogoConceptosPrestamosTabla.</summary>
    Public Shared Function GetCatalogoConceptosPrestamosTablaByTrabajador(ByVal ClaveTrabajador As String) As DataTable
        Return Catalogo("sp_CLS_CONCEPTO_GetCatalogoConceptosPrestamos_", New SqlParameter("@CLAVE_TRABAJADOR", ClaveTrabajador))
    End Function

    ''' <summary>True when the concept is in the catalog.</summary>
    Public Shared Function ValidaExisteConcepto(ByVal Clave As String) As Boolean
        Return GetCatalogoConceptosByConcepto(Clave).Rows.Count > 0
    End Function

    ''' <summary>The captures of the concept in the company's period (ID, CLAVE_TRABAJADOR, nombre_completo, cap1, cap2, cap3, total).</summary>
    Public Shared Function GetCapturasNomina(ByVal Empresa As String, ByVal Concepto As String, ByVal Periodo As String) As DataTable
        Return Catalogo("sp_CLS_CONCEPTO_GetCapturasNomina_", New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@CLAVE_CONCEPTO", Concepto),
                        New SqlParameter("@CLAVE_PERIODO", Periodo), New SqlParameter("@CLAVE_TRABAJADOR", ""))
    End Function

    ''' <summary>The worker's captures in the company's period (ID, CLAVE_CONCEPTO, descripcion, cap1, cap2, cap3, total).</summary>
    Public Shared Function GetCapturasNominaByTrabajador(ByVal Empresa As String, ByVal Periodo As String, ByVal ClaveTrabajador As String) As DataTable
        Return Catalogo("sp_CLS_CONCEPTO_GetCapturasNomina_", New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@CLAVE_CONCEPTO", ""),
                        New SqlParameter("@CLAVE_PERIODO", Periodo), New SqlParameter("@CLAVE_TRABAJADOR", ClaveTrabajador))
    End Function

    ''' <summary>Captures this concept (Clave, Cap1-Cap3) for the worker in the company's period, replacing an earlier capture; gives the capture's ID.</summary>
    Public Function InsertIncidenciaPorEmpresa(ByVal ClaveTrabajador As String, ByVal Empresa As String, ByVal Periodo As String) As Integer
        Return CInt(Catalogo("sp_CLS_CONCEPTO_InsertIncidenciaPorEmpresa_", New SqlParameter("@CLAVE_TRABAJADOR", ClaveTrabajador.Trim), New SqlParameter("@CLAVE_CONCEPTO", Clave),
                             New SqlParameter("@cap1", Cap1), New SqlParameter("@cap2", Cap2), New SqlParameter("@cap3", Cap3), New SqlParameter("@CLAVE_EMPRESA", Empresa),
                             New SqlParameter("@CLAVE_PERIODO", Periodo)).Rows(0)("ID"))
    End Function

    ''' <summary>Marks the period of the capture as to be calculated again (dbESTADO_CALCULO), before the capture changes.</summary>
    Public Sub ActualizaEstadoCalculadoByID(ByVal Id As Double)
        Catalogo("sp_CLS_CONCEPTO_ActualizaEstadoCalculadoByID_", New SqlParameter("@ID", Id))
    End Sub

    ''' <summary>Deletes the worker's capture of the concept in the company by its ID.</summary>
    Public Function DeleteIncidencia(ByVal IdIncidencia As Double, ByVal Empresa As String, ByVal ClaveTrabajador As String, ByVal Concepto As String) As Integer
        Catalogo("sp_CLS_CONCEPTO_DeleteIncidenciaPorEmpresa_", New SqlParameter("@ID", IdIncidencia), New SqlParameter("@CLAVE_EMPRESA", Empresa),
                 New SqlParameter("@CLAVE_TRABAJADOR", ClaveTrabajador), New SqlParameter("@CLAVE_CONCEPTO", Concepto))
        Return 1
    End Function
End Class
End Namespace
