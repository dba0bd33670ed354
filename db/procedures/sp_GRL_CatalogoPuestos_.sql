-- sp_GRL_CatalogoPuestos_ (CLS_CATALOGOS.GetCatalogoPuestos): every position.
SELECT NUM_DOC AS ID, cve10 AS CLAVE_PUESTO, txt6 AS nombre_puesto, CLAVE_DEPTO AS clave_depto FROM dbENC5 ORDER BY cve10;
