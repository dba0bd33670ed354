-- sp_CAT_GetParametrosSuc_ @CLAVE_EMPRESA (CLS_GENERAL.GetCatParametrosSuc, NC590010): the company's branches (cve16, txt12) once the company's
-- parameters are kept (dbPARAMETROS02 holds them by company).
SELECT cve16, txt12 FROM dbENC7 WHERE cve349 = @CLAVE_EMPRESA AND EXISTS (SELECT 1 FROM dbPARAMETROS02 WHERE CLAVE_EMPRESA = @CLAVE_EMPRESA) ORDER BY cve16;
