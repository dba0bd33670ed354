-- sp_GRL_CatalogoSucursales_ (CLS_CATALOGOS.GetCatalogoSucursales): every branch.
SELECT NUM_DOC AS ID, cve16 AS CLAVE_SUCURSAL, txt12 AS nombre_sucursal FROM dbENC7 ORDER BY cve16;
