-- sp_CLS_CATALOGOS_GetConceptosAjustes_ @TIPO (CLS_CATALOGOS.GetConceptosAjustes, NC510011): the adjustment concepts (class AJUSTE) of the type
-- that a deduction may name as its negative reference (CVE_CON, CVE_DES), after the blank key of a deduction that names none.
SELECT '' AS CVE_CON, 'NINGUNO' AS CVE_DES
UNION ALL SELECT E.cve93, E.cve93 || ' ' || E.txt79 FROM dbENC49 E INNER JOIN dbCONCEPTOS_CONFIG C ON C.CLAVE_CONCEPTO = E.cve93
WHERE E.cve94 = @TIPO AND C.CLASE = 'AJUSTE';
