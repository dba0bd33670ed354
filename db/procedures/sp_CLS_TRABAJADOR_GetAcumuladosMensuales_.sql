-- sp_CLS_TRABAJADOR_GetAcumuladosMensuales_ @CLAVE_TRABAJADOR, @ANIO, @CLAVE_EMPRESA, @OPERACION (CLS_TRABAJADOR.GetAcumuladosMensualesPorEmpresa):
-- the worker's totals of the year in the company, by concept and month (0 where none is kept); existe_dif is SI when some concept's months
-- do not add up to its yearly total.
SELECT M.CLAVE_CONCEPTO, C.txt79 AS descripcion, IFNULL(M.enero, 0) AS enero, IFNULL(M.febrero, 0) AS febrero, IFNULL(M.marzo, 0) AS marzo,
  IFNULL(M.abril, 0) AS abril, IFNULL(M.mayo, 0) AS mayo, IFNULL(M.junio, 0) AS junio, IFNULL(M.julio, 0) AS julio, IFNULL(M.agosto, 0) AS agosto,
  IFNULL(M.septiembre, 0) AS septiembre, IFNULL(M.octubre, 0) AS octubre, IFNULL(M.noviembre, 0) AS noviembre, IFNULL(M.diciembre, 0) AS diciembre,
  CASE WHEN EXISTS (SELECT 1 FROM dbTRABACUM_M X LEFT JOIN dbTRABACUM_A Y ON Y.CLAVE_TRABAJADOR = X.CLAVE_TRABAJADOR AND Y.CLAVE_CONCEPTO = X.CLAVE_CONCEPTO
      AND Y.CLAVE_EMPRESA = X.CLAVE_EMPRESA AND Y.ANIO = X.ANIO
    WHERE X.CLAVE_TRABAJADOR = @CLAVE_TRABAJADOR AND X.ANIO = @ANIO AND X.CLAVE_EMPRESA = @CLAVE_EMPRESA
      AND IFNULL(X.enero, 0) + IFNULL(X.febrero, 0) + IFNULL(X.marzo, 0) + IFNULL(X.abril, 0) + IFNULL(X.mayo, 0) + IFNULL(X.junio, 0)
        + IFNULL(X.julio, 0) + IFNULL(X.agosto, 0) + IFNULL(X.septiembre, 0) + IFNULL(X.octubre, 0) + IFNULL(X.noviembre, 0)
        + IFNULL(X.diciembre, 0) <> IFNULL(Y.ANUAL, 0)) THEN 'SI' ELSE 'NO' END AS existe_dif
FROM dbTRABACUM_M M LEFT JOIN dbENC49 C ON C.cve93 = M.CLAVE_CONCEPTO
WHERE M.CLAVE_TRABAJADOR = @CLAVE_TRABAJADOR AND M.ANIO = @ANIO AND M.CLAVE_EMPRESA = @CLAVE_EMPRESA ORDER BY M.CLAVE_CONCEPTO;
