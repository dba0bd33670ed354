-- sp_GetEjercicioParamsProy_ (CLS_GENERAL.GetEjercicioParamsProy; no screen calls it, NC410012 reads sp_CLS_PARAMETROS_GetEjercicioParamsProy_):
-- the fiscal years (EJERCICIO) that hold a projection.
SELECT DISTINCT EJERCICIO FROM dbPARAMETROS_PROY ORDER BY EJERCICIO;
