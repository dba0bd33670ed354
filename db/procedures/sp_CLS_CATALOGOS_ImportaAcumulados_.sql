-- sp_CLS_CATALOGOS_ImportaAcumulados_ @Operacion, @CveTrab, @CveEmpresa, @Anio, @CveConcepto, @enero … @diciembre (CLS_CATALOGOS.ImportaAcumulados,
-- NR700010): Operacion 'I' empties the monthly accumulated amounts for a first load; 'C' keeps the worker's amounts of the concept in the year.
DELETE FROM dbTRABACUM_M WHERE @Operacion = 'I' OR (@Operacion = 'C' AND CLAVE_TRABAJADOR = @CveTrab AND CLAVE_EMPRESA = @CveEmpresa AND ANIO = @Anio
  AND CLAVE_CONCEPTO = @CveConcepto);
INSERT INTO dbTRABACUM_M (CLAVE_TRABAJADOR, CLAVE_EMPRESA, ANIO, CLAVE_CONCEPTO, enero, febrero, marzo, abril, mayo, junio, julio, agosto, septiembre, octubre,
  noviembre, diciembre)
SELECT @CveTrab, @CveEmpresa, @Anio, @CveConcepto, @enero, @febrero, @marzo, @abril, @mayo, @junio, @julio, @agosto, @septiembre, @octubre, @noviembre, @diciembre
WHERE @Operacion = 'C';
