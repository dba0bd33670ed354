-- sp_CLS_CATALOGOS_GetCatalogoSucursalesByEmpresa_ @CLAVE_EMPRESA (CLS_CATALOGOS.GetCatalogoSucursalesByEmpresa): the company's branches.
SELECT NUM_DOC, cve16 AS CLAVE_SUCURSAL, txt12 AS nombre_sucursal FROM dbENC7 WHERE cve349 = @CLAVE_EMPRESA ORDER BY cve16;
