-- sp_CLS_CATALOGOS_ImportaCatTurnos_ @Operacion, @CveEmpresa, @turno, @Descripcion and the shift's days and hours (CLS_CATALOGOS.ImportaCatTurnos,
-- NR700010): Operacion 'I' empties the shifts for a first load; 'C' keeps the company's shift, added when new.
DELETE FROM dbHORARIOS WHERE @Operacion = 'I';
INSERT INTO dbHORARIOS (CLAVE_HORARIO, CLAVE_EMPRESA) SELECT @turno, @CveEmpresa
WHERE @Operacion = 'C' AND NOT EXISTS (SELECT 1 FROM dbHORARIOS WHERE CLAVE_EMPRESA = @CveEmpresa AND CLAVE_HORARIO = @turno);
UPDATE dbHORARIOS SET descripcion = @Descripcion WHERE CLAVE_EMPRESA = @CveEmpresa AND CLAVE_HORARIO = @turno;
