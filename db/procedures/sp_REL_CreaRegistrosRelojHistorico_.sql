-- Rebuilds the entry/exit pairs of dbTBCHECADAS from the punches of dbTBCHECA: each check-in
-- opens a pair and the check-out of the same worker and sequence closes it. @REGENERAID 0 first
-- puts back the punches kept in CHECADAS_HC (CLS_RelojDataObject.CreaRegistrosRelojHistorico).
INSERT INTO dbTBCHECA (ID, CLAVE_TRABAJADOR, FECHA, fecha_origen, hora, tipo, descripcion, CLAVE_RELOJ, CLAVE_TURNO, CLAVE_TURNO_ORIGEN, autoriza, secuencia, clave_empresa)
SELECT ID, CLAVE_TRABAJADOR, FECHA, fecha_origen, hora, tipo, descripcion, CLAVE_RELOJ, CLAVE_TURNO, CLAVE_TURNO_ORIGEN, autoriza, secuencia, clave_empresa FROM CHECADAS_HC WHERE @REGENERAID = '0';
DELETE FROM CHECADAS_HC WHERE @REGENERAID = '0';
DELETE FROM dbTBCHECADAS;
INSERT INTO dbTBCHECADAS (CLAVE_TRABAJADOR, FECHA, fecha_entrada, hora_entrada, secuencia)
SELECT CLAVE_TRABAJADOR, FECHA, fecha_origen, hora, secuencia FROM dbTBCHECA WHERE tipo = 1 ORDER BY ID;
UPDATE dbTBCHECADAS SET
  fecha_salida = (SELECT MAX(s.FECHA) FROM dbTBCHECA s WHERE s.tipo = 2 AND s.CLAVE_TRABAJADOR = dbTBCHECADAS.CLAVE_TRABAJADOR AND s.secuencia = dbTBCHECADAS.secuencia),
  hora_salida = (SELECT MAX(s.hora) FROM dbTBCHECA s WHERE s.tipo = 2 AND s.CLAVE_TRABAJADOR = dbTBCHECADAS.CLAVE_TRABAJADOR AND s.secuencia = dbTBCHECADAS.secuencia);
