-- sp_GetTmpRelacionUUID_ (CLS_CATALOGOS.GetTmpRelacionUUID): the temporary relation of stamped receipts.
SELECT * FROM tmpRELACIONUUID ORDER BY EMPRESA, PERIODO, EMPLEADO;
