-- sp_CAP_InsertAcumuladoBimestralTrabajadorEmpresa_ (CLS_GENERAL.InsertAcumuladoBimestralTrabajador, NC300010): the worker's accumulated amounts of the
-- concept per two months of the company's year.
INSERT INTO dbTRABACUM_B (CLAVE_TRABAJADOR, CLAVE_CONCEPTO, CLAVE_EMPRESA, ANIO, bimestre_1, bimestre_2, bimestre_3, bimestre_4, bimestre_5, bimestre_6)
VALUES (@CLAVE_TRABAJADOR, @CLAVE_CONCEPTO, @CVEEMPRESA, @ANIO, @BIMESTRE1, @BIMESTRE2, @BIMESTRE3, @BIMESTRE4, @BIMESTRE5, @BIMESTRE6);
