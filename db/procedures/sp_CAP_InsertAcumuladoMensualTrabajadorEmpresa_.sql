-- sp_CAP_InsertAcumuladoMensualTrabajadorEmpresa_ (CLS_GENERAL.InsertAcumuladoMensualTrabajador, NC300010): the worker's monthly accumulated amounts
-- of the concept in the company's year.
INSERT INTO dbTRABACUM_M (CLAVE_TRABAJADOR, CLAVE_CONCEPTO, CLAVE_EMPRESA, ANIO, enero, febrero, marzo, abril, mayo, junio, julio, agosto, septiembre, octubre, noviembre, diciembre)
VALUES (@CLAVE_TRABAJADOR, @CLAVE_CONCEPTO, @CVEEMPRESA, @ANIO, @ENERO, @FEBRERO, @MARZO, @ABRIL, @MAYO, @JUNIO, @JULIO, @AGOSTO, @SEPTIEMBRE, @OCTUBRE, @NOVIEMBRE, @DICIEMBRE);
