-- sp_CLS_FINIQUITO_CloseFiniquito_ @ID_FINIQUITO, @fecha_aplicacion (CLS_FINIQUITO.Close): the settlement is closed on its application
-- date.
UPDATE dbFINIQUITOS SET CERRADO = 'SI', FECHA_APLICACION = @fecha_aplicacion WHERE ID = @ID_FINIQUITO;
