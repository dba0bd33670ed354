-- sp_CLS_CATALOGOS_ImportaFiniquitos_ @Operacion, @CveTrab, @CveEmpresa, @Fecha_Baja, the settlement's data (@Modo, branch, cost center, department,
-- position, factor, salaries, dates, kind, cause, @cheque) and a concept line (@CveConcepto, @Cap1 … @Cap3, @Total, @Exento) (CLS_CATALOGOS.ImportaFiniquitos,
-- NR700010): Operacion 'I' empties the settlements for a first load; 'C' keeps the worker's settlement of that termination date, closed as the history it is,
-- and its concept line.
DELETE FROM dbFINIQUITOSDET WHERE @Operacion = 'I' OR (@Operacion = 'C' AND CLAVE_CONCEPTO = @CveConcepto AND ID_FINIQUITO = (SELECT MAX(ID) FROM dbFINIQUITOS
  WHERE CLAVE_TRABAJADOR = @CveTrab AND CLAVE_COMPANIA = @CveEmpresa AND FECHA_BAJA = CONVERT(DATETIME, NULLIF(@Fecha_Baja, ''), 103)));
DELETE FROM dbFINIQUITOS WHERE @Operacion = 'I';
INSERT INTO dbFINIQUITOS (CLAVE_TRABAJADOR, CLAVE_COMPANIA, FECHA_BAJA) SELECT @CveTrab, @CveEmpresa, CONVERT(DATETIME, NULLIF(@Fecha_Baja, ''), 103)
WHERE @Operacion = 'C' AND NOT EXISTS (SELECT 1 FROM dbFINIQUITOS WHERE CLAVE_TRABAJADOR = @CveTrab AND CLAVE_COMPANIA = @CveEmpresa
  AND FECHA_BAJA = CONVERT(DATETIME, NULLIF(@Fecha_Baja, ''), 103));
UPDATE dbFINIQUITOS SET NOMBRE = (SELECT txt93 || ' ' || txt91 || ' ' || txt92 FROM dbENC77 WHERE cve107 = @CveTrab AND cve340 = @CveEmpresa),
  RFC = (SELECT N.txt123 FROM dbENC77 W INNER JOIN dbENC73 N ON N.NUM_DOC = W.num75 WHERE W.cve107 = @CveTrab AND W.cve340 = @CveEmpresa), MODO = @Modo,
  CLAVE_SUCURSAL = @CveSucursal, CLAVE_CENTRO = @CveCentroCosto, CLAVE_DEPTO = @CveDepartamento, CLAVE_PUESTO = @CvePuesto, TIPO_FACTOR = @TipoFactor,
  FACTOR_INTEGRACION = @Factor, SALARIO_DIARIO = @s_diario, SALARIO_INTEGRADO = @s_integrado, FECHA_INGRESO = CONVERT(DATETIME, NULLIF(@Fecha_Ingreso, ''), 103),
  FECHA_APLICACION = CONVERT(DATETIME, NULLIF(@Fecha_Aplicacion, ''), 103), FECHA_PAGO = CONVERT(DATETIME, NULLIF(@fecha_pago, ''), 103), CLAVE_FINIQUITO = @Clave_Finiquito,
  CLAVE_CAUSA = @Clave_Causa, CHEQUE = @cheque, CALCULADO = 'SI', CERRADO = 'SI'
WHERE @Operacion = 'C' AND CLAVE_TRABAJADOR = @CveTrab AND CLAVE_COMPANIA = @CveEmpresa AND FECHA_BAJA = CONVERT(DATETIME, NULLIF(@Fecha_Baja, ''), 103);
INSERT INTO dbFINIQUITOSDET (ID_FINIQUITO, CLAVE_CONCEPTO, CAP1, CAP2, CAP3, TOTAL, EXENTO, GRAVADO)
SELECT MAX(ID), @CveConcepto, @Cap1, @Cap2, @Cap3, @Total, @Exento, @Total - @Exento FROM dbFINIQUITOS
WHERE @Operacion = 'C' AND CLAVE_TRABAJADOR = @CveTrab AND CLAVE_COMPANIA = @CveEmpresa AND FECHA_BAJA = CONVERT(DATETIME, NULLIF(@Fecha_Baja, ''), 103) HAVING COUNT(*) > 0;
