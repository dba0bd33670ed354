-- sp_CAT_ActualizaNivelAcademico_ @CLAVE, @DESCRIPCION, @USUARIO (CLS_GENERAL.ActualizaNivelAcademico, NC730011): keeps the schooling level, added when new.
INSERT INTO dbNIVELACADEMICO (clave) SELECT @CLAVE WHERE NOT EXISTS (SELECT 1 FROM dbNIVELACADEMICO WHERE clave = @CLAVE);
UPDATE dbNIVELACADEMICO SET descripcion = @DESCRIPCION WHERE clave = @CLAVE;
