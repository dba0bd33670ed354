-- sp_CLS_CATALOGOS_ImportaCatSucursales_ @Operacion, @CveEmpresa, @CveSucursal, @CveRegPatronal, @Descripcion, the address, the representatives and
-- what the sheet names of a branch (CLS_CATALOGOS.ImportaCatSucursales, NR700010): Operacion 'I' empties the branches for a first load; 'C' keeps the
-- company's branch as its capture does.
DELETE FROM dbENC7 WHERE @Operacion = 'I';
IF @Operacion = 'C' EXEC sp_CAT_ActualizaSucursales_ @CLAVE_COMPANIA = @CveEmpresa, @CLAVE_SUCURSAL = @CveSucursal, @DESCRIPCION = @Descripcion, @CALLE = @Calle,
  @NUMERO = @Numero, @COLONIA = @Colonia, @POBLACION = @Poblacion, @MUNICIPIO = @Municipio, @ESTADO = @Estado, @CP = @Cp, @TELEFONO1 = @Telefono1,
  @TELEFONO2 = @Telefono2, @TELEFONO3 = @Telefono3, @REPRESENTANTE = @Representante, @OCUPACION = @Ocupacion, @REPRESENTANTE2 = @Representante2,
  @OCUPACION2 = @Ocupacion2, @NOMCOMERCIAL = @NomComercial, @GERENTE = @Gerente, @CUENTA = @Cuenta, @REGPAT = @CveRegPatronal, @SUBCLAVE = @SubCveEmpresa,
  @IDRECIBONET = @ReciboNet, @IDAUDITANET = @AuditaNet, @GUARDATA = @Guardata, @COMMAN = @Comman
