-- sp_CLS_CATALOGOS_GetCatalogoCompaniasPfl_ @LOGIN (CLS_CATALOGOS.GetCatalogoCompaniasPfl): the companies; the stand-in's
-- users see them all.
SELECT cve153 AS CLAVE_COMPANIA, txt204 AS nombre_compania, txt205 AS rfc FROM dbENC102 ORDER BY cve153;
