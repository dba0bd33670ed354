-- sp_CLS_CATALOGOS_GetCatCentroCostoByGrupo_ @CLAVE_EMPRESA, @CLAVE, @CLAVE_GRUPO (CLS_CATALOGOS.GetCatCentroCostoByGrupo): the cost
-- centers of the company, or with '*' of the group's companies; all of them with '*' as @CLAVE, or the one named.
SELECT DISTINCT cve1, txt1 FROM dbENC1 WHERE (@CLAVE_EMPRESA = '*' AND CLAVE_EMPRESA IN (SELECT cve153 FROM dbENC102 WHERE CLAVE_GRUPO = @CLAVE_GRUPO) OR CLAVE_EMPRESA = @CLAVE_EMPRESA) AND (@CLAVE = '*' OR cve1 = @CLAVE) ORDER BY cve1;
