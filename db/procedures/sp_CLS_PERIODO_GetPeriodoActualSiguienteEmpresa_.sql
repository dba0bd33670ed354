-- sp_CLS_PERIODO_GetPeriodoActualSiguienteEmpresa_ @TIPONOMINA, @CVEEMPRESA: the first period of the company's payroll type
-- that starts after the current one (txt61) ends.
SELECT V.* FROM vwCLS_PERIODO V INNER JOIN dbENC46 E ON E.cve63 = V.TipoNomina INNER JOIN vwCLS_PERIODO A ON A.Clave = E.txt61 AND A.TipoNomina = E.cve63
WHERE E.cve63 = @TIPONOMINA AND E.CLAVE_EMPRESA = @CVEEMPRESA AND V.FechaInicial > A.FechaFinal ORDER BY V.FechaInicial LIMIT 1;
