-- sp_CLS_CATALOGOS_ImportaHistInfonavit_ @Operacion, @CveTrab, @CveEmpresa, @num_credito, @fec_otorgamiento, @fec_inicio_credito, @tipo_credito,
-- @fecha_inicio (the movement's date), @tipo_mov_infonavit, @descuento (its value) (CLS_CATALOGOS.ImportaHistInfonavit, NR700010): Operacion 'I' empties
-- the Infonavit credit movements for a first load; 'C' keeps the movement of the worker's credit of that date.
DELETE FROM dbMOVSINFONAVIT WHERE @Operacion = 'I' OR (@Operacion = 'C' AND CLAVE_TRABAJADOR = @CveTrab AND CLAVE_EMPRESA = @CveEmpresa
  AND NUM_CREDITO = @num_credito AND FECHA_MOV = CONVERT(DATETIME, NULLIF(@fecha_inicio, ''), 103));
INSERT INTO dbMOVSINFONAVIT (CLAVE_EMPRESA, CLAVE_TRABAJADOR, NUM_CREDITO, FECHA_OTOR, FECHA_INICIO, TIPO_CRED, FECHA_MOV, TIPO_MOV, VALOR)
SELECT @CveEmpresa, @CveTrab, @num_credito, CONVERT(DATETIME, NULLIF(@fec_otorgamiento, ''), 103), CONVERT(DATETIME, NULLIF(@fec_inicio_credito, ''), 103), @tipo_credito,
  CONVERT(DATETIME, NULLIF(@fecha_inicio, ''), 103), @tipo_mov_infonavit, @descuento WHERE @Operacion = 'C';
