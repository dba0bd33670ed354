-- sp_CLS_FINIQUITO_DeleteFiniquitoDetalle_ @ID_FINIQUITO (CLS_FINIQUITO.UpdateFiniquitoDetalle): the settlement's concept lines go,
-- before they are written again.
DELETE FROM dbFINIQUITOSDET WHERE ID_FINIQUITO = @ID_FINIQUITO;
