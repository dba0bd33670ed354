-- sp_rpt_GetTrabajadoresByCatRecibo_ @CLAVE_PERIODO, @FILTRO, @FILTRO2, @OPERACION_ORIGEN, @FIN_ACTIVO, @FECHA_I, @FECHA_F, @CLAVE_EMPRESA, @TIPO_NOMINA, @TIPO_INFORMACION
-- (CLS_CATALOGOS.GetTrabajadoresByPeriodoCatRec): the workers with payroll in the period, of the company and payroll type ('' all); the screens'
-- filter fragments (@FILTRO, @FILTRO2) are SQL text the stand-in does not run.
SELECT DISTINCT N.CLAVE_TRABAJADOR, T.txt93 || ' ' || T.txt91 || ' ' || T.txt92 AS NOMBRE FROM dbTRABNOMI_ACT N INNER JOIN dbENC77 T ON T.cve107 = N.CLAVE_TRABAJADOR
  INNER JOIN dbENC73 M ON M.NUM_DOC = T.NUM_DOC WHERE N.CLAVE_PERIODO = @CLAVE_PERIODO AND (@TIPO_NOMINA = '' OR M.cve116 = @TIPO_NOMINA) AND (@CLAVE_EMPRESA = '' OR N.CLAVE_EMPRESA = @CLAVE_EMPRESA) ORDER BY N.CLAVE_TRABAJADOR;
