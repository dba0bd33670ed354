-- sp_RH_GetDatosVenceFM3_ @CVEEMPRESA, @FILTROSUCURSAL, @FILTROTIPOTRAB, @FILTROAGRUPA, @FILTRONOMINA, @FILTROACTIVO, @FECHA_I,
-- @FECHA_F (NR300010): the company's workers whose FM3 (the foreigner's migratory form, what NC100010 keeps as VencimientoFM3 in dbTRABAJADOR_CAPTURA) expires between the
-- dates, for NR300010_R. The filters are applied as in sp_RH_GetDatosVenceContratos_.
DELETE FROM RH_VENCIMIENTOS WHERE TIPO = 'FM3';
INSERT INTO RH_VENCIMIENTOS (TIPO, CLAVE_EMPRESA, CLAVE_TRABAJADOR, NOMBRE, DOCUMENTO, FECHA_INICIAL, FECHA_VENCE)
SELECT 'FM3', T.cve340, T.cve107, T.txt93 || ' ' || T.txt91 || ' ' || T.txt92, 'FM3', T.fha90, P.VALOR
FROM dbENC77 T JOIN dbTRABAJADOR_CAPTURA P ON P.CLAVE_TRABAJADOR = T.cve107 AND P.PROPIEDAD = 'VencimientoFM3' LEFT JOIN dbENC73 N ON N.NUM_DOC = T.num75
WHERE T.cve340 = @CVEEMPRESA AND P.VALOR BETWEEN @FECHA_I AND @FECHA_F
  AND instr(@FILTROSUCURSAL, '''' || T.cve111 || '''') > 0
  AND (@FILTROTIPOTRAB = '' OR instr(@FILTROTIPOTRAB, '''' || T.cve329 || '''') > 0)
  AND (@FILTRONOMINA = '' OR instr(@FILTRONOMINA, '''' || N.cve116 || '''') > 0)
  AND (instr(@FILTROACTIVO, '''SI''') = 0 OR T.cve343 = 'SI') AND (instr(@FILTROACTIVO, '''NO''') = 0 OR T.cve343 = 'NO');
