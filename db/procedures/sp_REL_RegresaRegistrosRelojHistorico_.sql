-- Puts back in dbTBCHECA the punches kept in CHECADAS_HC by the purge, and empties it
-- (CLS_RelojDataObject.RegresarRegistrosRelojHistorico).
INSERT INTO dbTBCHECA (ID, CLAVE_TRABAJADOR, FECHA, fecha_origen, hora, tipo, descripcion, CLAVE_RELOJ, CLAVE_TURNO, CLAVE_TURNO_ORIGEN, autoriza, secuencia, clave_empresa)
SELECT ID, CLAVE_TRABAJADOR, FECHA, fecha_origen, hora, tipo, descripcion, CLAVE_RELOJ, CLAVE_TURNO, CLAVE_TURNO_ORIGEN, autoriza, secuencia, clave_empresa FROM CHECADAS_HC;
DELETE FROM CHECADAS_HC;
