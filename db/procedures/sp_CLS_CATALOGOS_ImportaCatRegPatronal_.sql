-- sp_CLS_CATALOGOS_ImportaCatRegPatronal_ @Operacion, @CveRegPatronal, @Descripcion, the address, @Guia, @Zona, @Clase, @Riesgo, @Representante, @Ocupacion,
-- @Actividad (CLS_CATALOGOS.ImportaCatRegPatronal, NR700010): Operacion 'I' empties the employer registrations for a first load; 'C' keeps the
-- registration as its capture does.
DELETE FROM dbENC128 WHERE @Operacion = 'I';
IF @Operacion = 'C' EXEC sp_CAT_ActualizaRegPatronal_ @CLAVE_REGPAT = @CveRegPatronal, @DESCRIPCION = @Descripcion, @ACTIVIDAD = @Actividad, @CALLE = @Calle,
  @COLONIA = @Colonia, @POBLACION = @Poblacion, @MUNICIPIO = @Municipio, @ESTADO = @Estado, @CP = @Cp, @TELEFONO1 = @Telefono1, @TELEFONO2 = @Telefono2,
  @TELEFONO3 = @Telefono3, @REPRESENTANTE = @Representante, @OCUPACION = @Ocupacion, @GUIA = @Guia, @ZONA = @Zona, @CLASE = @Clase, @RIESGO = @Riesgo
