-- sp_CLS_CATALOGOS_ImportaCatDivisiones_ @Operacion, @CveEmpresa, @CveDivision, @Descripcion, @Cuenta (CLS_CATALOGOS.ImportaCatDivisiones, NR700010):
-- Operacion 'I' empties the divisions for a first load; 'C' keeps the company's division as its capture does.
DELETE FROM dbDIVISIONES WHERE @Operacion = 'I';
IF @Operacion = 'C' EXEC sp_CAT_ActualizaDivisiones_ @CLAVE_COMPANIA = @CveEmpresa, @CLAVE_DIVISION = @CveDivision, @DESCRIPCION = @Descripcion, @CUENTA = @Cuenta
