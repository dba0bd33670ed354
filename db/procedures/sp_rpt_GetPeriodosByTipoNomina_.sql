-- sp_rpt_GetPeriodosByTipoNomina_ @TIPO_NOMINA (CLS_PERIODO.GetPeriodosByTipoNomina, CLS_CATALOGOS.GetPeriodosByTipoNomina): the payroll
-- type's periods, the latest first.
SELECT DISTINCT D.cve64 AS CLAVE_PERIODO, D.fha64 AS fecha_inicial, D.fha65 AS fecha_final, D.txt388 AS estado FROM dbENC46 E INNER JOIN dbDET46 D ON D.NUM_DOC = E.NUM_DOC
WHERE E.cve63 = @TIPO_NOMINA ORDER BY D.cve64 DESC;
