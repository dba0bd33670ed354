-- sp_CLS_CATALOGOS_GetCatPuestosUnicoJerarquicos_ @CLAVE_EMPRESA, @CLAVE_PUESTO (CLS_CATALOGOS.GetCatPuestosUnicoJerarquicos): the company's
-- positions, each key once, that another may report to, the position itself left out, after 0, none (what NC890011 selects for a position
-- that reports to none).
SELECT '0' AS CLAVE, '0 - NINGUNO' AS DES_PUESTO
UNION ALL SELECT * FROM (SELECT cve10 AS CLAVE, cve10 || ' - ' || MIN(txt6) AS DES_PUESTO FROM dbENC5
WHERE CLAVE_EMPRESA = @CLAVE_EMPRESA AND cve10 <> @CLAVE_PUESTO GROUP BY cve10 ORDER BY cve10);
