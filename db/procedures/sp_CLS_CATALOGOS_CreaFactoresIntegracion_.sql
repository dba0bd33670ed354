-- sp_CLS_CATALOGOS_CreaFactoresIntegracion_ @CLAVE_EMPRESA, @CLAVE, @USUARIO, @INTEGRA (CLS_CATALOGOS.CreaFactoresIntegracion): gives the
-- factor type with no table its years of service 1 to 40 with the legal benefits (15 days of bonus, 25 % vacation premium, 12 vacation
-- days the first year, 2 more each year to the fifth, then 2 more each five years) and their factor, as NC530013 works it out; then the table.
WITH RECURSIVE A(anio) AS (SELECT 1 UNION ALL SELECT anio + 1 FROM A WHERE anio < 40),
  V(anio, vacaciones) AS (SELECT anio, CASE WHEN anio <= 5 THEN 10 + 2 * anio ELSE 20 + 2 * ((anio - 1) / 5) END FROM A)
INSERT INTO dbDET4 (NUM_DOC, cve9, num2, num3, num4, num7, P_EXTRA, P_EXTRADIAS, VARIABLE, IMPORTE_ANUAL)
SELECT F.NUM_DOC, V.anio, 15, V.vacaciones, 25, ROUND(CASE WHEN @INTEGRA = 'SI' THEN (V.vacaciones * 0.25 + 15) / 365.0 + 1 ELSE 1 END, 4), 0, 0, 0, 0
FROM V, dbENC4 F WHERE F.CLAVE_EMPRESA = @CLAVE_EMPRESA AND F.cve6 = @CLAVE AND NOT EXISTS (SELECT 1 FROM dbDET4 D WHERE D.NUM_DOC = F.NUM_DOC);
SELECT D.cve9 AS anio, D.num2 AS aguinaldo, D.num3 AS vacaciones, D.num4 AS prima, D.P_EXTRA AS p_extra, D.P_EXTRADIAS AS p_extradias, D.num7 AS factor
FROM dbENC4 F INNER JOIN dbDET4 D ON D.NUM_DOC = F.NUM_DOC WHERE F.CLAVE_EMPRESA = @CLAVE_EMPRESA AND F.cve6 = @CLAVE ORDER BY D.cve9;
