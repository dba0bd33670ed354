-- sp_CLS_CATALOGOS_GetCatalogoSucursalesPfl_ @LOGIN, @CLAVE_EMPRESA (CLS_CATALOGOS.GetCatalogoSucursalesPfl): the company's branches;
-- the combos show DES_SUCURSAL (NC650011) or CVEDES, key and name (NP200011), NC440011 finds one by CLAVE_COMPANIA too.
SELECT cve16 AS CLAVE_SUCURSAL, txt12 AS nombre_sucursal, txt163 AS registro_patronal, cve349 AS CLAVE_COMPANIA, txt12 AS DES_SUCURSAL,
  cve16 || ' ' || txt12 AS CVEDES FROM dbENC7 WHERE cve349 = @CLAVE_EMPRESA ORDER BY cve16;
