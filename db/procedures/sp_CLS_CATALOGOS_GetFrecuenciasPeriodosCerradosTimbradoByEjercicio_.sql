-- sp_CLS_CATALOGOS_GetFrecuenciasPeriodosCerradosTimbradoByEjercicio_ @CLAVE_EMPRESA, @TIPO_NOMINA, @EJERCICIO
-- (CLS_CATALOGOS.GetFrecuenciasPeriodosCerradosTimbradoByEjercicio): the payroll type's closed periods of the year.
SELECT D.cve64 AS PERIODO FROM dbENC46 E INNER JOIN dbDET46 D ON D.NUM_DOC = E.NUM_DOC
WHERE E.CLAVE_EMPRESA = @CLAVE_EMPRESA AND E.cve63 = @TIPO_NOMINA AND D.EJERCICIO = @EJERCICIO AND D.txt388 = 'CERRADO' ORDER BY D.cve64;
