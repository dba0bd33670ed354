-- sp_CLS_CATALOGOS_ImportaRegistroAusentismos_ @Operacion, @CveEmpresa, @CveTrab, @CveAusentismo (its type), @fecha_inicio, @Omite_Empresa
-- (CLS_CATALOGOS.ImportaRegistroAusentismos, NR700010 and NR710010): Operacion 'I' empties the absences (not the days of incapacities and vacations) for
-- a first load; 'C' keeps the worker's absence of that day, in his own company when Omite_Empresa is SI.
DELETE FROM dbAUSENTISMOS WHERE @Operacion = 'I' AND tipo NOT IN ('I', 'V');
DELETE FROM dbAUSENTISMOS WHERE @Operacion = 'C' AND cve146 = @CveTrab AND fha194 = CONVERT(DATETIME, NULLIF(@fecha_inicio, ''), 103)
  AND CLAVE_EMPRESA = CASE WHEN @Omite_Empresa = 'SI' THEN (SELECT MAX(cve340) FROM dbENC77 WHERE cve107 = @CveTrab) ELSE @CveEmpresa END;
INSERT INTO dbAUSENTISMOS (CLAVE_EMPRESA, cve146, fha194, tipo, duracion)
SELECT CASE WHEN @Omite_Empresa = 'SI' THEN (SELECT MAX(cve340) FROM dbENC77 WHERE cve107 = @CveTrab) ELSE @CveEmpresa END, @CveTrab,
  CONVERT(DATETIME, NULLIF(@fecha_inicio, ''), 103), @CveAusentismo, 1 WHERE @Operacion = 'C';
