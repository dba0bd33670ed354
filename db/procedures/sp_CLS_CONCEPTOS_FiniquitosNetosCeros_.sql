-- sp_CLS_CONCEPTOS_FiniquitosNetosCeros_ @ID (CLS_FINIQUITO.FiniquitosNetosEnCeros): the settlement's lines that come to nothing (no
-- amount, no capture) go.
DELETE FROM dbFINIQUITOSDET WHERE ID_FINIQUITO = @ID AND IFNULL(TOTAL, 0) = 0 AND IFNULL(CAP1, 0) = 0 AND IFNULL(CAP2, 0) = 0
  AND IFNULL(CAP3, 0) = 0 AND IFNULL(CAPTURADO, 0) = 0;
