-- sp_CLS_CONCEPTO_GetCatalogoConceptosPrestamos_ @CLAVE_TRABAJADOR (CLS_CONCEPTO.GetCatalogoConceptosPrestamosTabla, …ByTrabajador): the
-- concepts that keep a balance (their capture's saldos SI, or a loan taken on them), resta_saldo when payments lessen it; the same for any worker.
SELECT E.cve93 AS CLAVE_CONCEPTO, E.txt79 AS descripcion, CASE WHEN COALESCE(C.resta, 'SI') = 'SI' THEN 1 ELSE 0 END AS resta_saldo
FROM dbENC49 E LEFT JOIN dbCONCEPTOS_CONFIG C ON C.CLAVE_CONCEPTO = E.cve93
WHERE C.saldos = 'SI' OR E.cve93 IN (SELECT CLAVE_CONCEPTO FROM dbTRABPRESTAMO) ORDER BY E.cve93;
