-- sp_GRL_GetTrabajadorPuestoAntiguedad_ @CLAVE_TRABAJADOR (CLS_TRABAJADORc.LoadAntiguedadTrabajador): the worker's whole years
-- of service today and, from the seniority table of the position's factor type, the bonus days, vacation days and
-- vacation premium % of the highest year reached.
SELECT T.cve107 AS CLAVE_TRABAJADOR, S.cve9 AS ANTIGUEDAD, S.num2 AS D_AGUINALDO, S.num3 AS D_VACACIONES, S.num4 AS D_PORVAC
FROM dbENC77 T INNER JOIN dbENC5 P ON P.cve10 = T.cve110 AND P.CLAVE_EMPRESA = T.cve340 INNER JOIN dbENC4 F ON F.cve6 = P.txt342 AND F.CLAVE_EMPRESA = T.cve340
  INNER JOIN dbDET4 S ON S.NUM_DOC = F.NUM_DOC
WHERE T.cve107 = @CLAVE_TRABAJADOR
  AND S.cve9 = (SELECT MAX(X.cve9) FROM dbDET4 X WHERE X.NUM_DOC = F.NUM_DOC AND X.cve9 <= MAX(1, CAST((julianday('now') - julianday(T.fha90)) / 365.25 AS INT)));
