-- sp_CLS_TRABAJADOR_GetPeriodosCerrados_ @CLAVE_TRABAJADOR (CLS_TRABAJADOR.GetFechasBloqueoCalendario): the closed periods of the worker's
-- payroll type in the worker's company.
SELECT D.cve64 AS CLAVE_PERIODO, D.fha64 AS fecha_inicial, D.fha65 AS fecha_final FROM dbENC77 W INNER JOIN dbENC73 N ON N.NUM_DOC = W.num75
INNER JOIN dbENC46 E ON E.cve63 = N.cve116 AND E.CLAVE_EMPRESA = W.cve340 INNER JOIN dbDET46 D ON D.NUM_DOC = E.NUM_DOC
WHERE W.cve107 = @CLAVE_TRABAJADOR AND D.txt388 = 'CERRADO' ORDER BY D.fha64;
