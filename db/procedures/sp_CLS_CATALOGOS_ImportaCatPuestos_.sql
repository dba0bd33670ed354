-- sp_CLS_CATALOGOS_ImportaCatPuestos_ @Operacion, @CveEmpresa, @CveDepartamento, @CvePuesto, @Descripcion, @CveFactor, @SueldoBase, @Plazas, @Cuenta,
-- @Actividad1, @Actividad2, @cuota, @tope_sm (CLS_CATALOGOS.ImportaCatPuestos, NR700010): Operacion 'I' empties the positions for a first load; 'C' keeps
-- the position of the company's department, added when new.
DELETE FROM dbENC5 WHERE @Operacion = 'I';
INSERT INTO dbENC5 (NUM_DOC, cve10, CLAVE_EMPRESA, CLAVE_DEPTO) SELECT (SELECT IFNULL(MAX(NUM_DOC), 0) + 1 FROM dbENC5), @CvePuesto, @CveEmpresa, @CveDepartamento
WHERE @Operacion = 'C' AND NOT EXISTS (SELECT 1 FROM dbENC5 WHERE CLAVE_EMPRESA = @CveEmpresa AND CLAVE_DEPTO = @CveDepartamento AND cve10 = @CvePuesto);
UPDATE dbENC5 SET txt6 = @Descripcion, txt342 = @CveFactor, num9 = @SueldoBase, num10 = @Plazas, txt236 = @Cuenta, txt237 = @Actividad1, txt238 = @Actividad2,
  CUOTA_SINDICAL = @cuota, TOPE_SM = @tope_sm
WHERE CLAVE_EMPRESA = @CveEmpresa AND CLAVE_DEPTO = @CveDepartamento AND cve10 = @CvePuesto;
