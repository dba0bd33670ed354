-- sp_CAT_ActualizaPerfilesGral_ @CLAVE_PERFIL (CLS_GENERAL.ActualizaPerfilesGral, NC630011): gives the profile a permission line, denied,
-- for each menu option it has none for, so that sp_AfectaPerfiles_ can then set each changed one.
INSERT INTO dbPERFILES_DET (CLAVE_PERFIL, ID, permiso)
SELECT @CLAVE_PERFIL, Id, 0 FROM dbMENU WHERE Id NOT IN (SELECT ID FROM dbPERFILES_DET WHERE CLAVE_PERFIL = @CLAVE_PERFIL);
