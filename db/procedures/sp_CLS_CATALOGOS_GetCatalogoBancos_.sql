-- sp_CLS_CATALOGOS_GetCatalogoBancos_ (CLS_CATALOGOS.GetCatalogoBancos, NC560011, NC100010): the banks the payroll is paid through (clave, nombre).
SELECT clave, nombre FROM dbCAT_BANCOS ORDER BY clave;
