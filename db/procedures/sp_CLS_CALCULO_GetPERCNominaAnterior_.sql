-- sp_CLS_CALCULO_GetPERCNominaAnterior_ @CLAVE_NOMINA, @fecha_inicio_periodo, @CVEEMPRESA (MOD_TABLAS.SetPERcNOMINaANTERIOR):
-- each worker's perceptions (concepts of type P) in the payroll type's period before the date.
SELECT N.CLAVE_TRABAJADOR, D.cve64 AS CLAVE_PERIODO, D.fha64 AS fecha_inicial, D.fha65 AS fecha_final, SUM(N.TOTAL) AS total
FROM dbTRABNOMI_ACT N INNER JOIN dbDET46 D ON D.cve64 = N.CLAVE_PERIODO INNER JOIN dbENC46 T ON T.NUM_DOC = D.NUM_DOC
  INNER JOIN dbENC49 C ON C.cve93 = N.CLAVE_CONCEPTO AND C.cve94 = 'P'
WHERE T.cve63 = @CLAVE_NOMINA AND T.CLAVE_EMPRESA = @CVEEMPRESA AND N.CLAVE_EMPRESA = @CVEEMPRESA
  AND D.fha65 = (SELECT MAX(D2.fha65) FROM dbDET46 D2 WHERE D2.NUM_DOC = T.NUM_DOC AND D2.fha65 < @fecha_inicio_periodo)
GROUP BY N.CLAVE_TRABAJADOR, D.cve64, D.fha64, D.fha65;
