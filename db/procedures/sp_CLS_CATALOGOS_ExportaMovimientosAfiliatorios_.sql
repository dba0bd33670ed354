-- sp_CLS_CATALOGOS_ExportaMovimientosAfiliatorios_ @CveEmpresaOri, @CveEmpresaDes, @activo (CLS_CATALOGOS.ExportaMovimientosAfiliatorios, NR720010): the affiliation movements of the origin company's workers (activo SI, NO or * for both), for the destination, in the columns the catalog import (NR700010) reads.
SELECT M.CLAVE_TRABAJADOR AS clave, M.FECHA AS fecha, M.FECHA_IMSS AS fecha_ant, M.MOV_TIPO AS movimiento, NULL AS clasificacion_mov,
  B.MOTIVO AS tipo_baja, B.CLASIFICACION AS clasificacion_baja, M.SALARIO_DIARIO AS s_diario, M.SALARIO_VARIABLE AS s_variable,
  M.SALARIO_INTEGRADO AS s_integrado, @CveEmpresaDes AS empresa, M.GEN_IDSE AS gen_idse
FROM dbMOVIMIENTOS M INNER JOIN dbENC77 W ON W.cve107 = M.CLAVE_TRABAJADOR
  LEFT JOIN dbBAJAS B ON B.CLAVE_TRABAJADOR = M.CLAVE_TRABAJADOR AND B.FECHA_BAJA = M.FECHA AND M.MOV_TIPO = 'B'
WHERE W.cve340 = @CveEmpresaOri AND (@activo = '*' OR W.cve343 = @activo) ORDER BY M.CLAVE_TRABAJADOR, M.FECHA;
