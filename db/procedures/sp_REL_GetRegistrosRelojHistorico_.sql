-- The punches from @FECHAI to @FECHAF (whole days) of the worker @CVETRAB and of type @OPERACION
-- (1 check-in, 2 check-out); an empty key or type takes all (CLS_RelojDataObject.GetRegistrosRelojHistorico).
SELECT ID, CLAVE_TRABAJADOR, FECHA, fecha_origen, hora, tipo, CLAVE_RELOJ, clave_empresa, secuencia
FROM dbTBCHECA
WHERE DATEDIFF(dd, @FECHAI, FECHA) >= 0 AND DATEDIFF(dd, FECHA, @FECHAF) >= 0
  AND (@CVETRAB = '' OR CLAVE_TRABAJADOR = @CVETRAB)
  AND (@OPERACION = '' OR tipo = @OPERACION)
ORDER BY CLAVE_TRABAJADOR, FECHA, hora;
