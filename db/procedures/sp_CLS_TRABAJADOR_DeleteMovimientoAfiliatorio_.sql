-- sp_CLS_TRABAJADOR_DeleteMovimientoAfiliatorio_ @ID (CLS_TRABAJADOR.DeleteMovimientoAfiliatorio).
DELETE FROM dbMOVIMIENTOS WHERE ID = @ID;
