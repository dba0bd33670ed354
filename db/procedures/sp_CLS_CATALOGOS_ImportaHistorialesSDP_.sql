-- sp_CLS_CATALOGOS_ImportaHistorialesSDP_ @Operacion, @CveTrab, @CveEmpresa, @alta_reingreso (the change's date), @TipoFactor (S branch, D department,
-- P position), @CveDepartamento (its key) (CLS_CATALOGOS.ImportaHistorialesSDP, NR700010): Operacion 'I' empties the workers' histories for a first load;
-- 'C' keeps the worker's change of that kind and date.
DELETE FROM dbHISTORIAL_DPS WHERE @Operacion = 'I' OR (@Operacion = 'C' AND CLAVE_TRABAJADOR = @CveTrab AND CLAVE_EMPRESA = @CveEmpresa AND TIPO_HIST = @TipoFactor
  AND FECHA_CAMBIO = CONVERT(DATETIME, NULLIF(@alta_reingreso, ''), 103));
INSERT INTO dbHISTORIAL_DPS (TIPO_HIST, CLAVE_TRABAJADOR, CLAVE_EMPRESA, FECHA_CAMBIO, CLAVE)
SELECT @TipoFactor, @CveTrab, @CveEmpresa, CONVERT(DATETIME, NULLIF(@alta_reingreso, ''), 103), @CveDepartamento WHERE @Operacion = 'C';
