-- sp_CLS_CALCULO_GetRegistrosPatronales_ (MOD_TABLAS.SetHISTORICoSUCURSALES): each worker's branch, employer registration and
-- its risk; minimo is the registration's minimum wage zone (A, B or C), which GetSalarioMinimo_ looks up in dbMINIMOS.
SELECT T.cve107 AS CLAVE_TRABAJADOR, T.cve340 AS CLAVE_EMPRESA, S.cve16 AS CLAVE_SUCURSAL, S.txt163 AS REGISTRO_PATRONAL, R.cve14 AS minimo,
  R.num156 AS RIESGO_TRABAJO
FROM dbENC77 T INNER JOIN dbENC7 S ON T.cve111 = S.cve16 AND T.cve340 = S.cve349
  INNER JOIN dbENC128 R ON S.txt163 = R.cve13
WHERE T.NUM_DOC > 0;
