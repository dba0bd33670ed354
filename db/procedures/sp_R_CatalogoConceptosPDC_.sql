-- sp_R_CatalogoConceptosPDC_ @TIPO, @con2SN, @conIETU (NR200010.GetCatalogoConceptosPDC, code R20): the concepts the report may take, by the first
-- character of the screen's type: 2 the perceptions (P), 3 the deductions (D), 4 the other concepts (C), any other all of them.
SELECT cve93 AS CLAVE_CONCEPTO, txt79 AS descripcion, cve93 || ' - ' || txt79 AS clave_nombre, cve94 AS concepto_pdc FROM dbENC49
WHERE CASE @TIPO WHEN '2' THEN 'P' WHEN '3' THEN 'D' WHEN '4' THEN 'C' ELSE cve94 END = cve94 ORDER BY cve94 DESC, cve93;
