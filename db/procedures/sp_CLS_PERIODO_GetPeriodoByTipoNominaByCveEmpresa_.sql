-- sp_CLS_PERIODO_GetPeriodoByTipoNominaByCveEmpresa_ @TIPONOMINA, @CVEEMPRESA: the current period (txt61) of the company's payroll type.
SELECT V.* FROM vwCLS_PERIODO V INNER JOIN dbENC46 E ON E.txt61 = V.Clave AND E.cve63 = V.TipoNomina
WHERE E.cve63 = @TIPONOMINA AND E.CLAVE_EMPRESA = @CVEEMPRESA;
