-- sp_CAP_AfectaNominaBaja_ @CLAVE_TRABAJADOR, @OPERACION, @FECHABAJA (CLS_GENERAL.AfectaNominaBaja, CTRL_BAJAS): on a worker's termination, operation 0
-- deletes his lines of the current payroll calculation, 1 keeps them.
DELETE FROM dbTRABNOMI_ACT WHERE CLAVE_TRABAJADOR = @CLAVE_TRABAJADOR AND @OPERACION = 0;
