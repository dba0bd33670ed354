-- sp_CAP_UpdateTrabajadorPrestamo_ (CLS_PRESTAMOS.UpdateTrabajadorPrestamo, NC390011): the loan as captured.
UPDATE dbTRABPRESTAMO SET CLAVE_TRABAJADOR = @CLAVE_TRABAJADOR, CLAVE_CONCEPTO = @CLAVE_CONCEPTO, FECHA = @fecha, ESTADO = @estado, IMPORTE = @importe,
  TIPO_INTERES = @tipo_interes, INTERES = @interes, DESCUENTO = @descuento, SALDO = @saldo, NUMERO_CHEQUE = @numero_cheque, DESCRIPCION = @descripcion
WHERE ID = @ID_PRESTAMO;
