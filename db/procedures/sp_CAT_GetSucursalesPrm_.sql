-- sp_CAT_GetSucursalesPrm_ @CLAVE_EMPRESA, @OPERACION (CLS_GENERAL.GetSucursalesPrm, NC410012): the company's branches (cve16, txt12) that
-- NC410012 offers: to add (A) parameters, those that have none yet (dbPARAMS02); to edit, every branch, the one edited among them.
SELECT cve16, txt12 FROM dbENC7 WHERE cve349 = @CLAVE_EMPRESA
  AND (@OPERACION <> 'A' OR NOT EXISTS (SELECT 1 FROM dbPARAMS02 WHERE CLAVE_COMPANIA = @CLAVE_EMPRESA AND CLAVE_SUCURSAL = cve16)) ORDER BY cve16;
