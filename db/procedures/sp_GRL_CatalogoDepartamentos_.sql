-- sp_GRL_CatalogoDepartamentos_ (CLS_CATALOGOS.GetCatalogoDepartamentos): every department.
SELECT NUM_DOC AS ID, cve3 AS CLAVE_DEPTO, txt2 AS nombre_depto FROM dbENC2 ORDER BY cve3;
