-- sp_CAT_GetTiposBaja_ @CLAVE_COMPANIA, @CLAVE_TIPO (CLS_GENERAL.GetCatTiposBaja): the company's termination types, or one, with the IMSS cause
-- and its description (DES_CAUSA, which NC680010's grid and Excel show).
SELECT B.CLAVE_COMPANIA, C.txt204 AS nombre_compania, B.clave, B.descripcion, B.CAUSA_IMSS, I.DESCRIPCION AS DES_CAUSA FROM dbENC10 B
LEFT JOIN dbENC102 C ON C.cve153 = B.CLAVE_COMPANIA LEFT JOIN dtCAUSAIMSS I ON I.CLAVE = B.CAUSA_IMSS
WHERE B.CLAVE_COMPANIA = @CLAVE_COMPANIA AND (@CLAVE_TIPO = '' OR B.clave = @CLAVE_TIPO) ORDER BY B.clave;
