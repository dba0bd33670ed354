-- sp_CLS_CATALOGOS_ImportaRegistroIncapacidades_ @Operacion, @CveTrab, @CveEmpresa, @Numero (the folio), @fecha_inicio, @dias (its duration), @tipo_inca,
-- @cve_riesgo, @cve_clasi, @control (the sequel), @nota (CLS_CATALOGOS.ImportaRegistroIncapacidades, NR700010): Operacion 'I' empties the incapacities and
-- their days for a first load; 'C' keeps the worker's incapacity that starts that day, with its days as absences, as its capture does.
DECLARE @INICIO DATETIME, @FINAL DATETIME;
SET @INICIO = CONVERT(DATETIME, NULLIF(@fecha_inicio, ''), 103);
SET @FINAL = datetime(@INICIO, (CAST(@dias AS INT) - 1) || ' days');
DELETE FROM dbAUSENTISMOS WHERE (@Operacion = 'I' AND tipo = 'I') OR (@Operacion = 'C' AND tipo = 'I' AND cve146 = @CveTrab AND CLAVE_EMPRESA = @CveEmpresa
  AND fha194 BETWEEN @INICIO AND (SELECT MAX(fecha_final) FROM dbINCAPACIDADES WHERE CLAVE_TRABAJADOR = @CveTrab AND CLAVE_EMPRESA = @CveEmpresa AND fecha_inicial = @INICIO));
DELETE FROM dbINCAPACIDADES WHERE @Operacion = 'I' OR (@Operacion = 'C' AND CLAVE_TRABAJADOR = @CveTrab AND CLAVE_EMPRESA = @CveEmpresa AND fecha_inicial = @INICIO);
IF @Operacion = 'C' EXEC sp_CAP_AddIncapacidad_ @CLAVE_TRABAJADOR = @CveTrab, @fecha_i = @INICIO, @fecha_f = @FINAL, @duracion = @dias, @tipo = @tipo_inca,
  @clasificacion = @cve_clasi, @nota = @nota, @folio = @Numero, @CLAVE_RIESGO = @cve_riesgo, @CLAVE_SECUELA = @control, @CLAVE_EMPRESA = @CveEmpresa
