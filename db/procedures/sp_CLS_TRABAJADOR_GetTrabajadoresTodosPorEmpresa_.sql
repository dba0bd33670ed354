-- sp_CLS_TRABAJADOR_GetTrabajadoresTodosPorEmpresa_ @LOGIN, @CLAVE_EMPRESA (CLS_TRABAJADOR.GetTrabajadoresTodosPorEmpresa):
-- the company's workers, active or not, with their names apart, company and payroll type.
SELECT E.cve107 AS CLAVE_TRABAJADOR, E.txt91 || ' ' || E.txt92 || ' ' || E.txt93 AS nombre_completo, E.cve343 AS activo,
  E.txt91 AS paterno, E.txt92 AS materno, E.txt93 AS nombre, N.cve116 AS tipo_nomina, E.cve340 AS CLAVE_COMPANIA
FROM dbENC77 E LEFT JOIN dbENC73 N ON N.NUM_DOC = E.num75 WHERE E.cve340 = @CLAVE_EMPRESA ORDER BY E.cve107;
