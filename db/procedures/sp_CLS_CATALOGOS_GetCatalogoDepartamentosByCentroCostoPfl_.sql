-- sp_CLS_CATALOGOS_GetCatalogoDepartamentosByCentroCostoPfl_ @LOGIN, @CLAVE_EMPRESA, @CLAVE_CENTRO
-- (CLS_CATALOGOS.GetCatalogoDepartamentosByCentroCostoPfl): the company's departments of the cost center.
SELECT cve3 AS CLAVE_DEPTO, txt2 AS nombre_depto, cve4 AS clave_centro FROM dbENC2 WHERE CLAVE_EMPRESA = @CLAVE_EMPRESA AND cve4 = @CLAVE_CENTRO ORDER BY cve3;
