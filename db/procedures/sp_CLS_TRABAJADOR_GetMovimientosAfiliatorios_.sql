-- sp_CLS_TRABAJADOR_GetMovimientosAfiliatorios_ @CLAVE_TRABAJADOR (CLS_TRABAJADOR.GetMovimientosAfiliatorios): the worker's
-- affiliation movements (CTRL_AFILIATORIOS), newest first.
SELECT ID, FECHA AS fecha_movimiento, COALESCE(FECHA_IMSS, FECHA) AS fecha_imss, MOV_TIPO AS tipo_movimiento,
  CASE MOV_TIPO WHEN 'A' THEN 'ALTA' WHEN 'R' THEN 'REINGRESO' WHEN 'B' THEN 'BAJA' WHEN 'M' THEN 'MODIFICACION' END AS descripcion, NULL AS clasificacion,
  SALARIO_DIARIO AS salario_diario, SALARIO_VARIABLE AS salario_variable, SALARIO_INTEGRADO AS salario_integrado, SALARIO_INFONAVIT AS salario_infonavit,
  TIPO_SUELDO AS tipo_sueldo, REG_PAT AS reg_pat, GEN_IDSE, NULL AS LOTE, NULL AS FECHA_LOTE
FROM dbMOVIMIENTOS WHERE CLAVE_TRABAJADOR = @CLAVE_TRABAJADOR ORDER BY FECHA DESC;
