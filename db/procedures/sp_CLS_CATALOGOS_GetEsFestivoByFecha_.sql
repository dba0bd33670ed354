-- sp_CLS_CATALOGOS_GetEsFestivoByFecha_ @DIA, @MES (CLS_CATALOGOS.GetEsFestivoByFecha, NC100010): the holidays on the day and month.
SELECT ID, DESCRIPCION FROM dbFESTIVOS WHERE DIA = @DIA AND MES = @MES;
