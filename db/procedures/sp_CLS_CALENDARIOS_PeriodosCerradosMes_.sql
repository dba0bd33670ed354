-- sp_CLS_CALENDARIOS_PeriodosCerradosMes_ @CLAVE_EMPRESA, @TIPO_NOMINA, @PERIODO, @EJERCICIO (CLS_CALENDARIOS.PeriodosCerradosMes):
-- CERRADOS, the closed periods of the payroll type in the year that end in the month the period ends in.
SELECT COUNT(*) AS CERRADOS FROM dbDET46 D INNER JOIN dbENC46 E ON E.NUM_DOC = D.NUM_DOC
WHERE E.CLAVE_EMPRESA = @CLAVE_EMPRESA AND E.cve63 = @TIPO_NOMINA AND D.EJERCICIO = @EJERCICIO AND D.txt388 = 'CERRADO'
  AND strftime('%m', D.fha65) = (SELECT strftime('%m', P.fha65) FROM dbDET46 P WHERE P.NUM_DOC = E.NUM_DOC AND P.cve64 = @PERIODO);
