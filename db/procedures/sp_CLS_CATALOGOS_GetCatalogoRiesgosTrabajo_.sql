-- sp_CLS_CATALOGOS_GetCatalogoRiesgosTrabajo_ (CLS_CATALOGOS.GetCatalogoRiesgosTrabajo): the work risks by branch.
SELECT CLAVE_RAMA, CLAVE_RIESGO, descripcion FROM dbRIESGOSTRABAJO ORDER BY CLAVE_RAMA, CLAVE_RIESGO;
