-- sp_CLS_CATALOGOS_GetCatalogoRegistrosPatronalesByGrupoPfl_ @LOGIN, @CLAVE_EMPRESA, @CLAVE_GRUPO (CLS_CATALOGOS.GetCatalogoRegistrosPatronalesByGrupoPfl): the employer registrations of the branches of the company, or with '*' of
-- the group's companies.
SELECT DISTINCT txt163 AS registro_patronal, txt163 || ' ' || txt12 AS descripcion_registro FROM dbENC7 WHERE (@CLAVE_EMPRESA = '*' AND cve349 IN (SELECT cve153 FROM dbENC102 WHERE CLAVE_GRUPO = @CLAVE_GRUPO) OR cve349 = @CLAVE_EMPRESA) ORDER BY 1;
