-- sp_CLS_TRABAJADOR_GetTiempoExtraByEjercicio_ @CLAVE_TRABAJADOR, @EJERCICIO (CLS_TRABAJADOR.GetTiempoExtraByEjercicio): the worker's overtime of the year.
SELECT ID, CLAVE_PERIODO, FECHA AS fecha, SEMANA AS semana, HORAS AS tiempo_extra, DESCANSOS AS descansos, FESTIVOS AS festivos,
  EXTRA_FIJOS AS extrafijos, CUARTOS_EXTRAS AS cuartos_extras
FROM dbHORASEXTRA WHERE CLAVE_TRABAJADOR = @CLAVE_TRABAJADOR AND CAST(strftime('%Y', FECHA) AS INT) = @EJERCICIO ORDER BY FECHA, ID;
