-- sp_CLS_CALCULO_GetSalariosMinimos_ @fecha (MOD_TABLAS.SetSALARIOsMINIMOS): per branch, the minimum wage of its zone in force
-- at the date (minimo) and of each zone.
SELECT S.cve16 AS CLAVE_SUCURSAL, S.cve349 AS CLAVE_EMPRESA, R.cve14 AS ZONA,
  CASE R.cve14 WHEN 'A' THEN M.MINIMO_A WHEN 'B' THEN M.MINIMO_B ELSE M.MINIMO_C END AS minimo,
  M.MINIMO_A AS minimo_a, M.MINIMO_B AS minimo_b, M.MINIMO_C AS minimo_c
FROM dbENC7 S INNER JOIN dbENC128 R ON S.txt163 = R.cve13
  INNER JOIN (SELECT * FROM dbSALARIOSMINIMOS WHERE FECHA <= @fecha ORDER BY FECHA DESC LIMIT 1) M;
