-- sp_GRL_CatalogoCompanias_ (CLS_CATALOGOS.GetCatologoCompanias): every company; NC810010 reads the key and the name by position (1, 2).
SELECT NUM_DOC AS ID, cve153 AS CLAVE_COMPANIA, txt204 AS nombre_compania FROM dbENC102 ORDER BY cve153;
