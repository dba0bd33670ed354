-- sp_CAT_GetCentroCosto_ @CLAVE_EMPRESA, @CLAVE_CCOSTO (CLS_CATALOGOS.GetCatCentroCosto): the company's cost centers, or the one
-- named, with the account and trust the screen's grid shows (NC600010; not kept).
SELECT cve1, txt1, NULL AS cve2, NULL AS CVE_FIDEICOMISO FROM dbENC1 WHERE CLAVE_EMPRESA = @CLAVE_EMPRESA AND (@CLAVE_CCOSTO = '' OR cve1 = @CLAVE_CCOSTO) ORDER BY cve1;
