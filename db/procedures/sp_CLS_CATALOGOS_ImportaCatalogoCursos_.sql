-- sp_CLS_CATALOGOS_ImportaCatalogoCursos_ @Operacion, @CveEmpresa, @CveCurso, @NomCurso and the training course's kind, quotas, costs, STPS keys, hours
-- and texts (CLS_CATALOGOS.ImportaCatalogoCursos, NR700010): Operacion 'I' empties the courses for a first load; 'C' keeps the company's course.
DELETE FROM dbENC_CURSOS WHERE @Operacion = 'I' OR (@Operacion = 'C' AND CLAVE_EMPRESA = @CveEmpresa AND CLAVE = @CveCurso);
INSERT INTO dbENC_CURSOS (CLAVE_EMPRESA, CLAVE, NOMBRE, TIPO, OBLIGATORIO, VALOR_CURRICULAR, CUPO_MIN, CUPO_MAX, COSTO_INSTRUCTOR, COSTO_RECURSOS, COSTO_XPERSONA,
  TEMATICA_STPS, MODALIDAD_STPS, OBJETIVO_STPS, NUM_HORAS, REQUISITOS, OBSERVACIONES, DIRIGIDO, TEMARIO)
SELECT @CveEmpresa, @CveCurso, @NomCurso, @TipoCurso, @Obligatorio, @ValorCurricular, @CupoMin, @CupoMax, @CostoInstructor, @CostoRecursos, @CostoXPersona,
  @CveSTPSTematica, @CveSTPSModalidad, @CveSTPSObjetivo, @NumHoras, @Requisitos, @Observaciones, @Dirigido, @Temario WHERE @Operacion = 'C';
