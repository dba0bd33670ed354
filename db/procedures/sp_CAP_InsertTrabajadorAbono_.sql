-- sp_CAP_InsertTrabajadorAbono_ @ID_PRESTAMO, @fecha, @CLAVE_PERIODO, @tipo_nomina, @abono, @descripcion, @tipo_movimiento
-- (CLS_PRESTAMOS.InsertTrabajadorAbono): a payment of the loan, which lessens its balance.
INSERT INTO dbTRABPRESTAMO_ABONO (ID_PRESTAMO, CLAVE_PERIODO, ABONO, FECHA, TIPO_NOMINA, DESCRIPCION, TIPO_MOVIMIENTO)
VALUES (@ID_PRESTAMO, @CLAVE_PERIODO, @abono, @fecha, @tipo_nomina, @descripcion, @tipo_movimiento);
UPDATE dbTRABPRESTAMO SET SALDO = SALDO - @abono, ESTADO = CASE WHEN SALDO - @abono <= 0 THEN 'SALDADO' ELSE ESTADO END WHERE ID = @ID_PRESTAMO;
