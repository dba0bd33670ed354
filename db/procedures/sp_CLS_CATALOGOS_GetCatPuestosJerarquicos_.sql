-- sp_CLS_CATALOGOS_GetCatPuestosJerarquicos_ @CLAVE_EMPRESA, @CLAVE_DEPTO, @CLAVE_PUESTO (CLS_CATALOGOS.GetCatPuestosJerarquicos): the company's
-- positions another position may report to, the position itself left out, after 0, none (what NC620011 selects for a position that reports to none).
SELECT '0' AS CLAVE, '0 - NINGUNO' AS DES_PUESTO
UNION ALL SELECT * FROM (SELECT cve10 AS CLAVE, cve10 || ' - ' || txt6 AS DES_PUESTO FROM dbENC5
WHERE CLAVE_EMPRESA = @CLAVE_EMPRESA AND NOT (cve10 = @CLAVE_PUESTO AND CLAVE_DEPTO = @CLAVE_DEPTO) ORDER BY cve10);
