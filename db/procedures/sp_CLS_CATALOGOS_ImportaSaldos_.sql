-- sp_CLS_CATALOGOS_ImportaSaldos_ @Operacion, @CveTrab, @CveEmpresa, @CveConcepto, @fecha_inicio, @Estado, @importe, @intereses, @descuento, @saldo,
-- @Descripcion, @cheque, @periodo, @abono (what was paid) (CLS_CATALOGOS.ImportaSaldos, NR700010): Operacion 'I' empties the loans and their payments for a
-- first load; 'C' keeps the worker's loan of the concept and date with its balance, and what was paid of it as one payment.
DELETE FROM dbTRABPRESTAMO_ABONO WHERE @Operacion = 'I' OR (@Operacion = 'C' AND ID_PRESTAMO IN (SELECT ID FROM dbTRABPRESTAMO WHERE CLAVE_TRABAJADOR = @CveTrab
  AND CLAVE_EMPRESA = @CveEmpresa AND CLAVE_CONCEPTO = @CveConcepto AND FECHA IS CONVERT(DATETIME, NULLIF(@fecha_inicio, ''), 103)));
DELETE FROM dbTRABPRESTAMO WHERE @Operacion = 'I' OR (@Operacion = 'C' AND CLAVE_TRABAJADOR = @CveTrab AND CLAVE_EMPRESA = @CveEmpresa
  AND CLAVE_CONCEPTO = @CveConcepto AND FECHA IS CONVERT(DATETIME, NULLIF(@fecha_inicio, ''), 103));
INSERT INTO dbTRABPRESTAMO (CLAVE_TRABAJADOR, CLAVE_EMPRESA, CLAVE_CONCEPTO, FECHA, ESTADO, IMPORTE, INTERES, DESCUENTO, SALDO, DESCRIPCION, NUMERO_CHEQUE)
SELECT @CveTrab, @CveEmpresa, @CveConcepto, CONVERT(DATETIME, NULLIF(@fecha_inicio, ''), 103), COALESCE(NULLIF(@Estado, ''), 'ACTIVO'), @importe, @intereses, @descuento,
  @saldo, @Descripcion, @cheque WHERE @Operacion = 'C';
INSERT INTO dbTRABPRESTAMO_ABONO (ID_PRESTAMO, CLAVE_PERIODO, ABONO) SELECT last_insert_rowid(), @periodo, @abono
WHERE @Operacion = 'C' AND IFNULL(NULLIF(@abono, ''), 0) <> 0;
