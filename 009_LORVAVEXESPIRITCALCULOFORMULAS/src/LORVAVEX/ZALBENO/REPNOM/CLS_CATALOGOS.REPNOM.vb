Imports System.Data.SqlClient

Namespace Global.LORVAVEX.ZALBENO.REPNOM
''' <summary>The catalogs the payroll report screens (RepNom_INVERT) offer; those ending in Pfl are narrowed to the user's profile.</summary>
Partial Public Class CLS_CATALOGOS

    ''' <summary>The company's payroll types (CLAVE_NOMINA, descripcion).</summary>
    Public Shared Function GetCatalogoTiposNominaPfl(ByVal Login As String, ByVal Empresa As String) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetCatalogoTiposNominaNomiExcelPfl_", New SqlParameter("@LOGIN", Login), New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@TODOS", ""))
    End Function

    ''' <summary>The SAT's banks (CLAVE, NOMBRE).</summary>
    Public Shared Function GetCatalogoBancosSAT() As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetCatalogoBancosSAT_")
    End Function

    ''' <summary>The company's signatures of a receipt format (TITULO1-4, RAYA1-4, SUBTITULO1A-4A, SUBTITULO1B-4B).</summary>
    Public Shared Function GetFirmasByEmpresa(ByVal Empresa As String, ByVal Operacion As Integer) As DataTable
        Return Catalogo("sp_GetFirmasByEmpresa_", New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@OPERACION", Operacion))
    End Function
End Class
End Namespace
