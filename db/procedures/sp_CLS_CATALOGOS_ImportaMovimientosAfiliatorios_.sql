-- sp_CLS_CATALOGOS_ImportaMovimientosAfiliatorios_ @Operacion, @CveTrab, @CveEmpresa, @alta_reingreso (the movement's date), @fecha_ant (its IMSS date),
-- @movimiento, @tipo_baja, @clasi_baja, @s_diario, @s_variable, @s_integrado, @gen_idse, @AfectaMovs (CLS_CATALOGOS.ImportaMovimientosAfiliatorios,
-- NR700010): Operacion 'I' empties the affiliation movements and terminations for a first load; 'C' keeps the worker's movement of that date and kind,
-- a termination (B) with its reason, and with AfectaMovs SI the movement's salaries become the worker's.
DELETE FROM dbBAJAS WHERE @Operacion = 'I' OR (@Operacion = 'C' AND @movimiento = 'B' AND CLAVE_TRABAJADOR = @CveTrab AND CLAVE_EMPRESA = @CveEmpresa
  AND FECHA_BAJA = CONVERT(DATETIME, NULLIF(@alta_reingreso, ''), 103));
DELETE FROM dbMOVIMIENTOS WHERE @Operacion = 'I' OR (@Operacion = 'C' AND CLAVE_TRABAJADOR = @CveTrab AND CLAVE_EMPRESA = @CveEmpresa AND MOV_TIPO = @movimiento
  AND FECHA = CONVERT(DATETIME, NULLIF(@alta_reingreso, ''), 103));
INSERT INTO dbMOVIMIENTOS (CLAVE_TRABAJADOR, CLAVE_EMPRESA, FECHA, FECHA_IMSS, MOV_TIPO, SALARIO_DIARIO, SALARIO_VARIABLE, SALARIO_INTEGRADO, GEN_IDSE)
SELECT @CveTrab, @CveEmpresa, CONVERT(DATETIME, NULLIF(@alta_reingreso, ''), 103), CONVERT(DATETIME, NULLIF(@fecha_ant, ''), 103), @movimiento, NULLIF(@s_diario, ''),
  NULLIF(@s_variable, ''), NULLIF(@s_integrado, ''), @gen_idse WHERE @Operacion = 'C';
INSERT INTO dbBAJAS (CLAVE_TRABAJADOR, CLAVE_EMPRESA, FECHA_BAJA, FECHA_IMSS, MOTIVO, CLASIFICACION)
SELECT @CveTrab, @CveEmpresa, CONVERT(DATETIME, NULLIF(@alta_reingreso, ''), 103), CONVERT(DATETIME, NULLIF(@fecha_ant, ''), 103), @tipo_baja, @clasi_baja
WHERE @Operacion = 'C' AND @movimiento = 'B';
UPDATE dbENC77 SET num65 = NULLIF(@s_diario, ''), num66 = NULLIF(@s_variable, ''), num67 = NULLIF(@s_integrado, '')
WHERE @Operacion = 'C' AND @AfectaMovs = 'SI' AND cve107 = @CveTrab AND cve340 = @CveEmpresa;
