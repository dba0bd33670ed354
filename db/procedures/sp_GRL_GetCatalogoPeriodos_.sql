-- sp_GRL_GetCatalogoPeriodos_ @CLAVE_TRABAJADOR (CLS_PRESTAMOS.GetCatalogoPeriodos, NC390012): the periods of the worker's company and payroll
-- type, that a loan's payment is applied in.
SELECT D.cve64 AS CLAVE_PERIODO, E.cve63 AS CLAVE_NOMINA, D.cve64 || ' ' || strftime('%d/%m/%Y', D.fha64) || ' - ' || strftime('%d/%m/%Y', D.fha65) AS descripcion
FROM dbENC77 T INNER JOIN dbENC73 N ON N.NUM_DOC = T.num75 INNER JOIN dbENC46 E ON E.CLAVE_EMPRESA = T.cve340 AND E.cve63 = N.cve116
  INNER JOIN dbDET46 D ON D.NUM_DOC = E.NUM_DOC
WHERE T.cve107 = @CLAVE_TRABAJADOR ORDER BY D.fha64;
