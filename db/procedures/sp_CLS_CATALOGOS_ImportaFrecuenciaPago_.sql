-- sp_CLS_CATALOGOS_ImportaFrecuenciaPago_ @Operacion, @CveEmpresa, @tipo_nomina, @Categoria, @Descripcion, @p_actual, @Aplica_Sepd, @Aplica_Subs and the
-- period @periodo: its dates, days, sequence, state, months, bimesters, kind (tipo_periodo) and year (CLS_CATALOGOS.ImportaFrecuenciaPago, NR700010):
-- Operacion 'I' empties the payroll types and their periods for a first load; 'C' keeps the company's payroll type, added when new, and its period.
DELETE FROM dbDET46 WHERE @Operacion = 'I';
DELETE FROM dbENC46 WHERE @Operacion = 'I';
DELETE FROM dbENC45 WHERE @Operacion = 'I';
INSERT INTO dbENC46 (NUM_DOC, cve63, CLAVE_EMPRESA) SELECT (SELECT IFNULL(MAX(NUM_DOC), 0) + 1 FROM dbENC46), @tipo_nomina, @CveEmpresa
WHERE @Operacion = 'C' AND NOT EXISTS (SELECT 1 FROM dbENC46 WHERE CLAVE_EMPRESA = @CveEmpresa AND cve63 = @tipo_nomina);
UPDATE dbENC46 SET CATEGORIA = @Categoria, txt60 = @Descripcion, txt61 = @p_actual, APLICA_SEPD = @Aplica_Sepd, APLICA_SUBS = @Aplica_Subs
WHERE CLAVE_EMPRESA = @CveEmpresa AND cve63 = @tipo_nomina;
DELETE FROM dbDET46 WHERE cve64 = @periodo AND NUM_DOC = (SELECT NUM_DOC FROM dbENC46 WHERE CLAVE_EMPRESA = @CveEmpresa AND cve63 = @tipo_nomina);
INSERT INTO dbENC45 (NUM_DOC, cve65, cve66, cve67, cve68, cve69, cve70, cve71, cve72, cve73)
SELECT (SELECT IFNULL(MAX(NUM_DOC), 0) + 1 FROM dbENC45), @mes_inicio, @mes_fin, @anio_inicio, @anio_fin, @bim_inicio, @bim_fin,
  CASE WHEN @tipo_periodo = 'ESPECIAL' THEN 'SI' ELSE 'NO' END, CASE WHEN @tipo_periodo = 'ESPECIAL 2' THEN 'SI' ELSE 'NO' END, @mes_acumula WHERE @Operacion = 'C';
INSERT INTO dbDET46 (NUM_DOC, cve64, num49, fha64, fha65, FECHA_PAGO, fha538, fha539, num48, SECUENCIA, SECUENCIAS_MES, txt388, EJERCICIO, INCLUYE_BAJAS)
SELECT NUM_DOC, @periodo, (SELECT MAX(NUM_DOC) FROM dbENC45), CONVERT(DATETIME, NULLIF(@fecha_inicio, ''), 103), CONVERT(DATETIME, NULLIF(@fecha_final, ''), 103),
  CONVERT(DATETIME, NULLIF(@fecha_pago, ''), 103), CONVERT(DATETIME, NULLIF(@corte_inicio, ''), 103), CONVERT(DATETIME, NULLIF(@corte_final, ''), 103), @dias, @secuencia,
  @periodo_mes, @Estado, @ejercicio, @incbajas
FROM dbENC46 WHERE @Operacion = 'C' AND CLAVE_EMPRESA = @CveEmpresa AND cve63 = @tipo_nomina;
