-- sp_CAT_GetMunicipiosByEntidadesFed_ @CLAVE_ENTIDAD (CLS_GENERAL.GetCatMunicipioByEntidad, NC720011): the federal entity's municipalities, each once.
SELECT DISTINCT E.clave, M.desmun AS MUNICIPIO FROM dbCPMUNICIPIOS M INNER JOIN dbENC194 E ON E.abreviacion = M.abreviacion
WHERE E.clave = @CLAVE_ENTIDAD ORDER BY M.desmun;
