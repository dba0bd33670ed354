-- sp_CAT_GetTiposAusentismos_ @CLAVE_COMPANIA, @CLAVE_AUSE (CLS_GENERAL.GetCatTiposAusen): the company's absence types, or one.
SELECT A.CLAVE_COMPANIA, C.txt204 AS nombre_compania, A.clave, A.descripcion, A.goce, A.modificasup, A.rubrodesc, A.APLICA_VARIABLE
FROM dbTIPOSAUSENTISMO A LEFT JOIN dbENC102 C ON C.cve153 = A.CLAVE_COMPANIA
WHERE A.CLAVE_COMPANIA = @CLAVE_COMPANIA AND (@CLAVE_AUSE = '' OR A.clave = @CLAVE_AUSE) ORDER BY A.clave;
