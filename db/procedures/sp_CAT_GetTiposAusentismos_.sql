-- sp_CAT_GetTiposAusentismos_ @CLAVE_COMPANIA, @CLAVE_AUSE (CLS_GENERAL.GetCatTiposAusen): the company's absence types, or one; rubroest
-- is the statistic's position in NC660011's list, rubrodesc its name.
SELECT A.CLAVE_COMPANIA, C.txt204 AS nombre_compania, A.clave, A.descripcion, A.goce, A.modificasup, A.rubroest,
  CASE A.rubroest WHEN 1 THEN 'Faltas' WHEN 2 THEN 'Permisos' WHEN 3 THEN 'Castigos' WHEN 4 THEN 'Incapacidades' ELSE 'No Aplica' END AS rubrodesc,
  A.APLICA_VARIABLE, A.APLICA_PTU
FROM dbTIPOSAUSENTISMO A LEFT JOIN dbENC102 C ON C.cve153 = A.CLAVE_COMPANIA
WHERE A.CLAVE_COMPANIA = @CLAVE_COMPANIA AND (@CLAVE_AUSE = '' OR A.clave = @CLAVE_AUSE) ORDER BY A.clave;
