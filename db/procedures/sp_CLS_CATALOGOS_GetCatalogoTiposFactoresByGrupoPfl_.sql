-- sp_CLS_CATALOGOS_GetCatalogoTiposFactoresByGrupoPfl_ @LOGIN, @CLAVE_EMPRESA, @CLAVE_GRUPO (CLS_CATALOGOS.GetCatalogoTiposFactoresByGrupoPfl): the integration factor types of the company, or with '*' of
-- the group's companies.
SELECT DISTINCT cve6 AS CLAVE_FACTOR, txt4 AS nombre_factor FROM dbENC4 WHERE (@CLAVE_EMPRESA = '*' AND CLAVE_EMPRESA IN (SELECT cve153 FROM dbENC102 WHERE CLAVE_GRUPO = @CLAVE_GRUPO) OR CLAVE_EMPRESA = @CLAVE_EMPRESA) ORDER BY 1;
