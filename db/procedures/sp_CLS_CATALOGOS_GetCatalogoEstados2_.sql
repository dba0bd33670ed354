-- sp_CLS_CATALOGOS_GetCatalogoEstados2_ (CLS_CATALOGOS.GetCatalogoEstados2): the federal entities.
SELECT abreviacion, descripcion FROM dbENC194 ORDER BY descripcion;
