-- sp_CON_UpdateDuracionVencimientos_ @ID_VENCIMIENTO, @duracion, @fecha_final, @Generar (CLS_CONTRATOS.ActualizaDuracionVencimientos): the
-- proposed contract's days, last day and whether it is made.
UPDATE dbVENCIMIENTOSCONTRATOS SET duracion = @duracion, fecha_final = @fecha_final, generar = @Generar WHERE ID = @ID_VENCIMIENTO;
SELECT ID, duracion, fecha_final, generar FROM dbVENCIMIENTOSCONTRATOS WHERE ID = @ID_VENCIMIENTO;
