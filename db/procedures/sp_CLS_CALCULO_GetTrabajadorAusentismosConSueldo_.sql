-- sp_CLS_CALCULO_GetTrabajadorAusentismosConSueldo_ @CLAVE_TRABAJADOR, @fecha_i, @fecha_f (MOD_TABLAS.SetAUSENTISMOsConSueldoIndividual): one worker's absences with pay.
SELECT A.cve146, A.cve146 AS CLAVE_TRABAJADOR, A.fha194, A.fha194 AS FECHA, A.fha194 AS fecha_inicial, A.fha194 AS fecha_final, A.tipo, A.tipo AS CLAVE_AUSENTISMO, A.clasificacion, A.duracion, A.PRIMA AS NUMPRIMA
FROM dbAUSENTISMOS A INNER JOIN dbENC77 E ON E.cve107 = A.cve146 INNER JOIN dbENC73 N ON E.num75 = N.NUM_DOC
WHERE A.cve146 = @CLAVE_TRABAJADOR
  AND A.fha194 BETWEEN @fecha_i AND @fecha_f
  AND A.tipo = 'C'
ORDER BY A.cve146, A.fha194;
