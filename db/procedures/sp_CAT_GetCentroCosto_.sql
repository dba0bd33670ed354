-- sp_CAT_GetCentroCosto_ @CLAVE_EMPRESA, @CLAVE_CCOSTO (CLS_CATALOGOS.GetCatCentroCosto): the company's cost centers, or the one
-- named.
SELECT cve1, txt1 FROM dbENC1 WHERE CLAVE_EMPRESA = @CLAVE_EMPRESA AND (@CLAVE_CCOSTO = '' OR cve1 = @CLAVE_CCOSTO) ORDER BY cve1;
