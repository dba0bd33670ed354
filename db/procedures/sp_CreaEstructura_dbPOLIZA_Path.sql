-- Creates the fixed catalog dbPOLIZA_Path (CLS_dbPOLIZA_PATHDAL.CreaEstructura) where it is missing.
CREATE TABLE IF NOT EXISTS dbPOLIZA_Path (ID INTEGER PRIMARY KEY, CLAVE TEXT, DESCRIPCION TEXT);
