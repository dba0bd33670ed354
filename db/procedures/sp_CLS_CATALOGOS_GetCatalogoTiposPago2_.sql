-- sp_CLS_CATALOGOS_GetCatalogoTiposPago2_ (CLS_CATALOGOS.GetCatalogoTiposPago2): TODOS, then the ways the workers are paid.
SELECT 'TODOS' AS descripcion UNION ALL SELECT DISTINCT TIPO_PAGO FROM dbENC73 WHERE TIPO_PAGO IS NOT NULL;
