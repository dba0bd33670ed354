-- sp_CLS_CATALOGOS_GetCatalogoCentrosCostoByEmpresa_ @CLAVE_EMPRESA (CLS_CATALOGOS.GetCatalogoCentrosCostoByEmpresa): the company's cost centers.
SELECT cve1 AS CLAVE_CENTRO, txt1 AS nombre_centro FROM dbENC1 WHERE CLAVE_EMPRESA = @CLAVE_EMPRESA ORDER BY cve1;
