-- sp_CLS_CATALOGOS_GetCatDivisionesByGrupo_ @CLAVE_EMPRESA, @CLAVE, @CLAVE_GRUPO (CLS_CATALOGOS.GetCatDivisionesByGrupo): the divisions
-- of the company, or with '*' of the group's companies; all of them with '*' as @CLAVE, or the one named.
SELECT DISTINCT CLAVE, DESCRIPCION FROM dbDIVISIONES WHERE (@CLAVE_EMPRESA = '*' AND CLAVE_EMPRESA IN (SELECT cve153 FROM dbENC102 WHERE CLAVE_GRUPO = @CLAVE_GRUPO) OR CLAVE_EMPRESA = @CLAVE_EMPRESA) AND (@CLAVE = '*' OR CLAVE = @CLAVE) ORDER BY CLAVE;
