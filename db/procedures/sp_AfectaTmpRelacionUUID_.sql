-- sp_AfectaTmpRelacionUUID_ @TIPO, @OPERACION (CLS_CATALOGOS.AfectaTmpRelacionUUID): the temporary relation's receipts of the type replace
-- those of the same UUID in the receipts' relation (stamped or, with their cancellation date, cancelled); returns them.
DELETE FROM dbRELACIONUUID WHERE UUID IN (SELECT UUID FROM tmpRELACIONUUID WHERE TIPO = @TIPO);
INSERT INTO dbRELACIONUUID SELECT * FROM tmpRELACIONUUID WHERE TIPO = @TIPO;
SELECT * FROM tmpRELACIONUUID WHERE TIPO = @TIPO ORDER BY EMPRESA, PERIODO, EMPLEADO;
