-- sp_CAP_InsertTrabajadorPrestamo_ @CLAVE_TRABAJADOR, @CLAVE_CONCEPTO, @fecha, @estado, @importe, @tipo_interes, @interes, @descuento, @saldo,
-- @numero_cheque, @descripcion, @CVEEMPRESA (CLS_PRESTAMOS.InsertTrabajadorPrestamo): a loan of the worker in the company.
INSERT INTO dbTRABPRESTAMO (CLAVE_TRABAJADOR, CLAVE_CONCEPTO, CLAVE_EMPRESA, IMPORTE, DESCUENTO, SALDO, INTERES, FECHA, ESTADO, TIPO_INTERES, NUMERO_CHEQUE, DESCRIPCION)
VALUES (@CLAVE_TRABAJADOR, @CLAVE_CONCEPTO, @CVEEMPRESA, @importe, @descuento, @saldo, @interes, @fecha, @estado, @tipo_interes, @numero_cheque, @descripcion);
