-- sp_CON_AddContrato_ @CLAVE_TRABAJADOR, @CLAVE_CONTRATO, @CLAVE_TIPO, @fecha_inicial, @fecha_final, @duracion, @HRATRAB, @HRACOMI, @DIACOMI,
-- @DIADESC (CLS_CONTRATOS.Insert): the worker's new contract, the one in force.
UPDATE dbTRAHISCO SET estatus = 0 WHERE CLAVE_TRABAJADOR = @CLAVE_TRABAJADOR;
INSERT INTO dbTRAHISCO (CLAVE_TRABAJADOR, CLAVE_CONTRATO, CLAVE_TIPO, fecha_inicial, fecha_final, duracion, tipo_contrato, estatus, HRATRAB, HRACOMI, DIACOMI, DIADESC)
VALUES (@CLAVE_TRABAJADOR, @CLAVE_CONTRATO, @CLAVE_TIPO, @fecha_inicial, @fecha_final, @duracion, CASE WHEN @CLAVE_CONTRATO = '07' THEN 'PLANTA' ELSE 'DETERMINADO' END, 1,
  @HRATRAB, @HRACOMI, @DIACOMI, @DIADESC);
