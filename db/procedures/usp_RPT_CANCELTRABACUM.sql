-- Takes out of the payroll's totals those of the staged company, year, worker and concept; answers Res '1'.
DELETE FROM AcumuladosNomina WHERE EXISTS (SELECT 1 FROM TrabAcumuladosNomina T WHERE T.EMPRESA = AcumuladosNomina.EMPRESA AND T.ANIO = AcumuladosNomina.ANIO AND T.CLAVE_CONCEPTO = AcumuladosNomina.CLAVE_CONCEPTO AND (T.RFC_TRABAJADOR = AcumuladosNomina.RFC_TRABAJADOR OR T.CLAVE_TRABAJADOR = AcumuladosNomina.CLAVE_TRABAJADOR));
SELECT '1' AS Res;
