-- sp_CLS_CATALOGOS_ImportaRelacionInstCurso_ @Operacion, @CveEmpresa, @Clave_Instructor, @CveCurso (CLS_CATALOGOS.ImportaRelacionInstCurso, NR700010):
-- Operacion 'I' empties the courses' instructors for a first load; 'C' keeps the instructor of the company's course.
DELETE FROM dbDET_CURSOS WHERE @Operacion = 'I' OR (@Operacion = 'C' AND CLAVE_EMPRESA = @CveEmpresa AND CLAVE_CURSO = @CveCurso AND CLAVE_INSTRUCTOR = @Clave_Instructor);
INSERT INTO dbDET_CURSOS (CLAVE_EMPRESA, CLAVE_CURSO, CLAVE_INSTRUCTOR) SELECT @CveEmpresa, @CveCurso, @Clave_Instructor WHERE @Operacion = 'C';
