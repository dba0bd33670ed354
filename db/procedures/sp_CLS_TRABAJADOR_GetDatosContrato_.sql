-- sp_CLS_TRABAJADOR_GetDatosContrato_ @CLAVE_TRABAJADOR (CLS_TRABAJADOR.GetTrabajadorDatosContrato): the contract type of the worker's IMSS record.
SELECT imss.txt110 AS tipo_contrato
FROM dbENC77 kdx JOIN dbENC70 imss ON imss.NUM_DOC = kdx.num74
WHERE kdx.cve107 = @CLAVE_TRABAJADOR;
