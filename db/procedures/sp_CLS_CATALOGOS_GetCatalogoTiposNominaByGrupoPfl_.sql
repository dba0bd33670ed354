-- sp_CLS_CATALOGOS_GetCatalogoTiposNominaByGrupoPfl_ @LOGIN, @CLAVE_EMPRESA, @CLAVE_GRUPO (CLS_CATALOGOS.GetCatalogoTiposNominaByGrupoPfl): the payroll types of the company, or with '*' of
-- the group's companies.
SELECT DISTINCT cve63 AS CLAVE_NOMINA, txt60 AS descripcion FROM dbENC46 WHERE (@CLAVE_EMPRESA = '*' AND CLAVE_EMPRESA IN (SELECT cve153 FROM dbENC102 WHERE CLAVE_GRUPO = @CLAVE_GRUPO) OR CLAVE_EMPRESA = @CLAVE_EMPRESA) ORDER BY 1;
