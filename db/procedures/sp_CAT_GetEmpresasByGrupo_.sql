-- sp_CAT_GetEmpresasByGrupo_ @CLAVE_COMPANIA, @CLAVE_GRUPO, @USUARIO (CLS_GENERAL.GetCatEmpresasByGrupo, NC560010): the company, or with '*' the
-- group's companies (cve153, txt204, txt205).
SELECT cve153, txt204, txt205 FROM dbENC102 WHERE (@CLAVE_COMPANIA = '*' AND CLAVE_GRUPO = @CLAVE_GRUPO) OR cve153 = @CLAVE_COMPANIA ORDER BY cve153;
