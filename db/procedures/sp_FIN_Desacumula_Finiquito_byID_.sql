-- sp_FIN_Desacumula_Finiquito_byID_ @ID_FINIQUITO (CLS_FINIQUITO.DesacumulaFiniquitos): the closed settlement is open again.
UPDATE dbFINIQUITOS SET CERRADO = 'NO' WHERE ID = @ID_FINIQUITO;
SELECT ID, CERRADO FROM dbFINIQUITOS WHERE ID = @ID_FINIQUITO;
