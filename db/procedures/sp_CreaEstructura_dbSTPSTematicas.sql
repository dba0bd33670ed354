-- Creates the fixed catalog dbSTPSTematicas (CLS_dbSTPSTEMATICASDAL.CreaEstructura) where it is missing.
CREATE TABLE IF NOT EXISTS dbSTPSTematicas (ID INTEGER PRIMARY KEY, CLAVE TEXT, DESCRIPCION TEXT);
