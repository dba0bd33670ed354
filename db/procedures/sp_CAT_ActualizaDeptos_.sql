-- sp_CAT_ActualizaDeptos_ (CLS_GENERAL.ActualizaDepartamentos, NC610011): keeps the company's department, its account, cost center, division,
-- supervisor, concepts, factor and category, added when new; with @APLCAREL S, the department's workers who reported to the supervisor
-- before the edit (@JEFEANT) report to the new one.
INSERT INTO dbENC2 (NUM_DOC, cve3, CLAVE_EMPRESA) SELECT (SELECT IFNULL(MAX(NUM_DOC), 0) + 1 FROM dbENC2), @CLAVE_DEPTO, @CLAVE_COMPANIA
WHERE NOT EXISTS (SELECT 1 FROM dbENC2 WHERE CLAVE_EMPRESA = @CLAVE_COMPANIA AND cve3 = @CLAVE_DEPTO);
UPDATE dbENC2 SET txt2 = @DESCRIPCION, txt3 = @CUENTA, cve4 = @CCOSTO, cve_division = @CLAVE_DIVISION, clave_supervisor = @CVEJEFE, conceptos = @CVECONCEPTOS,
  FACTOR_SD = @FACTOR_SD, CVE_CATEGORIA = @CVE_CATEGORIA WHERE CLAVE_EMPRESA = @CLAVE_COMPANIA AND cve3 = @CLAVE_DEPTO;
UPDATE dbENC73 SET REL_CLAVE_SUPERVISOR = @CVEJEFE WHERE @APLCAREL = 'S' AND REL_CLAVE_SUPERVISOR = @JEFEANT
  AND NUM_DOC IN (SELECT num75 FROM dbENC77 WHERE cve340 = @CLAVE_COMPANIA AND cve109 = @CLAVE_DEPTO);
