-- sp_CAT_GetDeptosCCostos_ @CLAVE_EMPRESA (CLS_GENERAL.GetCatDeptosCCostos, NC610011): the cost centers a department of the company may take.
SELECT cve1, cve1 || ' - ' || txt1 AS descripcion FROM dbENC1 WHERE CLAVE_EMPRESA = @CLAVE_EMPRESA ORDER BY cve1;
