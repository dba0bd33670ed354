-- sp_CAT_ActualizaGrupos_ @CLAVE_GRUPO, @DESCRIPCION, @USUARIO (CLS_GENERAL.ActualizaGrupos, NC760011): adds the group of companies or
-- changes its name.
UPDATE dbCAT_GRUPOS SET Nombre = @DESCRIPCION, Usuario = @USUARIO, Fecha = datetime('now') WHERE Clave = @CLAVE_GRUPO;
INSERT INTO dbCAT_GRUPOS (Clave, Nombre, Usuario, Fecha)
SELECT @CLAVE_GRUPO, @DESCRIPCION, @USUARIO, datetime('now') WHERE NOT EXISTS (SELECT 1 FROM dbCAT_GRUPOS WHERE Clave = @CLAVE_GRUPO);
