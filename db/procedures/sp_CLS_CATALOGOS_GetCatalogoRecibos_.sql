-- sp_CLS_CATALOGOS_GetCatalogoRecibos_ @CLAVE (CLS_CATALOGOS.GetCatalogoRecibos): the receipt formats, all of them with '*'.
SELECT cve40, txt29, txt30, INFORMACION FROM dbENC23 WHERE @CLAVE = '*' OR cve40 = @CLAVE ORDER BY cve40;
