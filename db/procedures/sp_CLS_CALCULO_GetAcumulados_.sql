-- sp_CLS_CALCULO_GetAcumulados_ @fecha_inicio_periodo (MOD_TABLAS.SetACUMULADOS): every
-- worker's totals per concept in the year of the date: its month, its bimester before it, the year.
SELECT A.CLAVE_TRABAJADOR, A.CLAVE_CONCEPTO,
  CASE P.mes WHEN 1 THEN 0 WHEN 2 THEN A.enero WHEN 3 THEN 0 WHEN 4 THEN A.marzo WHEN 5 THEN 0 WHEN 6 THEN A.mayo WHEN 7 THEN 0 WHEN 8 THEN A.julio
    WHEN 9 THEN 0 WHEN 10 THEN A.septiembre WHEN 11 THEN 0 ELSE A.noviembre END AS acum_bimestral,
  CASE P.mes WHEN 1 THEN A.enero WHEN 2 THEN A.febrero WHEN 3 THEN A.marzo WHEN 4 THEN A.abril WHEN 5 THEN A.mayo WHEN 6 THEN A.junio WHEN 7 THEN A.julio
    WHEN 8 THEN A.agosto WHEN 9 THEN A.septiembre WHEN 10 THEN A.octubre WHEN 11 THEN A.noviembre ELSE A.diciembre END AS acum_mensual,
  IFNULL(A.enero, 0) + IFNULL(A.febrero, 0) + IFNULL(A.marzo, 0) + IFNULL(A.abril, 0) + IFNULL(A.mayo, 0) + IFNULL(A.junio, 0) + IFNULL(A.julio, 0)
    + IFNULL(A.agosto, 0) + IFNULL(A.septiembre, 0) + IFNULL(A.octubre, 0) + IFNULL(A.noviembre, 0) + IFNULL(A.diciembre, 0) AS acum_anual,
  0 AS aguinaldo, 0 AS finiquito, 0 AS cap1, 0 AS cap2, 0 AS cap3
FROM dbTRABACUM_M A INNER JOIN (SELECT CAST(strftime('%Y', @fecha_inicio_periodo) AS INTEGER) AS anio, CAST(strftime('%m', @fecha_inicio_periodo) AS INTEGER) AS mes) P
  ON A.ANIO = P.anio
ORDER BY A.CLAVE_TRABAJADOR, A.CLAVE_CONCEPTO;
