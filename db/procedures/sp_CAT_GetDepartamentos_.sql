-- sp_CAT_GetDepartamentos_ @CLAVE_EMPRESA, @CLAVE_DEPTO (CLS_GENERAL.GetCatDepartamentos): the company's departments (cve3 key, txt2 name,
-- also as descripcion, which NC620010's list shows; cve4 cost center, also as centro), or the one with the key ('' all), with what NC610011
-- keeps of each ('' where none), and the supervisor's and division's names NC610010's grid shows.
SELECT D.NUM_DOC, D.cve3, D.txt2, D.CLAVE_EMPRESA, D.cve4, D.CVE_CATEGORIA, D.txt2 AS descripcion, IFNULL(D.txt3, '') AS txt3, D.cve4 AS centro,
  IFNULL(D.cve_division, '') AS cve_division, IFNULL(D.clave_supervisor, '') AS clave_supervisor, IFNULL(D.conceptos, '') AS conceptos,
  IFNULL(D.FACTOR_SD, 0) AS FACTOR_SD, IFNULL(D.CVE_CATEGORIA, '') AS CVE_CATEGORIADEPTO, T.txt93 || ' ' || T.txt91 || ' ' || T.txt92 AS supervisor,
  V.DESCRIPCION AS division
FROM dbENC2 D LEFT JOIN dbENC77 T ON T.cve107 = D.clave_supervisor LEFT JOIN dbDIVISIONES V ON V.CLAVE_EMPRESA = D.CLAVE_EMPRESA AND V.CLAVE = D.cve_division
WHERE D.CLAVE_EMPRESA = @CLAVE_EMPRESA AND @CLAVE_DEPTO IN ('', D.cve3) ORDER BY D.cve3;
