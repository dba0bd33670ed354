-- sp_FIN_ValidaCierre_ @ID_FINIQUITO (CLS_FINIQUITO.ValidaCierreFiniquito): CERRADO SI once the settlement is closed.
SELECT ID, CERRADO FROM dbFINIQUITOS WHERE ID = @ID_FINIQUITO;
