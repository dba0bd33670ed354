-- sp_CLS_TRABAJADOR_ExitFiniquitoenLinea_ @ID_FINIQUITO, @USUARIO (CLS_TRABAJADOR.ExitFiniquitoenLinea): the user no longer holds the settlement.
DELETE FROM dbFINIENLINEA WHERE ID = @ID_FINIQUITO AND LOGIN = @USUARIO;
