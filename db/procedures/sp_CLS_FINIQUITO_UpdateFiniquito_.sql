-- sp_CLS_FINIQUITO_UpdateFiniquito_ (CLS_FINIQUITO.Update): the settlement's data, all but the worker and where he worked.
UPDATE dbFINIQUITOS SET TIPO_FACTOR = @tipo_factor, FACTOR_INTEGRACION = @factor_integracion, SALARIO_DIARIO = @salario_diario,
  SALARIO_INTEGRADO = @salario_integrado, PERCEPCION_MES = @percepcion_mes, ISPT_MES = @ispt_mes, FECHA_INGRESO = @fecha_ingreso,
  FECHA_BAJA = @fecha_baja, CLAVE_FINIQUITO = @CLAVE_FINIQUITO, CLAVE_CAUSA = @CLAVE_CAUSA, CONSIDERA_NOMINA = @considera_nomina,
  FECHA_APLICACION = @fecha_aplicacion, USUARIO = @USUARIO, LIQUIDA = @LIQUIDA, HISTVIG = @HISTVIG, OPERACION = @OPERACION, MODO = @MODO,
  CHEQUE = @cheque, CATEGORIA = @CATEGORIA, CONFIJOS = @confijos, CAT_PAGO = @CAT_PAGO, ESTADO_CALCULO = @ESTADO_CALCULO,
  FECHA_PAGO = @fecha_pago, APLICA_PAGO_SUBS = @APLICA_PAGO_SUBS, PAGAVAC = @PAGAVAC
WHERE ID = @ID_FINIQUITO;
