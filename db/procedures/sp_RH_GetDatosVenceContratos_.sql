-- sp_RH_GetDatosVenceContratos_ @CVEEMPRESA, @FILTROSUCURSAL, @FILTROTIPOTRAB, @FILTROAGRUPA, @FILTRONOMINA, @FILTROACTIVO, @FECHA_I,
-- @FECHA_F (NR300010): the company's contracts that end between the dates, for NR300012_R and NR300013_R. The filters come as
-- the screen's SQL conditions ("(T.cve111 in ('01','05'))", " and (T.cve343 = 'SI')"): a key is kept when the condition
-- names it; the grouping's keys are not applied.
DELETE FROM RH_VENCIMIENTOS WHERE TIPO = 'CONTRATO';
INSERT INTO RH_VENCIMIENTOS (TIPO, CLAVE_EMPRESA, CLAVE_TRABAJADOR, NOMBRE, DOCUMENTO, FECHA_INICIAL, FECHA_VENCE)
SELECT 'CONTRATO', T.cve340, T.cve107, T.txt93 || ' ' || T.txt91 || ' ' || T.txt92, H.tipo_contrato, H.fecha_inicial, H.fecha_final
FROM dbTRAHISCO H JOIN dbENC77 T ON T.cve107 = H.CLAVE_TRABAJADOR LEFT JOIN dbENC73 N ON N.NUM_DOC = T.num75
WHERE T.cve340 = @CVEEMPRESA AND H.fecha_final BETWEEN @FECHA_I AND @FECHA_F
  AND instr(@FILTROSUCURSAL, '''' || T.cve111 || '''') > 0
  AND (@FILTROTIPOTRAB = '' OR instr(@FILTROTIPOTRAB, '''' || T.cve329 || '''') > 0)
  AND (@FILTRONOMINA = '' OR instr(@FILTRONOMINA, '''' || N.cve116 || '''') > 0)
  AND (instr(@FILTROACTIVO, '''SI''') = 0 OR T.cve343 = 'SI') AND (instr(@FILTROACTIVO, '''NO''') = 0 OR T.cve343 = 'NO');
