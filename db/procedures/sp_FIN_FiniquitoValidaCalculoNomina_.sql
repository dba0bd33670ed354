-- sp_FIN_FiniquitoValidaCalculoNomina_ @CLAVE_TRABAJADOR (NC620010_01.ValidaCalculoNomina_): 1 when the worker has results calculated
-- in a period still open, which the settlement would pay twice.
SELECT CASE WHEN EXISTS (SELECT 1 FROM dbTRABNOMI_ACT T INNER JOIN dbDET46 P ON P.cve64 = T.CLAVE_PERIODO
  WHERE T.CLAVE_TRABAJADOR = @CLAVE_TRABAJADOR AND P.txt388 = 'ABIERTO' AND IFNULL(T.TOTAL, 0) <> 0) THEN 1 ELSE 0 END;
