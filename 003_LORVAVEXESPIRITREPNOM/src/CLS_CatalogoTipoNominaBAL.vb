''' <summary>The payroll types the manifest (NR730011) offers.</summary>
Public Class CLS_CatalogoTipoNominaBAL

    ''' <summary>The payroll types of the company, or with "*" of the group's companies (CLAVE_NOMINA, descripcion).</summary>
    Public Function GetCatalogoTipoNomina_(ByVal Login As String, ByVal Empresa As String, ByVal Grupo As String) As DataTable
        Return CLS_CATALOGOS.GetCatalogoTiposNominaByGrupoPfl(Login, Empresa, Grupo)
    End Function
End Class
