-- sp_CLS_CATALOGOS_GetCatalogoDepartamentosByGruposPfl_ @LOGIN, @CLAVE_EMPRESA, @CLAVE_GRUPO (CLS_CATALOGOS.GetCatalogoDepartamentosByGruposPfl): the departments of the company, or with '*' of
-- the group's companies.
SELECT DISTINCT cve3 AS CLAVE_DEPTO, txt2 AS nombre_depto, cve3 || ' ' || txt2 AS clave_nombre FROM dbENC2 WHERE (@CLAVE_EMPRESA = '*' AND CLAVE_EMPRESA IN (SELECT cve153 FROM dbENC102 WHERE CLAVE_GRUPO = @CLAVE_GRUPO) OR CLAVE_EMPRESA = @CLAVE_EMPRESA) ORDER BY 1;
