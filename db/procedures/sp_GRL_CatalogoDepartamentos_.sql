-- sp_GRL_CatalogoDepartamentos_ (CLS_CATALOGOS.GetCatalogoDepartamentos): every department; the filters show clave_nombre, key and name.
SELECT NUM_DOC AS ID, cve3 AS CLAVE_DEPTO, txt2 AS nombre_depto, cve3 || ' ' || txt2 AS clave_nombre FROM dbENC2 ORDER BY cve3;
