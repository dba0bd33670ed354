-- The suite's tables, in their plainest form, for the SQL Server stand-in (stubs/SqlServer):
-- every database (Initial Catalog) is created from this file, then db/data.sql.
-- Dates are stored as text 'yyyy-MM-dd HH:mm:ss'.

-- Users (Pass database): CLS_USUARIO.
CREATE TABLE USUARIOS (LOGIN VARCHAR(20) PRIMARY KEY, PASSWORD VARCHAR(20), INICIALES VARCHAR(5), NOMBRE VARCHAR(60), PERMISO VARCHAR(20));
