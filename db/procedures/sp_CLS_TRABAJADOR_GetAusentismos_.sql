-- sp_CLS_TRABAJADOR_GetAusentismos_ @CLAVE_TRABAJADOR (CLS_TRABAJADOR.GetAusentismos): the worker's absences, a row a day.
SELECT cve146 AS CLAVE_TRABAJADOR, fha194 AS fecha_ausentismo, tipo AS tipo_ausentismo, clasificacion, duracion
FROM dbAUSENTISMOS WHERE cve146 = @CLAVE_TRABAJADOR ORDER BY fha194;
