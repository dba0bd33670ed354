-- sp_CLS_PERIODO_GetFrecuenciasPeriodosCerradosTimbradoByEjercicioRef_ @CLAVE_EMPRESA, @TIPO_NOMINA, @EJERCICIO
-- (CLS_PERIODO.GetFrecuenciasPeriodosCerradosTimbradoByEjercicioRef): the closed periods of the year a period may refer to, after none ('').
SELECT '' AS PERIODO
UNION ALL SELECT D.cve64 FROM dbENC46 E INNER JOIN dbDET46 D ON D.NUM_DOC = E.NUM_DOC
WHERE E.CLAVE_EMPRESA = @CLAVE_EMPRESA AND E.cve63 = @TIPO_NOMINA AND D.EJERCICIO = @EJERCICIO AND D.txt388 = 'CERRADO';
