-- sp_CLS_CATALOGOS_ImportaProgramacionCursos_ @Operacion, @CveEmpresa, @CveCurso, @Clave_Instructor, @fechai, @fechaf and the course's place, state,
-- quotas, days, hours and costs (CLS_CATALOGOS.ImportaProgramacionCursos, NR700010): Operacion 'I' empties the programmed courses for a first load; 'C'
-- keeps the course given by the instructor from that day.
DELETE FROM dbENC_PROGRA WHERE @Operacion = 'I' OR (@Operacion = 'C' AND CLAVE_EMPRESA = @CveEmpresa AND CLAVE_CURSO = @CveCurso
  AND CLAVE_INSTRUCTOR = @Clave_Instructor AND FECHA_INICIAL = CONVERT(DATETIME, NULLIF(@fechai, ''), 103));
INSERT INTO dbENC_PROGRA (CLAVE_EMPRESA, CLAVE_CURSO, CLAVE_INSTRUCTOR, LUGAR, ESTADO, CUPO_MIN, CUPO_MAX, DIAS, HORAS, FECHA_INICIAL, FECHA_FINAL, COSTO_INSTRUCTOR,
  COSTO_RECURSOS, COSTO_XPERSONA, COSTO_GASTOS)
SELECT @CveEmpresa, @CveCurso, @Clave_Instructor, @Lugar, @Estado, @CupoMin, @CupoMax, @dias, @NumHoras, CONVERT(DATETIME, NULLIF(@fechai, ''), 103),
  CONVERT(DATETIME, NULLIF(@fechaf, ''), 103), @CostoInstructor, @CostoRecursos, @CostoXPersona, @Costo_Gastos WHERE @Operacion = 'C';
