-- sp_CAT_GetParametrosSuc_ @CLAVE_EMPRESA (CLS_GENERAL.GetCatParametrosSuc, NC590010): the company's branches (cve16, txt12) whose parameters
-- are kept (dbPARAMS02, by company and branch).
SELECT cve16, txt12 FROM dbENC7 WHERE cve349 = @CLAVE_EMPRESA AND EXISTS (SELECT 1 FROM dbPARAMS02 WHERE CLAVE_COMPANIA = @CLAVE_EMPRESA AND CLAVE_SUCURSAL = cve16) ORDER BY cve16;
