-- sp_CLS_TRABAJADOR_GetAcumuladosBimestrales_ @CLAVE_TRABAJADOR, @ANIO, @CLAVE_EMPRESA, @OPERACION (CLS_TRABAJADOR.GetAcumuladosBimestralesPorEmpresa):
-- the worker's totals of the year in the company, by concept and bimester (0 where none is kept).
SELECT B.CLAVE_CONCEPTO, C.txt79 AS descripcion, IFNULL(B.bimestre_1, 0) AS bimestre_1, IFNULL(B.bimestre_2, 0) AS bimestre_2,
  IFNULL(B.bimestre_3, 0) AS bimestre_3, IFNULL(B.bimestre_4, 0) AS bimestre_4, IFNULL(B.bimestre_5, 0) AS bimestre_5, IFNULL(B.bimestre_6, 0) AS bimestre_6
FROM dbTRABACUM_B B LEFT JOIN dbENC49 C ON C.cve93 = B.CLAVE_CONCEPTO
WHERE B.CLAVE_TRABAJADOR = @CLAVE_TRABAJADOR AND B.ANIO = @ANIO AND B.CLAVE_EMPRESA = @CLAVE_EMPRESA ORDER BY B.CLAVE_CONCEPTO;
