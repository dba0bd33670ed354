-- Moves to CHECADAS_HC every punch that repeats an earlier one (same worker, company, date, time
-- and type), leaving the first (CLS_RelojDataObject.DepurarRegistrosRelojHistorico).
INSERT INTO CHECADAS_HC (ID, CLAVE_TRABAJADOR, FECHA, fecha_origen, hora, tipo, descripcion, CLAVE_RELOJ, CLAVE_TURNO, CLAVE_TURNO_ORIGEN, autoriza, secuencia, clave_empresa)
SELECT ID, CLAVE_TRABAJADOR, FECHA, fecha_origen, hora, tipo, descripcion, CLAVE_RELOJ, CLAVE_TURNO, CLAVE_TURNO_ORIGEN, autoriza, secuencia, clave_empresa FROM dbTBCHECA t
WHERE t.ID > (SELECT MIN(d.ID) FROM dbTBCHECA d WHERE d.CLAVE_TRABAJADOR = t.CLAVE_TRABAJADOR AND d.clave_empresa = t.clave_empresa
              AND d.FECHA = t.FECHA AND d.hora = t.hora AND d.tipo = t.tipo);
DELETE FROM dbTBCHECA WHERE ID IN (SELECT ID FROM CHECADAS_HC);
