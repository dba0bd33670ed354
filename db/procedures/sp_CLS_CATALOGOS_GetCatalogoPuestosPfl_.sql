-- sp_CLS_CATALOGOS_GetCatalogoPuestosPfl_ @LOGIN, @CLAVE_EMPRESA (CLS_CATALOGOS.GetCatalogoPuestosPfl): the company's positions by department,
-- with the base salary that a worker's daily salary may not exceed (dbPUESTOS_SUELDO, NC100010), the position's factor type and its openings
-- (num10) less the department's active workers in it.
SELECT P.cve10 AS CLAVE_PUESTO, P.CLAVE_DEPTO AS clave_depto, P.txt6 AS nombre_puesto, P.cve10 || ' ' || P.txt6 AS clave_nombre, COALESCE(S.SUELDO_BASE, 0) AS sueldo_base,
  P.txt342 AS CLAVE_FACTOR, COALESCE(P.num10, 0) - (SELECT COUNT(*) FROM dbENC77 T WHERE T.cve340 = P.CLAVE_EMPRESA AND T.cve109 = P.CLAVE_DEPTO AND T.cve110 = P.cve10
  AND T.cve343 = 'SI') AS plazas_disponibles
FROM dbENC5 P LEFT JOIN dbPUESTOS_SUELDO S ON S.CLAVE_EMPRESA = P.CLAVE_EMPRESA AND S.CLAVE_PUESTO = P.cve10 WHERE P.CLAVE_EMPRESA = @CLAVE_EMPRESA ORDER BY P.cve10;
