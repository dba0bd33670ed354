-- sp_CLS_CATALOGOS_GetCatalogoPuestosPfl_ @LOGIN, @CLAVE_EMPRESA (CLS_CATALOGOS.GetCatalogoPuestosPfl): the company's positions by department.
SELECT cve10 AS CLAVE_PUESTO, CLAVE_DEPTO AS clave_depto, txt6 AS nombre_puesto, cve10 || ' ' || txt6 AS clave_nombre FROM dbENC5 WHERE CLAVE_EMPRESA = @CLAVE_EMPRESA ORDER BY cve10;
