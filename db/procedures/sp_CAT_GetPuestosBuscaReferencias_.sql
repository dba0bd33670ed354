-- sp_CAT_GetPuestosBuscaReferencias_ @CLAVE_EMPRESA, @CLAVE_DEPTO, @CLAVE_PUESTO (CLS_GENERAL.GetCatPuestosBuscaReferencias, NC620011): VALOR NO when a
-- worker of the company holds the position in the department (it may not move to another), else SI.
SELECT CASE WHEN EXISTS (SELECT 1 FROM dbENC77 WHERE cve340 = @CLAVE_EMPRESA AND cve109 = @CLAVE_DEPTO AND cve110 = @CLAVE_PUESTO) THEN 'NO' ELSE 'SI' END AS VALOR;
