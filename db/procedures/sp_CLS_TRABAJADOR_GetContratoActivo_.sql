-- sp_CLS_TRABAJADOR_GetContratoActivo_ @CLAVE_TRABAJADOR (CLS_TRABAJADOR.GetContratoActivo, NC100010): the worker's latest contract.
SELECT fecha_inicial, fecha_final, tipo_contrato FROM dbTRAHISCO WHERE CLAVE_TRABAJADOR = @CLAVE_TRABAJADOR ORDER BY fecha_inicial DESC LIMIT 1;
