-- sp_CAP_AddIncapacidad_ @CLAVE_TRABAJADOR, @fecha_i, @fecha_f, @duracion, @tipo, @clasificacion, @nota, @folio, @CLAVE_RAMA, @CLAVE_RIESGO,
-- @CLAVE_SECUELA, @CLAVE_EMPRESA, @ANTICIPADAS, @PERIODO (CLS_AUSENTISMO.InsertIncapacidad): the incapacity, and each of its days as an
-- absence of type I.
INSERT INTO dbINCAPACIDADES (CLAVE_EMPRESA, CLAVE_TRABAJADOR, numero_incapacidad, fecha_inicial, fecha_final, duracion, tipo, clasificacion, nota, CLAVE_RAMA,
  CLAVE_RIESGO, CLAVE_SECUELA, anticipadas, periodo)
VALUES (@CLAVE_EMPRESA, @CLAVE_TRABAJADOR, @folio, @fecha_i, @fecha_f, @duracion, COALESCE(NULLIF(@tipo, ''), 'I'), @clasificacion, @nota, @CLAVE_RAMA, @CLAVE_RIESGO, @CLAVE_SECUELA,
  @ANTICIPADAS, @PERIODO);
WITH RECURSIVE d(fecha) AS (SELECT date(@fecha_i) UNION ALL SELECT date(fecha, '+1 day') FROM d WHERE fecha < date(@fecha_f))
INSERT INTO dbAUSENTISMOS (CLAVE_EMPRESA, cve146, fha194, tipo, clasificacion, duracion, ANTICIPADA)
SELECT @CLAVE_EMPRESA, @CLAVE_TRABAJADOR, fecha || ' 00:00:00', 'I', substr(@clasificacion, 1, 1), 1, @ANTICIPADAS FROM d;
