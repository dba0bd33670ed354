-- sp_CAP_UpdateAcumuladoMensualTrabajadorEmpresa_ (CLS_GENERAL.UpdateAcumuladoMensualTrabajador, NC300010): the worker's monthly accumulated amounts
-- of the concept in the company's year, as captured.
UPDATE dbTRABACUM_M SET enero = @ENERO, febrero = @FEBRERO, marzo = @MARZO, abril = @ABRIL, mayo = @MAYO, junio = @JUNIO, julio = @JULIO, agosto = @AGOSTO,
  septiembre = @SEPTIEMBRE, octubre = @OCTUBRE, noviembre = @NOVIEMBRE, diciembre = @DICIEMBRE
WHERE CLAVE_TRABAJADOR = @CLAVE_TRABAJADOR AND CLAVE_CONCEPTO = @CLAVE_CONCEPTO AND CLAVE_EMPRESA = @CVEEMPRESA AND ANIO = @ANIO;
