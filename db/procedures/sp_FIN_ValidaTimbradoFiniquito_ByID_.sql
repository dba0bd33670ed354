-- sp_FIN_ValidaTimbradoFiniquito_ByID_ @ID_FINIQUITO (CLS_FINIQUITO.ValidaTimbradoFiniquito): PROCEDE 1 while the settlement is not stamped.
SELECT CASE WHEN COALESCE(FOLIOUUID, '') = '' THEN 1 ELSE 0 END AS PROCEDE FROM dbFINIQUITOS WHERE ID = @ID_FINIQUITO;
