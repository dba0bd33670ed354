-- sp_CLS_TRABAJADOR_GetTiposIntegracionByHistorialPuesto_ @CLAVE_TRABAJADOR, @ANTIGUEDAD (CLS_TRABAJADOR.GetTrabajadorTiposIntegracionByHistorialPuesto):
-- the years of service of the worker's integration factor type, up to the one after the years given, with the vacation days each grants.
SELECT D.cve9 AS antiguedad, D.num3 AS dias_vacaciones, F.cve6 AS CLAVE_FACTOR FROM dbENC77 E JOIN dbENC4 F ON F.cve6 = E.cve329 JOIN dbDET4 D ON D.NUM_DOC = F.NUM_DOC
WHERE E.cve107 = @CLAVE_TRABAJADOR AND D.cve9 <= @ANTIGUEDAD + 1 ORDER BY D.cve9;
