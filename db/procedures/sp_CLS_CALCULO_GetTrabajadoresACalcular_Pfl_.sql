-- sp_CLS_CALCULO_GetTrabajadoresACalcular_Pfl_ @FiltroEmpresa, @FiltroSucursal, @FiltroNomina, @Tiponomina, @USUARIO,
-- @CVEEMPRESA, @SOLOCAMBIOS (MOD_TABLAS.SetTRABAJADORES): the company's active workers of the payroll type, with what
-- CLS_TRABAJADORc reads of each. An empty filter takes all; seniority is in whole years at the end of the current period.
SELECT E.cve107 AS CLAVE_TRABAJADOR, E.txt93 AS nombre, E.txt91 AS paterno, E.txt92 AS materno, E.fha90 AS fechaing,
  E.cve111 AS CLAVE_SUCURSAL, E.cve109 AS CLAVE_DEPTO, E.cve110 AS CLAVE_PUESTO, E.cve329 AS TIPO_FACTOR,
  E.num65 AS sd, E.num67 AS sdi, N.SUELDO_MENSUAL AS sueldo_mensual,
  CAST((julianday(D.fha65) - julianday(E.fha90)) / 365.25 AS INTEGER) AS antiguedad,
  P.CUOTA_SINDICAL AS CuotaSindPuesto, P.FACTOR_SD, P.TOPE_SM AS PUESTO_TOPE_SM, P.PROY_IMPORTE AS PUESTO_PROY_IMPORTE,
  N.VALES_FRECUENCIA, N.VALES_MES, N.VALES_TIPO, N.VALES_VALOR, N.REL_PERMITIR_CHECAR AS Rel_permitir_checar, N.REL_HORAS_EXTRAS AS rel_horas_extras,
  N.REL_HORARIO_FLEXIBLE AS rel_horario_flexible, N.REL_PRIMA_DOMINICAL AS rel_prima_dominical, N.REL_FESTIVOS_TRABAJADOS AS rel_festivos_trabajados,
  N.REL_CLAVE_SUPERVISOR AS rel_clave_supervisor, N.FECHA_INICIO_PENSION AS fecha_inicio_pension, N.TIPO_PENSION AS tipo_pension,
  N.TRATAMIENTO_PENSION AS tratamiento_pension, N.VALOR_PENSION AS valor_pension, N.APLICA_DEV_ISR, N.APLICA_COBRO_SUBS, N.APLICA_PS_FISCAL, N.APLICA_UMA
FROM dbENC77 E INNER JOIN dbENC73 N ON E.num75 = N.NUM_DOC
  INNER JOIN dbENC46 T ON T.cve63 = N.cve116 AND T.CLAVE_EMPRESA = E.cve340
  LEFT JOIN dbDET46 D ON D.NUM_DOC = T.NUM_DOC AND D.cve64 = T.txt61
  LEFT JOIN dbENC5 P ON P.cve10 = E.cve110 AND P.CLAVE_EMPRESA = E.cve340
WHERE E.NUM_DOC > 0 AND UPPER(E.cve343) IN ('SI', 'S') AND E.cve340 = @CVEEMPRESA AND N.cve116 = @Tiponomina
  AND IFNULL(@FiltroEmpresa, '') IN ('', '*', E.cve340) AND IFNULL(@FiltroSucursal, '') IN ('', '*', E.cve111) AND IFNULL(@FiltroNomina, '') IN ('', '*', N.cve116)
ORDER BY E.cve107;
