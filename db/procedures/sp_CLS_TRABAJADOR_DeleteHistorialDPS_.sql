-- sp_CLS_TRABAJADOR_DeleteHistorialDPS_ @ID (CLS_TRABAJADOR.DeleteMovimientoHistorialDepto, …Puesto, …Sucursal).
DELETE FROM dbHISTORIAL_DPS WHERE ID = @ID;
