-- sp_CAT_GetGrupos_ @CLAVE_GRUPO (CLS_GENERAL.GetCatGrupos): the groups of companies, or one.
SELECT Clave AS CLAVE, Nombre AS NOMBRE FROM dbCAT_GRUPOS WHERE @CLAVE_GRUPO = '' OR Clave = @CLAVE_GRUPO ORDER BY Clave;
