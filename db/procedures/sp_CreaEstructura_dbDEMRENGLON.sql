-- Creates the fixed catalog dbDEMRENGLON (CLS_dbDEMRENGLONDAL.CreaEstructura) where it is missing, as db/schema.sql has it.
CREATE TABLE IF NOT EXISTS dbDEMRENGLON (ID INTEGER PRIMARY KEY, renglon INT, descripcion VARCHAR(100));
