-- sp_CLS_PERIODO_GetPeriodoByClave_ @CLAVE_PERIODO (CLS_PERIODO.GetPeriodoByClave): the period, a column a property.
SELECT * FROM vwCLS_PERIODO WHERE Clave = @CLAVE_PERIODO;
