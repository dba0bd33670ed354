-- sp_CLS_CATALOGOS_GetCatalogoTiposPago_ (CLS_CATALOGOS.GetCatalogoTiposPago, NC100010): the ways a worker is paid (descripcion, the text kept).
SELECT descripcion FROM dbTIPOSPAGO ORDER BY descripcion;
