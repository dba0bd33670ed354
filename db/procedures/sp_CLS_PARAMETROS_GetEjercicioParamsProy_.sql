-- sp_CLS_PARAMETROS_GetEjercicioParamsProy_ @TIPO, @EJERCICIO, @ACTUAL (CLS_PARAMETROS.GetEjercicioParamsProy, NC410012): the fiscal years
-- (EJERCICIO) a projection may be kept for: those with one and the current year.
SELECT @ACTUAL AS EJERCICIO UNION SELECT DISTINCT EJERCICIO FROM dbPARAMETROS_PROY ORDER BY EJERCICIO;
