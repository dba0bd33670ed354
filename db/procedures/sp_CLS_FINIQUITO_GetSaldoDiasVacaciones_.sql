-- sp_CLS_FINIQUITO_GetSaldoDiasVacaciones_ @CLAVE_TRABAJADOR (CLS_TRABAJADORc.GetSaldoDiasVacaciones): the vacation days the worker
-- has left, of all his years of service.
SELECT SUM(SALDO) AS SALDO_DIAS FROM dbVACACIONES_SALDOS WHERE CLAVE_TRABAJADOR = @CLAVE_TRABAJADOR;
