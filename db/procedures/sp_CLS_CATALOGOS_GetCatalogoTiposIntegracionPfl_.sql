-- sp_CLS_CATALOGOS_GetCatalogoTiposIntegracionPfl_ @LOGIN, @CLAVE_EMPRESA (CLS_CATALOGOS.GetCatalogoTiposIntegracionPfl, NC100010): the company's
-- integration factor types with the factor of each year of seniority (dbDET4: cve9 years, num7 factor).
SELECT F.cve6 AS CLAVE_FACTOR, F.txt4 AS nombre_factor, F.cve7 AS tipo_trabajador, CAST(D.cve9 AS TEXT) AS antiguedad, D.num7 AS factor_integracion
FROM dbENC4 F INNER JOIN dbDET4 D ON D.NUM_DOC = F.NUM_DOC WHERE F.CLAVE_EMPRESA = @CLAVE_EMPRESA ORDER BY F.cve6, D.cve9;
