-- sp_CLS_TRABAJADOR_GetKardexBasico_ @CLAVE_TRABAJADOR, @FECHA (CLS_TRABAJADOR.LoadKardexBasicoByFecha): the worker's movements up to the date.
SELECT CLAVE_TRABAJADOR, FECHA AS fecha_movimiento, MOV_TIPO AS tipo_movimiento, SALARIO_DIARIO AS salario_diario,
  SALARIO_INTEGRADO AS salario_integrado, SALARIO_VARIABLE AS salario_variable
FROM dbMOVIMIENTOS WHERE CLAVE_TRABAJADOR = @CLAVE_TRABAJADOR AND FECHA <= @FECHA ORDER BY FECHA;
