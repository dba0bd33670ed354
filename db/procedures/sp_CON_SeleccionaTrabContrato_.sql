-- sp_CON_SeleccionaTrabContrato_ @CLAVE_TRABAJADOR, @IDCONT, @BORRA, @CVEDOC (CLS_CONTRATOS.CargaTrabajadoresContrato): the worker's contract
-- chosen to print with the document, after the earlier choice when BORRA is S; the number of contracts chosen.
DELETE FROM rptCONTRATOS WHERE @BORRA = 'S';
INSERT INTO rptCONTRATOS (CLAVE_TRABAJADOR, ID_CONTRATO, CLAVE_CONTRATO) VALUES (@CLAVE_TRABAJADOR, @IDCONT, @CVEDOC);
SELECT COUNT(*) FROM rptCONTRATOS;
