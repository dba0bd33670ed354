-- sp_CLS_CALCULO_InicializaTotalesNominaIndividual_ @CLAVE_TRABAJADOR, @CLAVE_PERIODO, @CLAVE_EMPRESA
-- (CLS_CALCULO.InicializaTotalesNominaIndividual): the worker's results in the period start again at 0; captures stay.
UPDATE dbTRABNOMI_ACT SET TOTAL = 0, EXENTO = 0
WHERE CLAVE_TRABAJADOR = @CLAVE_TRABAJADOR AND CLAVE_PERIODO = @CLAVE_PERIODO AND CLAVE_EMPRESA = @CLAVE_EMPRESA;
