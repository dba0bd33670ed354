-- Creates the fixed catalog dbDEMCONFIG (CLS_dbDEMCONFIGDAL.CreaEstructura) where it is missing, as db/schema.sql has it.
CREATE TABLE IF NOT EXISTS dbDEMCONFIG (ID INTEGER PRIMARY KEY, renglon INT, CLAVE_CONCEPTO VARCHAR(10), gravado_exento VARCHAR(1));
