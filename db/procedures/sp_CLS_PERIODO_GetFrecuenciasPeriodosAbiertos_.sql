-- sp_CLS_PERIODO_GetFrecuenciasPeriodosAbiertos_ @CLAVE_EMPRESA, @TIPO_NOMINA (CLS_PERIODO.GetFrecuenciasPeriodosAbiertos): the payroll type's
-- periods not closed, each with the type's current period.
SELECT D.cve64 AS CLAVE_PERIODO, E.txt61 AS PERIODO_ACTUAL FROM dbENC46 E INNER JOIN dbDET46 D ON D.NUM_DOC = E.NUM_DOC
WHERE E.CLAVE_EMPRESA = @CLAVE_EMPRESA AND E.cve63 = @TIPO_NOMINA AND COALESCE(D.txt388, '') <> 'CERRADO' ORDER BY D.cve64;
