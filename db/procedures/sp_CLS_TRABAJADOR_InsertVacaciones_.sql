-- sp_CLS_TRABAJADOR_InsertVacaciones_ @CLAVE_TRABAJADOR, @FECHA, @DURACION, @D1, @D2, @ANTIGUEDAD, @CLAVE_EMPRESA, @ANTICIPADAS, @PERIODO, @SALDO,
-- @CANCELA_DIAS, @PAGODE (CLS_TRABAJADOR.InsertVacaciones): the vacation, to its last day, and its days (the rest days D1, D2 left out) as
-- absences of type V.
WITH RECURSIVE d(fecha, n) AS (SELECT date(@FECHA), 0 UNION ALL SELECT date(fecha, '+1 day'), n + 1 FROM d WHERE n < @DURACION * 3 + 14),
  dias AS (SELECT fecha FROM d WHERE CAST(strftime('%w', fecha) AS INT) + 1 NOT IN (COALESCE(@D1, 0), COALESCE(@D2, 0)) ORDER BY fecha LIMIT @DURACION)
INSERT INTO dbVACACIONES (CLAVE_EMPRESA, CLAVE_TRABAJADOR, fecha_inicial, fecha_final, duracion, D1, D2, anio, fecha_alta_ingreso, anticipadas, aplicaEn, saldo_dias,
  cancela_dias, PAGODE)
SELECT @CLAVE_EMPRESA, @CLAVE_TRABAJADOR, date(@FECHA) || ' 00:00:00', COALESCE((SELECT MAX(fecha) FROM dias), date(@FECHA)) || ' 00:00:00', @DURACION, @D1, @D2,
  @ANTIGUEDAD, (SELECT fha90 FROM dbENC77 WHERE cve107 = @CLAVE_TRABAJADOR), @ANTICIPADAS, @PERIODO, @SALDO, @CANCELA_DIAS, @PAGODE;
WITH RECURSIVE d(fecha, n) AS (SELECT date(@FECHA), 0 UNION ALL SELECT date(fecha, '+1 day'), n + 1 FROM d WHERE n < @DURACION * 3 + 14),
  dias AS (SELECT fecha FROM d WHERE CAST(strftime('%w', fecha) AS INT) + 1 NOT IN (COALESCE(@D1, 0), COALESCE(@D2, 0)) ORDER BY fecha LIMIT @DURACION)
INSERT INTO dbAUSENTISMOS (CLAVE_EMPRESA, cve146, fha194, tipo, clasificacion, duracion, ANTICIPADA)
SELECT @CLAVE_EMPRESA, @CLAVE_TRABAJADOR, fecha || ' 00:00:00', 'V', 'V', 1, @ANTICIPADAS FROM dias;
