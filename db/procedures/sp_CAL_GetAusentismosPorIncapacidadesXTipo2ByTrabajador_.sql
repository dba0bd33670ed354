-- sp_CAL_GetAusentismosPorIncapacidadesXTipo2ByTrabajador_ @fecha_i, @fecha_f, @TipoNomina, @CVEEMPRESA, @CVETRAB (MOD_TABLAS.SetINCAPACIDADESxTIPOByTrabajador): one worker's.
SELECT A.cve146 AS CLAVE_TRABAJADOR, A.fha194 AS FECHA, A.clasificacion AS TIPO, A.duracion
FROM dbAUSENTISMOS A INNER JOIN dbENC77 E ON E.cve107 = A.cve146 INNER JOIN dbENC73 N ON E.num75 = N.NUM_DOC
WHERE E.cve340 = @CVEEMPRESA AND N.cve116 = @TipoNomina
  AND A.fha194 BETWEEN @fecha_i AND @fecha_f
  AND A.tipo = 'I'
  AND A.cve146 = @CVETRAB;
