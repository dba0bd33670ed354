-- sp_UTILERIA_ElimarDuplicados_de_RELOJ_ (RRReloj): of the clock's checks that repeat a worker's date, hour, type and clock, the first stays.
DELETE FROM dbTBCHECA WHERE EXISTS (SELECT 1 FROM dbTBCHECA C WHERE C.ID < dbTBCHECA.ID AND C.CLAVE_TRABAJADOR = dbTBCHECA.CLAVE_TRABAJADOR
  AND C.FECHA = dbTBCHECA.FECHA AND C.hora = dbTBCHECA.hora AND IFNULL(C.tipo, 0) = IFNULL(dbTBCHECA.tipo, 0) AND IFNULL(C.CLAVE_RELOJ, '') = IFNULL(dbTBCHECA.CLAVE_RELOJ, ''));
