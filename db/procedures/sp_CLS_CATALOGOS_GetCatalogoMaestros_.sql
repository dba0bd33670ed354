-- sp_CLS_CATALOGOS_GetCatalogoMaestros_ @CLAVE_EMPRESA, @TIPO_NOMINA (CLS_CATALOGOS.GetCatalogoMaestros): the workers of the company's payroll
-- type that have classes (dbCLASESMAESTROS).
SELECT DISTINCT E.cve107 AS Clave_Maestro, E.txt91 || ' ' || E.txt92 || ' ' || E.txt93 AS nombre_completo
FROM dbCLASESMAESTROS M INNER JOIN dbENC77 E ON E.cve107 = M.CLAVE_MAESTRO AND E.cve340 = M.CLAVE_EMPRESA INNER JOIN dbENC73 P ON E.num75 = P.NUM_DOC
WHERE M.CLAVE_EMPRESA = @CLAVE_EMPRESA AND P.cve116 = @TIPO_NOMINA ORDER BY E.cve107;
