-- sp_CLS_CATALOGOS_ImportaCatEmpresas_ @Operacion, @CveEmpresa, @Descripcion, @Rfc, the address, @Representante, @Ocupacion, @CveBanco, @CvePerfil,
-- @cvegrupo (CLS_CATALOGOS.ImportaCatEmpresas, NR700010): Operacion 'I' empties the companies for a first load; 'C' keeps the company as its capture does.
DELETE FROM dbEMPRESAS_CONFIG WHERE @Operacion = 'I';
DELETE FROM dbENC102 WHERE @Operacion = 'I';
IF @Operacion = 'C' EXEC sp_CAT_ActualizaEmpresas_ @CLAVE_COMPANIA = @CveEmpresa, @DESCRIPCION = @Descripcion, @RFC = @Rfc, @CLAVE_GRUPO = @cvegrupo,
  @CALLE = @Calle, @COLONIA = @Colonia, @POBLACION = @Poblacion, @MUNICIPIO = @Municipio, @ESTADO = @Estado, @CP = @Cp, @TELEFONO1 = @Telefono1,
  @TELEFONO2 = @Telefono2, @TELEFONO3 = @Telefono3, @REPRESENTANTE = @Representante, @OCUPACION = @Ocupacion, @CVEBANCO = @CveBanco, @CVEPERFIL = @CvePerfil
