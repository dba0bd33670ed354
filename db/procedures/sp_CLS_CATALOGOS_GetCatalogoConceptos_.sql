-- sp_CLS_CATALOGOS_GetCatalogoConceptos_ (CLS_CONCEPTO.GetCatalogoConceptosToCalculo, GetCatalogoConceptosTabla):
-- the concept catalog; the flags the catalog does not hold come back empty, so the engine takes its defaults; the captions of its captures
-- and their caps (NC250010, NC260010).
SELECT cve93 AS CLAVE_CONCEPTO, txt79 AS descripcion, cve94 AS concepto_pdc, NUM_DOC AS ordeninsert, NULL AS totaliza, NULL AS impresion,
  NULL AS reglamento, NULL AS maneja_saldo, NULL AS resta_saldo, txt80 AS texto_cap1, txt81 AS texto_cap2, txt82 AS texto_cap3,
  COALESCE(C.TopeCap1, 0) AS TopeCap1, COALESCE(C.TopeCap2, 0) AS TopeCap2, COALESCE(C.TopeCap3, 0) AS TopeCap3 FROM dbENC49 LEFT JOIN dbCONCEPTOS_CONFIG C ON C.CLAVE_CONCEPTO = cve93 ORDER BY NUM_DOC;
