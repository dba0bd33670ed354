-- sp_CLS_CATALOGOS_ImportaCatFactores_ @Operacion, @CveEmpresa, @CveFactor, @Descripcion, @Categoria, @Anio, @Aguinaldo, @Vacaciones, @Pvaca, @Extra1,
-- @Extra2, @Factor, @variable, @importe (CLS_CATALOGOS.ImportaCatFactores, NR700010): Operacion 'I' empties the factor types for a first load; 'R'
-- (Remplazar) clears the years of the company's factor type; 'C' keeps the factor type and its year of service, as their captures do.
DELETE FROM dbDET4 WHERE @Operacion = 'I' OR (@Operacion = 'R' AND NUM_DOC = (SELECT NUM_DOC FROM dbENC4 WHERE CLAVE_EMPRESA = @CveEmpresa AND cve6 = @CveFactor));
DELETE FROM dbENC4 WHERE @Operacion = 'I';
INSERT INTO dbENC4 (NUM_DOC, cve6, CLAVE_EMPRESA) SELECT (SELECT IFNULL(MAX(NUM_DOC), 0) + 1 FROM dbENC4), @CveFactor, @CveEmpresa
WHERE @Operacion = 'C' AND NOT EXISTS (SELECT 1 FROM dbENC4 WHERE CLAVE_EMPRESA = @CveEmpresa AND cve6 = @CveFactor);
UPDATE dbENC4 SET txt4 = @Descripcion, cve7 = @Categoria WHERE @Operacion = 'C' AND CLAVE_EMPRESA = @CveEmpresa AND cve6 = @CveFactor;
IF @Operacion = 'C' EXEC sp_CLS_CATALOGOS_ActualizaFactoresIntegracionDetallePorEmpresa_ @CLAVE = @CveFactor, @ANIO = @Anio, @AGUINALDO = @Aguinaldo,
  @VACACIONES = @Vacaciones, @PRIMA = @Pvaca, @P_EXTRA = @Extra1, @P_EXTRADIAS = @Extra2, @FACTOR = @Factor, @CLAVE_EMPRESA = @CveEmpresa, @VARIABLE = @variable,
  @IMPORTE_ANUAL = @importe
