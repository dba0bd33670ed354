-- sp_GRL_CatalogoCausasRenuncia_ (CLS_CATALOGOS.GetCatalogoCausasRenuncia): the causes of separation.
SELECT CLAVE_CAUSA, descripcion FROM dbCAUSASRENUNCIA ORDER BY CLAVE_CAUSA;
