-- sp_CLS_TRABAJADOR_GetExisteMovimientoAfilByFecha_ @CLAVE_TRABAJADOR, @FECHA (CLS_TRABAJADOR.GetExisteMovimientoAfilByFecha):
-- the worker's movement on that date, if any.
SELECT ID AS id, FECHA AS fecha_movimiento, MOV_TIPO AS tipo_movimiento FROM dbMOVIMIENTOS
WHERE CLAVE_TRABAJADOR = @CLAVE_TRABAJADOR AND date(FECHA) = date(@FECHA);
