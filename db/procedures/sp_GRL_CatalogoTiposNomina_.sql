-- sp_GRL_CatalogoTiposNomina_ (CLS_CATALOGOS.GetCatalogoTiposNomina): the payroll types.
SELECT cve63 AS CLAVE_NOMINA, txt60 AS descripcion, CLAVE_EMPRESA, txt61 AS CLAVE_PERIODO FROM dbENC46 ORDER BY cve63;
