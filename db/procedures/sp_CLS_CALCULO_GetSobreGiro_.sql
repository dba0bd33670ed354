-- sp_CLS_CALCULO_GetSobreGiro_ @CLAVE_TRABAJADOR, @SECUENCIA, @CLAVE_PERIODO (CLS_CONCEPTO.GetSobreGiro): the overdraft the worker
-- brings into the period, the negative net pay of his latest earlier period as a positive amount; 0 without one.
SELECT COALESCE((SELECT CASE WHEN IMPORTE < 0 THEN -IMPORTE ELSE 0 END FROM dbSOBREGIROS
  WHERE CLAVE_TRABAJADOR = TRIM(@CLAVE_TRABAJADOR) AND CLAVE_PERIODO < TRIM(@CLAVE_PERIODO) ORDER BY CLAVE_PERIODO DESC LIMIT 1), 0);
