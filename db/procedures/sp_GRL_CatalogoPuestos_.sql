-- sp_GRL_CatalogoPuestos_ (CLS_CATALOGOS.GetCatalogoPuestos): every position; the filters show clave_nombre, key and name.
SELECT NUM_DOC AS ID, cve10 AS CLAVE_PUESTO, txt6 AS nombre_puesto, CLAVE_DEPTO AS clave_depto, cve10 || ' ' || txt6 AS clave_nombre FROM dbENC5 ORDER BY cve10;
