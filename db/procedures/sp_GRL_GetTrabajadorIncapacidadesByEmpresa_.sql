-- sp_GRL_GetTrabajadorIncapacidadesByEmpresa_ @CLAVE_TRABAJADOR, @CLAVE_EMPRESA (CLS_AUSENTISMO.GetIncapacidadesByTrabajadorEmpresa): the
-- worker's incapacities in the company, with the risk's name.
SELECT I.ID, I.CLAVE_TRABAJADOR, I.fecha_inicial, I.fecha_final, I.numero_incapacidad, I.duracion, I.tipo, R.descripcion AS DESC_RIESGO, I.clasificacion,
  I.anticipadas, I.periodo, I.nota, I.CLAVE_RAMA, I.CLAVE_RIESGO, I.CLAVE_SECUELA
FROM dbINCAPACIDADES I LEFT JOIN dbRIESGOSTRABAJO R ON R.CLAVE_RAMA = I.CLAVE_RAMA AND R.CLAVE_RIESGO = I.CLAVE_RIESGO
WHERE I.CLAVE_TRABAJADOR = @CLAVE_TRABAJADOR AND I.CLAVE_EMPRESA = @CLAVE_EMPRESA ORDER BY I.fecha_inicial;
