''' <summary>The companies the manifest (NR730011) offers: those of a group, after "*" (all of them) where asked.</summary>
Public Class CLS_CatalogoCompaniaBAL

    ''' <summary>The group's companies (CLAVE_COMPANIA, nombre_compania), after "*" when Todos is "*".</summary>
    Public Function GetCatalogoCompaniasByGrupo_Pfl_(ByVal Login As String, ByVal Grupo As String, ByVal Todos As String) As DataTable
        Dim dt As DataTable = CLS_CATALOGOS.GetCatalogoCompaniasByGrupoPfl(Login, Grupo, If(Todos = "*", "", Todos))
        dt.Columns("descripcion_compania").ColumnName = "nombre_compania"
        Return dt
    End Function
End Class
