-- sp_rpt_GetPeriodosByTipoNominaEmpresa_ @TIPO_NOMINA, @CVEEMPRESA (CLS_PERIODO.GetPeriodosByTipoNominaEmpresa): the company's periods of the
-- payroll type, the latest first.
SELECT D.cve64 AS CLAVE_PERIODO, D.fha64 AS fecha_inicial, D.fha65 AS fecha_final, D.txt388 AS estado FROM dbENC46 E INNER JOIN dbDET46 D ON D.NUM_DOC = E.NUM_DOC
WHERE E.cve63 = @TIPO_NOMINA AND E.CLAVE_EMPRESA = @CVEEMPRESA ORDER BY D.cve64 DESC;
