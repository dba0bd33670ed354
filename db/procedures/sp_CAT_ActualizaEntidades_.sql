-- sp_CAT_ActualizaEntidades_ @CLAVE_ENTIDAD, @DESCRIPCION, @ABREVIACION, @PORCENTAJE, @USUARIO (CLS_GENERAL.ActualizaEntidades, NC720011): keeps the
-- federal entity and its payroll tax rate, added when new.
INSERT INTO dbENC194 (clave) SELECT @CLAVE_ENTIDAD WHERE NOT EXISTS (SELECT 1 FROM dbENC194 WHERE clave = @CLAVE_ENTIDAD);
UPDATE dbENC194 SET descripcion = @DESCRIPCION, abreviacion = @ABREVIACION, porcentaje = @PORCENTAJE WHERE clave = @CLAVE_ENTIDAD;
