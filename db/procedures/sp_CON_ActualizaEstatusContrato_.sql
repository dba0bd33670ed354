-- sp_CON_ActualizaEstatusContrato_ @CLAVE_TRABAJADOR, @ID_ANT, @ID_ACT (CLS_CONTRATOS.ActualizaEstatusContratos): the contract ID_ACT is the
-- worker's in force instead of the others, ID_ANT the one in force before among them; the worker's contracts.
UPDATE dbTRAHISCO SET estatus = CASE WHEN ID = @ID_ACT THEN 1 ELSE 0 END WHERE CLAVE_TRABAJADOR = @CLAVE_TRABAJADOR;
SELECT ID, CLAVE_CONTRATO, estatus FROM dbTRAHISCO WHERE CLAVE_TRABAJADOR = @CLAVE_TRABAJADOR ORDER BY ID DESC;
