-- sp_CLS_CATALOGOS_ExportaFrecuenciaPago_ @CveEmpresaOri, @CveEmpresaDes (CLS_CATALOGOS.ExportaFrecuenciaPago, NR720010): the payroll types and periods of the origin company, keyed for the destination, in the columns the catalog import (NR700010) reads.
SELECT @CveEmpresaDes AS cveempresa, E.cve63 AS tipo_nomina, E.CATEGORIA AS categoria, E.txt60 AS descripcion, E.txt61 AS p_actual, D.cve64 AS periodo,
  D.fha64 AS fecha_inicio, D.fha65 AS fecha_final, D.FECHA_PAGO AS fecha_pago, D.fha538 AS corte_inicio, D.fha539 AS corte_final, D.num48 AS dias,
  D.SECUENCIA AS secuencia, D.SECUENCIAS_MES AS periodo_mes, D.txt388 AS estado, P.cve67 AS anio_inicio, P.cve68 AS anio_fin, P.cve69 AS bim_inicio,
  P.cve70 AS bim_fin, P.cve65 AS mes_inicio, P.cve66 AS mes_fin, CASE WHEN P.cve71 = 'SI' THEN 'ESPECIAL' WHEN P.cve72 = 'SI' THEN 'ESPECIAL 2' ELSE 'NOMINA' END AS tipo_periodo,
  P.cve73 AS mes_acumula, D.EJERCICIO AS ejercicio, CASE WHEN (D.EJERCICIO % 4 = 0 AND D.EJERCICIO % 100 <> 0) OR D.EJERCICIO % 400 = 0 THEN 'SI' ELSE 'NO' END AS bisiesto,
  CAST(julianday(D.fha65, 'start of month', (CAST(strftime('%m', D.fha65) AS INT) % 2 - 1) || ' months', '+2 months')
    - julianday(D.fha65, 'start of month', (CAST(strftime('%m', D.fha65) AS INT) % 2 - 1) || ' months') AS INT) AS diasbim,
  D.INCLUYE_BAJAS AS incbajas, E.APLICA_SEPD AS aplica_sepd, E.APLICA_SUBS AS aplica_subs
FROM dbDET46 D INNER JOIN dbENC46 E ON D.NUM_DOC = E.NUM_DOC LEFT JOIN dbENC45 P ON D.num49 = P.NUM_DOC
WHERE E.CLAVE_EMPRESA = @CveEmpresaOri ORDER BY E.cve63, D.cve64;
