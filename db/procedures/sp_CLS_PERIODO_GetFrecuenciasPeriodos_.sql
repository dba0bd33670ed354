-- sp_CLS_PERIODO_GetFrecuenciasPeriodos_ @CLAVE_EMPRESA, @TIPO_NOMINA (CLS_PERIODO.GetFrecuenciasPeriodos): the payroll type's periods (Periodo).
SELECT D.cve64 AS Periodo FROM dbENC46 E INNER JOIN dbDET46 D ON D.NUM_DOC = E.NUM_DOC
WHERE E.CLAVE_EMPRESA = @CLAVE_EMPRESA AND E.cve63 = @TIPO_NOMINA ORDER BY D.fha64, D.cve64;
