-- sp_CLS_TRABAJADOR_GetTrabajadoresActivosPorEmpresaVacaciones_ @LOGIN, @CLAVE_EMPRESA, @CLAVE_TRABAJADOR, @TIPO_NOMINA
-- (CLS_TRABAJADOR.GetTrabajadoresActivosPorEmpresaVacaciones, …ByNomina): the company's active worker with the key, of the payroll type
-- (any when NULL).
SELECT E.cve107 AS CLAVE_TRABAJADOR, E.txt91 || ' ' || E.txt92 || ' ' || E.txt93 AS nombre_completo, N.cve116 AS tipo_nomina, E.cve343 AS vigente
FROM dbENC77 E LEFT JOIN dbENC73 N ON N.NUM_DOC = E.num75
WHERE E.cve340 = @CLAVE_EMPRESA AND E.cve343 = 'SI' AND E.cve107 = @CLAVE_TRABAJADOR AND (@TIPO_NOMINA IS NULL OR N.cve116 = @TIPO_NOMINA);
