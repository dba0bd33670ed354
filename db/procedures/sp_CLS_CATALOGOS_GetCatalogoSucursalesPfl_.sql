-- sp_CLS_CATALOGOS_GetCatalogoSucursalesPfl_ @LOGIN, @CLAVE_EMPRESA (CLS_CATALOGOS.GetCatalogoSucursalesPfl): the company's branches.
SELECT cve16 AS CLAVE_SUCURSAL, txt12 AS nombre_sucursal, txt163 AS registro_patronal FROM dbENC7 WHERE cve349 = @CLAVE_EMPRESA ORDER BY cve16;
