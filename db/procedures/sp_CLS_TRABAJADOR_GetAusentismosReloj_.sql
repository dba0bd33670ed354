-- sp_CLS_TRABAJADOR_GetAusentismosReloj_ @CLAVE_TRABAJADOR, @CLAVE_EMPRESA (CLS_TRABAJADOR.GetAusentismosReloj): the worker's absences in
-- the company, a row a day.
SELECT ID, cve146 AS CLAVE_TRABAJADOR, fha194 AS fecha_ausentismo, tipo AS tipo_ausentismo, clasificacion, duracion
FROM dbAUSENTISMOS WHERE cve146 = @CLAVE_TRABAJADOR AND CLAVE_EMPRESA = @CLAVE_EMPRESA ORDER BY fha194;
