-- sp_CAT_GetTipoFacPuestos_ @CLAVE_EMPRESA (CLS_GENERAL.GetCatTipoFactor, NC620011, NC890011): the company's integration factor types.
SELECT cve6, cve6 || ' - ' || txt4 AS descripcion FROM dbENC4 WHERE CLAVE_EMPRESA = @CLAVE_EMPRESA ORDER BY cve6;
