-- sp_CLS_PERIODO_GetFrecuenciasPeriodosInvert_ @CLAVE_EMPRESA, @TIPO_NOMINA, @EJERCICIO (CLS_PERIODO.GetFrecuenciasPeriodosInvert):
-- the year's INVERT periods of the payroll type (flags IN) a period may refer to, after none ('').
SELECT '' AS PERIODO
UNION ALL SELECT NAPP FROM vwCALENDARIOS WHERE CLAVE_EMPRESA = @CLAVE_EMPRESA AND CVE_TIPONOMINA = @TIPO_NOMINA AND EJERCICIO = @EJERCICIO AND TIPO_PERIODO = 'INVERT';
