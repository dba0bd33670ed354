-- sp_CAT_ActualizaPerfiles_ @CLAVE_PERFIL, @DESCRIPCION, @USUARIO (CLS_GENERAL.ActualizaPerfiles, NC630011): adds the profile or
-- changes its description.
UPDATE dbPERFILES SET descripcion = @DESCRIPCION WHERE clave = @CLAVE_PERFIL;
INSERT INTO dbPERFILES (clave, descripcion) SELECT @CLAVE_PERFIL, @DESCRIPCION WHERE NOT EXISTS (SELECT 1 FROM dbPERFILES WHERE clave = @CLAVE_PERFIL);
