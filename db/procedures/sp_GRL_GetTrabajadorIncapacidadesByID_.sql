-- sp_GRL_GetTrabajadorIncapacidadesByID_ @ID (CLS_AUSENTISMO.GetIncapacidadesByID): the incapacity.
SELECT I.ID, I.CLAVE_TRABAJADOR, I.fecha_inicial, I.fecha_final, I.numero_incapacidad, I.duracion, I.tipo, I.clasificacion, I.anticipadas, I.periodo, I.nota,
  I.CLAVE_RAMA, I.CLAVE_RIESGO, I.CLAVE_SECUELA FROM dbINCAPACIDADES I WHERE I.ID = @ID;
