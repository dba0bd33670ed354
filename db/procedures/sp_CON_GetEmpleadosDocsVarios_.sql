-- sp_CON_GetEmpleadosDocsVarios_ @CVEEMPRESA, @FILTROSUC, @FILTRODEPTO, @FILTROPERSONAL, @TIPOCON (CLS_GENERAL.GetEmpleadosDocsVarios, NC550010):
-- the company's workers of the branches and departments the screen lists ("(T.cve111 in ('01','02'))"), active or not as its
-- condition names ("AND (T.cve343 = 'SI')", none for both), whose contract in force is EVENTUAL (DETERMINADO), PERMANENTE (PLANTA) or any (TODOS).
SELECT T.cve107 AS CLAVE_TRABAJADOR, T.txt91 || ' ' || T.txt92 || ' ' || T.txt93 AS nombre_completo FROM dbENC77 T
WHERE T.cve340 = @CVEEMPRESA AND instr(@FILTROSUC, '''' || T.cve111 || '''') > 0 AND instr(@FILTRODEPTO, '''' || T.cve109 || '''') > 0
  AND (IFNULL(@FILTROPERSONAL, '') = '' OR instr(@FILTROPERSONAL, '''' || T.cve343 || '''') > 0)
  AND (IFNULL(@TIPOCON, 'TODOS') = 'TODOS' OR EXISTS (SELECT 1 FROM dbTRAHISCO H WHERE H.CLAVE_TRABAJADOR = T.cve107 AND H.estatus = 1
    AND H.tipo_contrato = CASE @TIPOCON WHEN 'PERMANENTE' THEN 'PLANTA' ELSE 'DETERMINADO' END))
ORDER BY T.cve107;
