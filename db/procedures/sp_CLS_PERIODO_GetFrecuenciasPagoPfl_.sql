-- sp_CLS_PERIODO_GetFrecuenciasPagoPfl_ @CLAVE_EMPRESA, @LOGIN (CLS_PERIODO.GetFrecuenciasPagoPfl): the company's payroll types, their
-- category, ISR table and current period with its kind, dates and cuts.
SELECT E.cve63 AS Frecuencia, E.CATEGORIA AS Categoria, E.txt60 AS Descripcion, COALESCE('ISPT 113-' || NULLIF(E.TABLA_ISPT, '99'), 'ISPT 113 MENSUAL') AS des_tabla,
  E.txt61 AS PeriodoActual, C.TIPO_PERIODO AS TIPO, C.FI_PERIODONOMINA AS PeriodoInicio, C.FF_PERIODONOMINA AS PeriodoFinal, C.CORTE_INICIAL AS CorteInicio,
  C.CORTE_FINAL AS CorteFinal
FROM dbENC46 E LEFT JOIN vwCALENDARIOS C ON C.CLAVE_EMPRESA = E.CLAVE_EMPRESA AND C.CVE_TIPONOMINA = E.cve63 AND C.NAPP = E.txt61
WHERE E.CLAVE_EMPRESA = @CLAVE_EMPRESA ORDER BY E.cve63;
