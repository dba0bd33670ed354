-- sp_CAL_GetAusentismosPorDias_ @fecha_i, @fecha_f, @TipoNomina, @CVEEMPRESA (MOD_TABLAS.SetVACACIONES): vacation days in the window.
SELECT A.cve146, A.cve146 AS CLAVE_TRABAJADOR, A.fha194, A.fha194 AS FECHA, A.fha194 AS fecha_inicial, A.fha194 AS fecha_final, A.tipo, A.tipo AS CLAVE_AUSENTISMO, A.clasificacion, A.duracion, A.PRIMA AS NUMPRIMA
FROM dbAUSENTISMOS A INNER JOIN dbENC77 E ON E.cve107 = A.cve146 INNER JOIN dbENC73 N ON E.num75 = N.NUM_DOC
WHERE E.cve340 = @CVEEMPRESA AND N.cve116 = @TipoNomina
  AND A.fha194 BETWEEN @fecha_i AND @fecha_f
  AND A.tipo = 'V'
ORDER BY A.cve146, A.fha194;
