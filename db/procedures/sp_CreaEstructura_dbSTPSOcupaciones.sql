-- Creates the fixed catalog dbSTPSOcupaciones (CLS_dbSTPSOCUPACIONESDAL.CreaEstructura) where it is missing.
CREATE TABLE IF NOT EXISTS dbSTPSOcupaciones (ID INTEGER PRIMARY KEY, CLAVE TEXT, DESCRIPCION TEXT);
