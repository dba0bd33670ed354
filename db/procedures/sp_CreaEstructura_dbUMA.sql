-- Creates the fixed catalog dbUMA (CLS_dbUMADAL.CreaEstructura) where it is missing.
CREATE TABLE IF NOT EXISTS dbUMA (ID INTEGER PRIMARY KEY, CLAVE TEXT, DESCRIPCION TEXT);
