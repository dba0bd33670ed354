-- sp_CLS_CATALOGOS_ImportaCatalogoInstructores_ @Operacion, @CveEmpresa, @Clave_Instructor, @Tipo_Instructor, @CveTrab (an own worker's key), @nombre,
-- @Calle (the address), @Telefono1, @escolaridad, @ImporteTotal (the fee), @Rfc (CLS_CATALOGOS.ImportaCatalogoInstructores, NR700010): Operacion 'I'
-- empties the instructors for a first load; 'C' keeps the company's instructor.
DELETE FROM dbINSTRUCTORES WHERE @Operacion = 'I' OR (@Operacion = 'C' AND CLAVE_EMPRESA = @CveEmpresa AND CLAVE = @Clave_Instructor);
INSERT INTO dbINSTRUCTORES (CLAVE_EMPRESA, CLAVE, TIPO, CLAVE_TRABAJADOR, NOMBRE, DIRECCION, TELEFONO, CLAVE_ESCOLARIDAD, TARIFA, RFC)
SELECT @CveEmpresa, @Clave_Instructor, @Tipo_Instructor, @CveTrab, @nombre, @Calle, @Telefono1, @escolaridad, @ImporteTotal, @Rfc WHERE @Operacion = 'C';
