-- sp_CAL_GetAusentismosPorIncapacidadesANTI_ @TipoNomina, @CVEEMPRESA (MOD_TABLAS.SetINCAPACIDADESANTI): sick leave paid ahead, after the current period.
SELECT A.cve146, A.cve146 AS CLAVE_TRABAJADOR, A.fha194, A.fha194 AS FECHA, A.fha194 AS fecha_inicial, A.fha194 AS fecha_final, A.tipo, A.tipo AS CLAVE_AUSENTISMO, A.clasificacion, A.duracion, A.PRIMA AS NUMPRIMA
FROM dbAUSENTISMOS A INNER JOIN dbENC77 E ON E.cve107 = A.cve146 INNER JOIN dbENC73 N ON E.num75 = N.NUM_DOC
WHERE E.cve340 = @CVEEMPRESA AND N.cve116 = @TipoNomina
  AND A.tipo = 'I'
  AND A.ANTICIPADA = 'SI' AND A.fha194 > (SELECT D.fha65 FROM dbENC46 T INNER JOIN dbDET46 D ON D.NUM_DOC = T.NUM_DOC AND D.cve64 = T.txt61 WHERE T.cve63 = N.cve116 AND T.CLAVE_EMPRESA = E.cve340)
ORDER BY A.cve146, A.fha194;
