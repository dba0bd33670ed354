-- sp_FIN_GetSaldosByTrabajador_ @CVEEMP, @CVETRA (CLS_FINIQUITO.GetSaldosByTrabajador): the worker's loans still owed in the company,
-- with their concept, that the settlement may discount.
SELECT S.ID, S.CLAVE_CONCEPTO, C.txt79, S.IMPORTE, S.DESCUENTO, S.SALDO
FROM dbTRABPRESTAMO S LEFT JOIN dbENC49 C ON C.cve93 = S.CLAVE_CONCEPTO
WHERE S.CLAVE_EMPRESA = @CVEEMP AND S.CLAVE_TRABAJADOR = @CVETRA AND S.SALDO > 0 ORDER BY S.ID;
