-- sp_CAT_GetMateriales_ @CLAVE_EMPRESA, @CLAVE_MATERIAL (CLS_GENERAL.GetCatMateriales): the company's materials lent to workers, or one.
SELECT M.id, M.CLAVE_COMPANIA, C.txt204 AS nombre_compania, M.clave, M.nombre, M.costo FROM dbMATERIALES M LEFT JOIN dbENC102 C ON C.cve153 = M.CLAVE_COMPANIA
WHERE M.CLAVE_COMPANIA = @CLAVE_EMPRESA AND (@CLAVE_MATERIAL = '' OR M.clave = @CLAVE_MATERIAL) ORDER BY M.clave;
