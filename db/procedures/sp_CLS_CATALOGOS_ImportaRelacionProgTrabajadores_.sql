-- sp_CLS_CATALOGOS_ImportaRelacionProgTrabajadores_ @Operacion, @CveEmpresa, @CveCurso, @Clave_Instructor, @fechai, @CveTrab
-- (CLS_CATALOGOS.ImportaRelacionProgTrabajadores, NR700010): Operacion 'I' empties the programmed courses' workers for a first load; 'C' keeps the worker
-- in the course given by the instructor from that day.
DELETE FROM dbDET_PROGRA WHERE @Operacion = 'I' OR (@Operacion = 'C' AND CLAVE_EMPRESA = @CveEmpresa AND CLAVE_CURSO = @CveCurso
  AND CLAVE_INSTRUCTOR = @Clave_Instructor AND FECHA = CONVERT(DATETIME, NULLIF(@fechai, ''), 103) AND CLAVE_TRABAJADOR = @CveTrab);
INSERT INTO dbDET_PROGRA (CLAVE_EMPRESA, CLAVE_CURSO, CLAVE_INSTRUCTOR, FECHA, CLAVE_TRABAJADOR)
SELECT @CveEmpresa, @CveCurso, @Clave_Instructor, CONVERT(DATETIME, NULLIF(@fechai, ''), 103), @CveTrab WHERE @Operacion = 'C';
