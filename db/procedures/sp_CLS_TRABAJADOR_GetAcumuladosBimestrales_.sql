-- sp_CLS_TRABAJADOR_GetAcumuladosBimestrales_ @CLAVE_TRABAJADOR, @ANIO, @CLAVE_EMPRESA, @OPERACION (CLS_TRABAJADOR.GetAcumuladosBimestralesPorEmpresa):
-- the worker's totals of the year in the company, by concept and bimester.
SELECT B.CLAVE_CONCEPTO, C.txt79 AS descripcion, B.bimestre_1, B.bimestre_2, B.bimestre_3, B.bimestre_4, B.bimestre_5, B.bimestre_6
FROM dbTRABACUM_B B LEFT JOIN dbENC49 C ON C.cve93 = B.CLAVE_CONCEPTO
WHERE B.CLAVE_TRABAJADOR = @CLAVE_TRABAJADOR AND B.ANIO = @ANIO AND B.CLAVE_EMPRESA = @CLAVE_EMPRESA ORDER BY B.CLAVE_CONCEPTO;
