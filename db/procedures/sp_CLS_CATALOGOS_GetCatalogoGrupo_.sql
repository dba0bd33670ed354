-- sp_CLS_CATALOGOS_GetCatalogoGrupo_ @CLAVE (CLS_CATALOGOS.GetCatalogoGrupo): the groups of companies, or the one named.
SELECT Clave AS CLAVE, Nombre AS DESCRIPCION FROM dbCAT_GRUPOS WHERE @CLAVE = '' OR Clave = @CLAVE ORDER BY Clave;
