-- sp_CLS_TRABAJADOR_GetTrabajadoresCalculoNominaPorEmpresa_ @LOGIN, @CLAVE_EMPRESA, @TIPO_NOMINA (CLS_TRABAJADOR.GetTrabajadoresCalculoNominaPorEmpresa):
-- the workers of the company's payroll type with payroll in its current period.
SELECT DISTINCT E.cve107 AS CLAVE_TRABAJADOR, E.txt91 || ' ' || E.txt92 || ' ' || E.txt93 AS nombre_completo
FROM dbENC77 E INNER JOIN dbENC73 P ON E.num75 = P.NUM_DOC INNER JOIN dbENC46 T ON T.CLAVE_EMPRESA = E.cve340 AND T.cve63 = P.cve116
  INNER JOIN dbTRABNOMI_ACT N ON N.CLAVE_TRABAJADOR = E.cve107 AND N.CLAVE_EMPRESA = E.cve340 AND N.CLAVE_PERIODO = T.txt61
WHERE E.cve340 = @CLAVE_EMPRESA AND P.cve116 = @TIPO_NOMINA ORDER BY E.cve107;
