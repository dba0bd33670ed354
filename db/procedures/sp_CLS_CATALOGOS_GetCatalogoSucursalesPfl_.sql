-- sp_CLS_CATALOGOS_GetCatalogoSucursalesPfl_ @LOGIN, @CLAVE_EMPRESA, @OPCIONAL (CLS_CATALOGOS.GetCatalogoSucursalesPfl, GetCatalogoSucursalesOpcionalByGrupoPfl): the company's branches,
-- after the row '*' TODAS (all of them) when @OPCIONAL is S; the combos show DES_SUCURSAL (NC650011) or CVEDES, key and name (NP200011), NC440011 finds one by CLAVE_COMPANIA too.
SELECT '*' AS CLAVE_SUCURSAL, 'TODAS' AS nombre_sucursal, '' AS registro_patronal, @CLAVE_EMPRESA AS CLAVE_COMPANIA, 'TODAS' AS DES_SUCURSAL, '* TODAS' AS CVEDES WHERE @OPCIONAL = 'S'
UNION ALL SELECT * FROM (SELECT cve16, txt12, txt163, cve349, txt12, cve16 || ' ' || txt12 FROM dbENC7 WHERE cve349 = @CLAVE_EMPRESA ORDER BY cve16);
