-- sp_FIN_GetTrabajadoresFiniGral_ @CLAVE_EMPRESA, @CLAVE_NOMINA (CLS_FINIQUITO.GetTrabajadoresFiniGral): the company's active workers
-- of the payroll type, with what a settlement records of them.
SELECT E.cve107 AS clave_trabajador, TRIM(E.txt91 || ' ' || E.txt92 || ' ' || E.txt93) AS nombre, N.txt123 AS rfc, E.cve111 AS clave_sucursal,
  NULL AS clave_centro, E.cve109 AS clave_depto, E.cve110 AS clave_puesto, E.cve329 AS tipo_factor, E.num316 AS factor_integracion,
  E.num65 AS sueldo_diario, E.num67 AS sueldo_integrado, E.fha90 AS fecha_ingreso
FROM dbENC77 E JOIN dbENC73 N ON N.NUM_DOC = E.num75 WHERE E.cve340 = @CLAVE_EMPRESA AND N.cve116 = @CLAVE_NOMINA AND E.cve343 = 'SI' ORDER BY E.cve107;
