-- sp_CLS_CATALOGOS_GetCatalogoConceptosCalc_ @CLAVE_TRABAJADOR (CLS_CONCEPTO.GetCatalogoConceptosToCalculo2): the concept
-- catalog as the calculation reads it, every concept in force for every run type; a concept with a loan of the worker
-- carries the loan's id; its tax rule (reglamento: 80, 86, 79) is the one its capture keeps (dbCONCEPTOS_CONFIG, NC510011).
SELECT C.cve93 AS CLAVE_CONCEPTO, C.txt79 AS descripcion, L.ID AS id_prestamo, C.cve94 AS concepto_pdc, C.NUM_DOC AS ordeninsert,
  1 AS totaliza, 1 AS impresion, COALESCE(K.reglamento, 0) AS reglamento, CASE WHEN L.ID IS NULL THEN 0 ELSE 1 END AS maneja_saldo, 1 AS resta_saldo,
  3 AS Aplica_Finiquito, 0 AS Is_Finiquito, 1 AS Is_Vigente, 1 AS APLICA_NOMINA, 1 AS APLICA_PTU, 1 AS APLICA_AGUINALDO,
  1 AS APLICA_FONDOAHORRO, 1 AS APLICA_ESPECIAL, '' AS CLASE, 'NO' AS PS_FISCAL, 'SI' AS APLICA_UMA, '' AS REF_NEG, 0 AS EXENTO_UMA,
  1 AS APLICA_CONTINGENCIA, 1 AS APLICA_ESPECIAL2
FROM dbENC49 C LEFT JOIN dbTRABPRESTAMO L ON L.CLAVE_CONCEPTO = C.cve93 AND L.CLAVE_TRABAJADOR = @CLAVE_TRABAJADOR
  LEFT JOIN dbCONCEPTOS_CONFIG K ON K.CLAVE_CONCEPTO = C.cve93
ORDER BY C.NUM_DOC;
