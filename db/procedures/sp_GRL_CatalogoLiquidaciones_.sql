-- sp_GRL_CatalogoLiquidaciones_ (CLS_CATALOGOS.GetCatalogoLiquidaciones): the settlement types and what each pays.
SELECT CLAVE_FINIQUITO, descripcion, dias_fijos, meses_fijos, importe_fijo, dias_var, meses_var, importe_var, prima_antiguedad FROM dbLIQUIDACIONES ORDER BY CLAVE_FINIQUITO;
