-- sp_CLS_CATALOGOS_ImportaCatCenCostos_ @Operacion, @CveEmpresa, @CveCentroCosto, @Descripcion, @Cuenta (CLS_CATALOGOS.ImportaCatCenCostos, NR700010):
-- Operacion 'I' empties the cost centers for a first load; 'C' keeps the company's cost center, added when new.
DELETE FROM dbENC1 WHERE @Operacion = 'I';
INSERT INTO dbENC1 (NUM_DOC, cve1, CLAVE_EMPRESA) SELECT (SELECT IFNULL(MAX(NUM_DOC), 0) + 1 FROM dbENC1), @CveCentroCosto, @CveEmpresa
WHERE @Operacion = 'C' AND NOT EXISTS (SELECT 1 FROM dbENC1 WHERE CLAVE_EMPRESA = @CveEmpresa AND cve1 = @CveCentroCosto);
UPDATE dbENC1 SET txt1 = @Descripcion WHERE CLAVE_EMPRESA = @CveEmpresa AND cve1 = @CveCentroCosto;
