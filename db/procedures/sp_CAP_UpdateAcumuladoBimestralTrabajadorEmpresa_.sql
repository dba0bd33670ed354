-- sp_CAP_UpdateAcumuladoBimestralTrabajadorEmpresa_ (CLS_GENERAL.UpdateAcumuladoBimestralTrabajador, NC300010): as captured.
UPDATE dbTRABACUM_B SET bimestre_1 = @BIMESTRE1, bimestre_2 = @BIMESTRE2, bimestre_3 = @BIMESTRE3, bimestre_4 = @BIMESTRE4, bimestre_5 = @BIMESTRE5, bimestre_6 = @BIMESTRE6
WHERE CLAVE_TRABAJADOR = @CLAVE_TRABAJADOR AND CLAVE_CONCEPTO = @CLAVE_CONCEPTO AND CLAVE_EMPRESA = @CVEEMPRESA AND ANIO = @ANIO;
