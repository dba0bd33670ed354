-- sp_CLS_CATALOGOS_ImportaCatGrupos_ @Operacion, @CveEmpresa (the group's key), @Descripcion (CLS_CATALOGOS.ImportaCatGrupos, NR700010): Operacion 'I'
-- empties the groups of companies for a first load; 'C' keeps the group as its capture does.
DELETE FROM dbCAT_GRUPOS WHERE @Operacion = 'I';
IF @Operacion = 'C' EXEC sp_CAT_ActualizaGrupos_ @CLAVE_GRUPO = @CveEmpresa, @DESCRIPCION = @Descripcion
