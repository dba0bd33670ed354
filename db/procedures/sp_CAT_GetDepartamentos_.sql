-- sp_CAT_GetDepartamentos_ @CLAVE_EMPRESA, @CLAVE_DEPTO (CLS_GENERAL.GetCatDepartamentos): the company's departments (cve3 key, txt2 name,
-- cve4 cost center), or the one with the key ('' all); the account, supervisor and division NC610010's grid shows are not kept.
SELECT *, NULL AS txt3, cve4 AS centro, NULL AS supervisor, NULL AS division FROM dbENC2 WHERE CLAVE_EMPRESA = @CLAVE_EMPRESA AND @CLAVE_DEPTO IN ('', cve3) ORDER BY cve3;
