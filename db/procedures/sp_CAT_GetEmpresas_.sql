-- sp_CAT_GetEmpresas_ @CLAVE_COMPANIA (CLS_CATALOGOS.GetCatEmpresas): the company, or all of them with '' or '*'.
SELECT cve153, txt204, txt205 FROM dbENC102 WHERE @CLAVE_COMPANIA IN ('', '*') OR cve153 = @CLAVE_COMPANIA ORDER BY cve153;
