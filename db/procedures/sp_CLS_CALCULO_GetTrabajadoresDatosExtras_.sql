-- sp_CLS_CALCULO_GetTrabajadoresDatosExtras_ @Tiponomina, @CVEEMPRESA (MOD_TABLAS.SetDATOsEXTRAS): the workers' extra
-- payroll data (benefits, pension, vacation days of their seniority).
SELECT E.cve107 AS CLAVE_TRABAJADOR, N.txt123 AS rfc, N.cve116 AS CLAVE_TIPO_NOMINA, N.cve117 AS CLAVE_TURNO, N.COMP_EJECUTIVA, N.USO_COMEDOR AS uso_comedor,
  N.VALES_DESPENSA AS vales_despensa, N.BONO_PRODUCTIVIDAD AS bono_productividad, N.P_PUNTUALIDAD AS p_puntualidad, N.P_ASISTENCIA AS p_asistencia,
  N.CALCULAR_NOMINA AS calcular_nomina, N.REFERENCIA AS referencia, N.ESPAGADORA AS espagadora, N.FECHA_INICIO_PENSION AS fecha_inicio_pension,
  N.TIPO_PENSION AS tipo_pension, N.TRATAMIENTO_PENSION AS tratamiento_pension, A.cve9 AS ANTIGUEDAD, A.num2 AS D_AGUINALDO, A.num3 AS D_VACACIONES, A.num4 AS D_PORVAC
FROM dbENC77 E INNER JOIN dbENC73 N ON E.num75 = N.NUM_DOC
  LEFT JOIN dbENC4 F ON F.cve6 = E.cve329 AND F.CLAVE_EMPRESA = E.cve340
  LEFT JOIN dbDET4 A ON A.NUM_DOC = F.NUM_DOC AND A.cve9 = MAX(1, CAST((julianday('now') - julianday(E.fha90)) / 365.25 AS INTEGER))
WHERE E.NUM_DOC > 0 AND E.cve340 = @CVEEMPRESA AND N.cve116 = @Tiponomina;
