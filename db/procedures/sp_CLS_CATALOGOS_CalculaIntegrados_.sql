-- sp_CLS_CATALOGOS_CalculaIntegrados_ @CLAVE, @FECHA, @USUARIO, @CLAVE_EMPRESA (CLS_CATALOGOS.CalculaIntegrados): the company's active workers of
-- the factor type whose integrated salary changes by the factor of their year of service on the date (the last year of the table past
-- it): daily salary x factor + variable. Kept for the user (dbINTEGRADOS_CALC) until sp_CLS_CATALOGOS_AfectaIntegrados_ applies them.
DELETE FROM dbINTEGRADOS_CALC WHERE USUARIO = @USUARIO AND CLAVE_EMPRESA = @CLAVE_EMPRESA;
INSERT INTO dbINTEGRADOS_CALC (USUARIO, CLAVE_EMPRESA, CLAVE_TRABAJADOR, FECHA, FACTOR, SDIARIO, SVARIABLE, SINTEGRADO_N)
SELECT @USUARIO, @CLAVE_EMPRESA, W.cve107, @FECHA, D.num7, W.num65, COALESCE(W.num66, 0), ROUND(W.num65 * D.num7 + COALESCE(W.num66, 0), 2)
FROM (SELECT E.*, CAST(strftime('%Y', @FECHA) AS INT) - CAST(strftime('%Y', E.fha90) AS INT) - (strftime('%m-%d', @FECHA) < strftime('%m-%d', E.fha90)) + 1 AS anio
      FROM dbENC77 E WHERE E.cve340 = @CLAVE_EMPRESA AND E.cve329 = @CLAVE AND E.cve343 = 'SI') W
  INNER JOIN dbENC4 F ON F.CLAVE_EMPRESA = @CLAVE_EMPRESA AND F.cve6 = @CLAVE
  INNER JOIN dbDET4 D ON D.NUM_DOC = F.NUM_DOC AND D.cve9 = MIN(W.anio, (SELECT MAX(X.cve9) FROM dbDET4 X WHERE X.NUM_DOC = F.NUM_DOC))
WHERE ROUND(W.num65 * D.num7 + COALESCE(W.num66, 0), 2) <> COALESCE(W.num67, 0);
SELECT C.CLAVE_TRABAJADOR AS clave_trabajador, E.txt91 || ' ' || E.txt92 || ' ' || E.txt93 AS nombre, E.fha90 AS ingreso,
  CAST(strftime('%Y', C.FECHA) AS INT) - CAST(strftime('%Y', E.fha90) AS INT) - (strftime('%m-%d', C.FECHA) < strftime('%m-%d', E.fha90)) AS antiguedad,
  C.FACTOR AS factor, C.SDIARIO AS sdiario, C.SVARIABLE AS svariable, E.num67 AS sintegrado, C.SINTEGRADO_N AS sintegrado_n
FROM dbINTEGRADOS_CALC C INNER JOIN dbENC77 E ON E.cve107 = C.CLAVE_TRABAJADOR AND E.cve340 = C.CLAVE_EMPRESA
WHERE C.USUARIO = @USUARIO AND C.CLAVE_EMPRESA = @CLAVE_EMPRESA ORDER BY C.CLAVE_TRABAJADOR;
