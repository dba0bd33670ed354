-- sp_CLS_FINIQUITO_UpdateFiniquitoDetalle_ (CLS_FINIQUITO.UpdateFiniquitoDetalle): a concept line of the settlement, its part not exempt
-- taxed.
INSERT INTO dbFINIQUITOSDET (ID_FINIQUITO, CLAVE_CONCEPTO, CAP1, CAP2, CAP3, TOTAL, EXENTO, GRAVADO, CAPTURADO, ID_PRESTAMO)
VALUES (@ID_FINIQUITO, @CLAVE_CONCEPTO, @cap1, @cap2, @cap3, @total, @exento, @total - @exento, @capturado, @ID_PRESTAMO);
