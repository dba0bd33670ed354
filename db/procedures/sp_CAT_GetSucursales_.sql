-- sp_CAT_GetSucursales_ @CLAVE_EMPRESA, @CLAVE_SUCURSAL (CLS_GENERAL.GetCatSucursales, NC580010, NC580011): the company's branches, or the
-- one given, with every column the branch capture shows.
SELECT * FROM dbENC7 WHERE cve349 = @CLAVE_EMPRESA AND (IFNULL(@CLAVE_SUCURSAL, '') = '' OR cve16 = @CLAVE_SUCURSAL) ORDER BY cve16;
