-- sp_CAT_GetCentroCosto_ @CLAVE_EMPRESA, @CLAVE_CCOSTO (CLS_CATALOGOS.GetCatCentroCosto): the company's cost centers, or the one
-- named, with the account and trust NC600010's grid shows and NC600011 keeps ('' where none).
SELECT cve1, txt1, IFNULL(cve2, '') AS cve2, IFNULL(CVE_FIDEICOMISO, '') AS CVE_FIDEICOMISO FROM dbENC1 WHERE CLAVE_EMPRESA = @CLAVE_EMPRESA AND (@CLAVE_CCOSTO = '' OR cve1 = @CLAVE_CCOSTO) ORDER BY cve1;
