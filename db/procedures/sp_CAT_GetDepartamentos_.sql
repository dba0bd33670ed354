-- sp_CAT_GetDepartamentos_ @CLAVE_EMPRESA, @CLAVE_DEPTO (CLS_GENERAL.GetCatDepartamentos): the company's departments (cve3 key, txt2 name,
-- also as descripcion, which NC620010's list shows; cve4 cost center), or the one with the key ('' all); the account, supervisor and
-- division NC610010's grid shows are not kept.
SELECT *, txt2 AS descripcion, NULL AS txt3, cve4 AS centro, NULL AS supervisor, NULL AS division FROM dbENC2 WHERE CLAVE_EMPRESA = @CLAVE_EMPRESA AND @CLAVE_DEPTO IN ('', cve3) ORDER BY cve3;
