-- sp_CLS_CATALOGOS_GetCatalogoDepartamentosPfl_ @LOGIN, @CLAVE_EMPRESA (CLS_CATALOGOS.GetCatalogoDepartamentosPfl): the company's departments.
SELECT cve3 AS CLAVE_DEPTO, txt2 AS nombre_depto, cve4 AS clave_centro, cve3 || ' ' || txt2 AS clave_nombre FROM dbENC2 WHERE CLAVE_EMPRESA = @CLAVE_EMPRESA ORDER BY cve3;
