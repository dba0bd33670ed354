Imports System.Data.SqlClient

Namespace Global.LORVAVEX.ZALBENO.REPNOM
''' <summary>The catalogs that the concept, company and employee captures of CAPTURAS_INVERT offer (NC510011, NC560011, NC100010).</summary>
Partial Public Class CLS_CATALOGOS

    ''' <summary>The adjustment concepts of the type (CVE_CON, CVE_DES) that a deduction may name as its negative reference, after the blank key.</summary>
    Public Shared Function GetConceptosAjustes(ByVal Tipo As String) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetConceptosAjustes_", New SqlParameter("@TIPO", Tipo))
    End Function

    ''' <summary>The SAT's tax regimes (CLAVE, DESCRIPCION).</summary>
    Public Shared Function GetRegimenFiscalSAT() As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetRegimenFiscalSAT_")
    End Function

    ''' <summary>The banks the payroll is paid through (clave, nombre).</summary>
    Public Shared Function GetCatalogoBancos() As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetCatalogoBancos_")
    End Function

    ''' <summary>How a period's ISR is projected (CLAVE, DESCRIPCION).</summary>
    Public Shared Function GetCatalogoCriteriosISR() As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetCatalogoCriteriosISR_")
    End Function

    ''' <summary>The ways a company operates (CLAVE, DESCRIPCION).</summary>
    Public Shared Function GetCatalogoModoOperacion() As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetCatalogoModoOperacion_")
    End Function
End Class
End Namespace
