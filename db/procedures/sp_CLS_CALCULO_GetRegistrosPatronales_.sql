-- sp_CLS_CALCULO_GetRegistrosPatronales_ (MOD_TABLAS.SetHISTORICoSUCURSALES): each worker's branch, employer registration and
-- wage zone, with the minimum wage of that zone (minimo) and of each zone, as of today.
SELECT T.cve107 AS CLAVE_TRABAJADOR, T.cve340 AS CLAVE_EMPRESA, S.cve16 AS CLAVE_SUCURSAL, S.txt163 AS REGISTRO_PATRONAL, R.cve14 AS ZONA,
  R.num156 AS RIESGO_TRABAJO, CASE R.cve14 WHEN 'A' THEN M.MINIMO_A WHEN 'B' THEN M.MINIMO_B ELSE M.MINIMO_C END AS minimo,
  M.MINIMO_A AS minimo_a, M.MINIMO_B AS minimo_b, M.MINIMO_C AS minimo_c
FROM dbENC77 T INNER JOIN dbENC7 S ON T.cve111 = S.cve16 AND T.cve340 = S.cve349
  INNER JOIN dbENC128 R ON S.txt163 = R.cve13
  LEFT JOIN (SELECT * FROM dbSALARIOSMINIMOS WHERE FECHA <= GETDATE() ORDER BY FECHA DESC LIMIT 1) M
WHERE T.NUM_DOC > 0;
