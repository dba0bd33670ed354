-- sp_CPT_GetMovimientosMaestrosID_ @IDREG (CLS_GENERAL.GetMovimientosMaestrosID): one class's hours captured.
SELECT ID, CLAVE_CLASE, NUM_HORAS, COSTO, TOTAL FROM dbCAPTURASMAESTROS WHERE ID = @IDREG;
