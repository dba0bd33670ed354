-- sp_CLS_PERIODO_GetPeriodoByFechaEmpresa_ @TIPONOMINA, @FECHA, @CVEEMPRESA: the period of the company's payroll type that holds the date
-- (its day, whatever the time).
SELECT V.* FROM vwCLS_PERIODO V INNER JOIN dbDET46 D ON D.cve64 = V.Clave INNER JOIN dbENC46 E ON E.NUM_DOC = D.NUM_DOC
WHERE E.cve63 = @TIPONOMINA AND E.CLAVE_EMPRESA = @CVEEMPRESA AND date(@FECHA) BETWEEN date(V.FechaInicial) AND date(V.FechaFinal);
