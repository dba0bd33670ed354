-- sp_CAT_GetSucursalesPrm_ @CLAVE_EMPRESA, @OPERACION (CLS_GENERAL.GetSucursalesPrm, NC410012, NC590010): the company's branches (cve16, txt12)
-- whose parameters are captured.
SELECT cve16, txt12 FROM dbENC7 WHERE cve349 = @CLAVE_EMPRESA ORDER BY cve16;
