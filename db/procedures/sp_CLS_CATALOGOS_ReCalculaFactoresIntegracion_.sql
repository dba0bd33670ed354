-- sp_CLS_CATALOGOS_ReCalculaFactoresIntegracion_ @CLAVE_EMPRESA, @CLAVE, @INTEGRA (CLS_CATALOGOS.ReCalculaFactoresIntegracion): the factor of each
-- year of the type worked out again as NC530013 does (with @INTEGRA SI, 1 + (vacation days x premium % + bonus days) / 365, else 1; plus the
-- extra percentages); DIFERENCIA S when one changes, else N.
SELECT CASE WHEN EXISTS (SELECT 1 FROM dbDET4 D INNER JOIN dbENC4 F ON F.NUM_DOC = D.NUM_DOC WHERE F.CLAVE_EMPRESA = @CLAVE_EMPRESA AND F.cve6 = @CLAVE
  AND COALESCE(D.num7, 0) <> ROUND(CASE WHEN @INTEGRA = 'SI' THEN (D.num3 * D.num4 / 100.0 + D.num2) / 365.0 + 1 ELSE 1 END + COALESCE(D.P_EXTRA, 0) / 100.0 + COALESCE(D.P_EXTRADIAS, 0) / 100.0, 4)) THEN 'S' ELSE 'N' END AS DIFERENCIA;
UPDATE dbDET4 AS D SET num7 = ROUND(CASE WHEN @INTEGRA = 'SI' THEN (D.num3 * D.num4 / 100.0 + D.num2) / 365.0 + 1 ELSE 1 END + COALESCE(D.P_EXTRA, 0) / 100.0 + COALESCE(D.P_EXTRADIAS, 0) / 100.0, 4) WHERE D.NUM_DOC = (SELECT F.NUM_DOC FROM dbENC4 F WHERE F.CLAVE_EMPRESA = @CLAVE_EMPRESA AND F.cve6 = @CLAVE);
