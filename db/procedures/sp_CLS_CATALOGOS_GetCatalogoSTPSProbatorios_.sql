-- sp_CLS_CATALOGOS_GetCatalogoSTPSProbatorios_ (CLS_CATALOGOS.GetCatalogoSTPSProbatorios, NC100010): the documents that prove a level of studies.
SELECT clave, descripcion FROM dbSTPSPROBATORIOS ORDER BY clave;
