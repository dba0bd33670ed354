-- sp_CLS_CATALOGOS_ImportaRegistroVacaciones_ @Operacion, @CveTrab, @CveEmpresa, @Anio (the year of service), @fecha_inicio, @fecha_final, @Numero (the
-- balance), @dias (the year's vacation days), @duracion (the vacation's days) (CLS_CATALOGOS.ImportaRegistroVacaciones, NR700010): Operacion 'I'
-- empties the vacations, their days and balances for a first load; 'C' keeps the worker's vacation that starts that day, to @fecha_final, with its
-- days (@duracion, else the days from @fecha_inicio to @fecha_final) as absences, as its capture does, and the year's days.
DECLARE @INICIO DATETIME, @FINAL DATETIME, @DIAS_VACACION INT;
SET @INICIO = CONVERT(DATETIME, NULLIF(@fecha_inicio, ''), 103);
SET @FINAL = CONVERT(DATETIME, NULLIF(@fecha_final, ''), 103);
SET @DIAS_VACACION = COALESCE(NULLIF(CAST(@duracion AS INT), 0), CAST(julianday(@FINAL) - julianday(@INICIO) AS INT) + 1);
DELETE FROM dbAUSENTISMOS WHERE (@Operacion = 'I' AND tipo = 'V') OR (@Operacion = 'C' AND tipo = 'V' AND cve146 = @CveTrab AND CLAVE_EMPRESA = @CveEmpresa
  AND fha194 BETWEEN @INICIO AND (SELECT MAX(fecha_final) FROM dbVACACIONES WHERE CLAVE_TRABAJADOR = @CveTrab AND CLAVE_EMPRESA = @CveEmpresa AND fecha_inicial = @INICIO));
DELETE FROM dbVACACIONES WHERE @Operacion = 'I' OR (@Operacion = 'C' AND CLAVE_TRABAJADOR = @CveTrab AND CLAVE_EMPRESA = @CveEmpresa AND fecha_inicial = @INICIO);
DELETE FROM dbVACACIONES_SALDOS WHERE @Operacion = 'I' OR (@Operacion = 'C' AND CLAVE_TRABAJADOR = @CveTrab AND ANIO = @Anio);
INSERT INTO dbVACACIONES_SALDOS (CLAVE_TRABAJADOR, ANIO, PRESTACION, SALDO) SELECT @CveTrab, @Anio, NULLIF(@dias, ''), NULLIF(@Numero, '') WHERE @Operacion = 'C';
IF @Operacion = 'C' EXEC sp_CLS_TRABAJADOR_InsertVacaciones_ @CLAVE_TRABAJADOR = @CveTrab, @FECHA = @INICIO,
  @DURACION = @DIAS_VACACION, @ANTIGUEDAD = @Anio, @CLAVE_EMPRESA = @CveEmpresa, @SALDO = @Numero;
UPDATE dbVACACIONES SET fecha_final = @FINAL WHERE @Operacion = 'C' AND @FINAL IS NOT NULL AND CLAVE_TRABAJADOR = @CveTrab AND CLAVE_EMPRESA = @CveEmpresa
  AND fecha_inicial = @INICIO;
