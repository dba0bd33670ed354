-- sp_GRL_CatalogoCentrosCosto_ (CLS_CATALOGOS.GetCatalogoCentrosCosto): every cost center.
SELECT NUM_DOC AS ID, cve1 AS CLAVE_CENTRO, txt1 AS nombre_centro FROM dbENC1 ORDER BY cve1;
