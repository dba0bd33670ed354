-- sp_CLS_CATALOGOS_ImportaCatDeptos_ @Operacion, @CveEmpresa, @CveDepartamento, @Descripcion, @CveCentroCosto
-- (CLS_CATALOGOS.ImportaCatDeptos): Operacion 'I' empties the departments for a first load; 'C' adds one.
DELETE FROM dbENC2 WHERE @Operacion = 'I';
INSERT INTO dbENC2 (NUM_DOC, cve3, txt2, CLAVE_EMPRESA, cve4) SELECT N, @CveDepartamento, @Descripcion, @CveEmpresa, @CveCentroCosto
FROM (SELECT IFNULL(MAX(NUM_DOC), 0) + 1 AS N FROM dbENC2) WHERE @Operacion = 'C';
