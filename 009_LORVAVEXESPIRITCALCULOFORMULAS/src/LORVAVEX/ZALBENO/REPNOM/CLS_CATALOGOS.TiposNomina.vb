Imports System.Data.SqlClient

Namespace Global.LORVAVEX.ZALBENO.REPNOM
''' <summary>The catalogs the calendar screens of CAPTURAS_INVERT offer.</summary>
Partial Public Class CLS_CATALOGOS

    ''' <summary>The company's payroll types (CLAVE_NOMINA, descripcion).</summary>
    Public Shared Function GetCatalogoTiposNominaByEmpresa(ByVal Empresa As String) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetCatalogoTiposNominaNomiExcelPfl_", New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@TODOS", ""))
    End Function
End Class
End Namespace
