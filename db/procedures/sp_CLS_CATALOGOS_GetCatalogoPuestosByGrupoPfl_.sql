-- sp_CLS_CATALOGOS_GetCatalogoPuestosByGrupoPfl_ @LOGIN, @CLAVE_EMPRESA, @CLAVE_GRUPO (CLS_CATALOGOS.GetCatalogoPuestosByGrupoPfl): the positions of the company, or with '*' of
-- the group's companies.
SELECT DISTINCT cve10 AS CLAVE_PUESTO, txt6 AS nombre_puesto, cve10 || ' ' || txt6 AS clave_nombre FROM dbENC5 WHERE (@CLAVE_EMPRESA = '*' AND CLAVE_EMPRESA IN (SELECT cve153 FROM dbENC102 WHERE CLAVE_GRUPO = @CLAVE_GRUPO) OR CLAVE_EMPRESA = @CLAVE_EMPRESA) ORDER BY 1;
