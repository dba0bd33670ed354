-- sp_CAP_InsertAcumuladoAnualTrabajadorEmpresa_ (CLS_GENERAL.InsertAcumuladoAnualTrabajador, NC300010): the worker's yearly accumulated amounts of the
-- concept in the company: the year's, the bonus', the profit sharing's and the settlement's.
INSERT INTO dbTRABACUM_A (CLAVE_TRABAJADOR, CLAVE_CONCEPTO, CLAVE_EMPRESA, ANIO, ANUAL, AGUINALDO, PTU, FINIQUITO)
VALUES (@CLAVE_TRABAJADOR, @CLAVE_CONCEPTO, @CVEEMPRESA, @ANIO, @ANUAL, @AGUINALDO, @PTU, @FINIQUITO);
