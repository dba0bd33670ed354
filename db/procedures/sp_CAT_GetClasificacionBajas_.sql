-- sp_CAT_GetClasificacionBajas_ @CLAVE_TIPO, @CLAVE_CLASIFICACION, @CVEEMPRESA (CLS_GENERAL.GetCatClasificacionBaja): the classifications of
-- a termination type in the company, or one.
SELECT B.CLAVE_COMPANIA, C.txt204 AS nombre_compania, B.CLAVE_TIPO, B.clave, B.descripcion FROM dbENC84 B LEFT JOIN dbENC102 C ON C.cve153 = B.CLAVE_COMPANIA
WHERE B.CLAVE_COMPANIA = @CVEEMPRESA AND B.CLAVE_TIPO = @CLAVE_TIPO AND (@CLAVE_CLASIFICACION = '' OR B.clave = @CLAVE_CLASIFICACION) ORDER BY B.clave;
