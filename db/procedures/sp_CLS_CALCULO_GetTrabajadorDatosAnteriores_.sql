-- sp_CLS_CALCULO_GetTrabajadorDatosAnteriores_ @CLAVE_TRABAJADOR, @mes, @anio (MOD_TABLAS.SetDATOsANTERIOREsIndividual): one
-- worker's totals of the month (named enero ... diciembre) per concept, as SetDATOsANTERIORES reads them for all.
SELECT A.CLAVE_TRABAJADOR AS cve107, A.CLAVE_TRABAJADOR, A.CLAVE_CONCEPTO,
  CASE LOWER(@mes) WHEN 'enero' THEN A.enero WHEN 'febrero' THEN A.febrero WHEN 'marzo' THEN A.marzo WHEN 'abril' THEN A.abril WHEN 'mayo' THEN A.mayo
    WHEN 'junio' THEN A.junio WHEN 'julio' THEN A.julio WHEN 'agosto' THEN A.agosto WHEN 'septiembre' THEN A.septiembre WHEN 'octubre' THEN A.octubre
    WHEN 'noviembre' THEN A.noviembre ELSE A.diciembre END AS total
FROM dbTRABACUM_M A
WHERE A.CLAVE_TRABAJADOR = @CLAVE_TRABAJADOR AND A.ANIO = @anio;
