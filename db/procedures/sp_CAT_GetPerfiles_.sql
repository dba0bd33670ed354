-- sp_CAT_GetPerfiles_ @CLAVE_PERFIL (CLS_GENERAL.GetCatPerfiles): the user profiles, or one.
SELECT id, clave, descripcion FROM dbPERFILES WHERE @CLAVE_PERFIL = '' OR clave = @CLAVE_PERFIL ORDER BY clave;
