-- sp_CON_UpdateImprimeVencimientos_ @ID_VENCIMIENTO, @imprimir (CLS_CONTRATOS.ActualizaImprimeVencimientos): whether the proposed contract prints.
UPDATE dbVENCIMIENTOSCONTRATOS SET imprimir = @imprimir WHERE ID = @ID_VENCIMIENTO;
SELECT ID, imprimir FROM dbVENCIMIENTOSCONTRATOS WHERE ID = @ID_VENCIMIENTO;
