-- sp_CLS_CATALOGOS_GetCatEmpresasByGrupo_ @CLAVE_EMPRESA, @CLAVE_GRUPO (CLS_CATALOGOS.GetCatEmpresasByGrupo): the company, or with '*'
-- the group's companies.
SELECT cve153, txt204 FROM dbENC102 WHERE (@CLAVE_EMPRESA = '*' AND CLAVE_GRUPO = @CLAVE_GRUPO) OR cve153 = @CLAVE_EMPRESA ORDER BY cve153;
