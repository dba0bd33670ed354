-- sp_CLS_TRABAJADOR_GetAcumuladosByMes_ @CLAVE_TRABAJADOR, @ANIO, @MES (CLS_TRABAJADOR.GetAcumuladosByMes): the worker's
-- totals of the month by concept.
SELECT CLAVE_CONCEPTO, CASE @MES WHEN 1 THEN enero WHEN 2 THEN febrero WHEN 3 THEN marzo WHEN 4 THEN abril WHEN 5 THEN mayo WHEN 6 THEN junio
  WHEN 7 THEN julio WHEN 8 THEN agosto WHEN 9 THEN septiembre WHEN 10 THEN octubre WHEN 11 THEN noviembre ELSE diciembre END AS acumulado
FROM dbTRABACUM_M WHERE CLAVE_TRABAJADOR = @CLAVE_TRABAJADOR AND ANIO = @ANIO;
