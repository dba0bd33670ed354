-- sp_CLS_CATALOGOS_GetCatalogoSucursalesByGrupoPfl_ @LOGIN, @CLAVE_EMPRESA, @CLAVE_GRUPO (CLS_CATALOGOS.GetCatalogoSucursalesByGrupoPfl): the branches of the company, or with '*' of
-- the group's companies.
SELECT DISTINCT cve16 AS CLAVE_SUCURSAL, txt12 AS nombre_sucursal FROM dbENC7 WHERE (@CLAVE_EMPRESA = '*' AND cve349 IN (SELECT cve153 FROM dbENC102 WHERE CLAVE_GRUPO = @CLAVE_GRUPO) OR cve349 = @CLAVE_EMPRESA) ORDER BY 1;
