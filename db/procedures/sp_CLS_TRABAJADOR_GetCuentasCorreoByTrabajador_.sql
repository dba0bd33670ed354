-- sp_CLS_TRABAJADOR_GetCuentasCorreoByTrabajador_ @CLAVE_TRABAJADOR (CLS_TRABAJADOR.GetCuentasCorreoByTrabajador_): the worker's name
-- and mail accounts.
SELECT T.txt93 || ' ' || T.txt91 || ' ' || T.txt92 AS NOMBRE, C.CORREO_ELECTRONICO FROM dbENC77 T INNER JOIN dbTRABCORREO C ON C.CLAVE_TRABAJADOR = T.cve107
WHERE T.cve107 = @CLAVE_TRABAJADOR;
