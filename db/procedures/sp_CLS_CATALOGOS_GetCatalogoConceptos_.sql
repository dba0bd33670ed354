-- sp_CLS_CATALOGOS_GetCatalogoConceptos_ (CLS_CONCEPTO.GetCatalogoConceptosToCalculo, GetCatalogoConceptosTabla):
-- the concept catalog; the flags the catalog does not hold come back empty, so the engine takes its defaults.
SELECT cve93 AS CLAVE_CONCEPTO, txt79 AS descripcion, cve94 AS concepto_pdc, NUM_DOC AS ordeninsert, NULL AS totaliza, NULL AS impresion,
  NULL AS reglamento, NULL AS maneja_saldo, NULL AS resta_saldo FROM dbENC49 ORDER BY NUM_DOC;
