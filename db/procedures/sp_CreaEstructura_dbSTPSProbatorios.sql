-- Creates the fixed catalog dbSTPSProbatorios (CLS_dbSTPSOPROBATORIOSDAL.CreaEstructura) where it is missing.
CREATE TABLE IF NOT EXISTS dbSTPSProbatorios (ID INTEGER PRIMARY KEY, CLAVE TEXT, DESCRIPCION TEXT);
