-- sp_CLS_CATALOGOS_GetCatalogoTiposNominaNomiExcelPfl_ @LOGIN, @CLAVE_EMPRESA, @TODOS (CLS_CATALOGOS.GetCatalogoTiposNominaNomiExcelPfl):
-- the company's payroll types, after TODOS when @TODOS is 'T'.
SELECT 'TODOS' AS CLAVE_NOMINA, 'TODOS' AS descripcion WHERE @TODOS = 'T'
UNION ALL SELECT cve63, txt60 FROM dbENC46 WHERE CLAVE_EMPRESA = @CLAVE_EMPRESA;
