-- sp_CAT_GetDepartamentos_ @CLAVE_EMPRESA, @CLAVE_DEPTO (CLS_GENERAL.GetCatDepartamentos): the company's departments (cve3 key, txt2 name,
-- cve4 cost center), or the one with the key ('' all).
SELECT * FROM dbENC2 WHERE CLAVE_EMPRESA = @CLAVE_EMPRESA AND @CLAVE_DEPTO IN ('', cve3) ORDER BY cve3;
