Namespace Global.LORVAVEX.ZALBENO.REPNOM
Partial Public Class CLS_CATALOGOS

    ''' <summary>The causes of separation a settlement names (CLAVE_CAUSA, descripcion).</summary>
    Public Shared Function GetCatalogoCausasRenuncia() As DataTable
        Return GetCatalogo("sp_GRL_CatalogoCausasRenuncia_")
    End Function
End Class
End Namespace
