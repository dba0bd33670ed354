-- sp_CLS_CATALOGOS_GetCatalogoCompaniasByGrupoPfl_ @LOGIN, @CLAVE_GRUPO, @TODOS (CLS_CATALOGOS.GetCatalogoCompaniasByGrupoPfl):
-- '*' (all the group's companies) unless @TODOS is given, then the group's companies.
SELECT '*' AS CLAVE_COMPANIA, 'TODAS' AS descripcion_compania WHERE @TODOS = ''
UNION ALL SELECT cve153, txt204 FROM dbENC102 WHERE CLAVE_GRUPO = @CLAVE_GRUPO;
