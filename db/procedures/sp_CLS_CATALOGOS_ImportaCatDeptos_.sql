-- sp_CLS_CATALOGOS_ImportaCatDeptos_ @Operacion, @CveEmpresa, @CveDepartamento, @Descripcion, @Cuenta, @CveCentroCosto, @CveDivision
-- (CLS_CATALOGOS.ImportaCatDeptos): Operacion 'I' empties the departments for a first load; 'C' keeps the company's department, added when new,
-- with its account (txt3) and division.
DELETE FROM dbENC2 WHERE @Operacion = 'I';
INSERT INTO dbENC2 (NUM_DOC, cve3, CLAVE_EMPRESA) SELECT (SELECT IFNULL(MAX(NUM_DOC), 0) + 1 FROM dbENC2), @CveDepartamento, @CveEmpresa
WHERE @Operacion = 'C' AND NOT EXISTS (SELECT 1 FROM dbENC2 WHERE CLAVE_EMPRESA = @CveEmpresa AND cve3 = @CveDepartamento);
UPDATE dbENC2 SET txt2 = @Descripcion, cve4 = @CveCentroCosto, txt3 = @Cuenta, cve_division = @CveDivision WHERE CLAVE_EMPRESA = @CveEmpresa AND cve3 = @CveDepartamento;
