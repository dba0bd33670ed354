-- sp_GetEjerciciosEmpresa_ @CVEEMPRESA (CLS_CATALOGOS.GetEjerciciosEmpresa): the years of the company's payroll periods, the latest first.
SELECT DISTINCT D.EJERCICIO AS ejercicio FROM dbENC46 E INNER JOIN dbDET46 D ON D.NUM_DOC = E.NUM_DOC WHERE @CVEEMPRESA = '*' OR E.CLAVE_EMPRESA = @CVEEMPRESA ORDER BY 1 DESC;
