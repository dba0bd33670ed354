-- The staged yearly totals that can't be imported, with the cause: no company, year or concept, or no worker RFC
-- when the workers are matched by RFC (@ByRFC 1).
SELECT CLAVE_TRABAJADOR, RFC_TRABAJADOR, EMPRESA, ANIO, CLAVE_CONCEPTO, TIPO,
  CASE WHEN IFNULL(EMPRESA, '') = '' THEN 'Sin empresa' WHEN IFNULL(ANIO, 0) = 0 THEN 'Sin año' WHEN IFNULL(CLAVE_CONCEPTO, '') = '' THEN 'Sin concepto' ELSE 'Sin RFC' END AS Causa
FROM TrabAcumuladosNomina
WHERE IFNULL(EMPRESA, '') = '' OR IFNULL(ANIO, 0) = 0 OR IFNULL(CLAVE_CONCEPTO, '') = '' OR (@ByRFC = 1 AND IFNULL(RFC_TRABAJADOR, '') = '');
