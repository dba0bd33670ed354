-- sp_GRL_CatalogoTiposIntegracionByEmpresa_ @CVEEMPRESA (CLS_CATALOGOS.GetCatalogoTiposIntegracionByEmpresa): the company's
-- integration factor types with their benefits for each year of seniority.
SELECT F.cve6 AS CLAVE_FACTOR, F.txt4 AS DESCRIPCION, D.cve9 AS antiguedad, D.num2 AS dias_aguinaldo, D.num3 AS dias_vacaciones,
  D.num4 AS porcentaje_prima, D.num7 AS factor
FROM dbENC4 F INNER JOIN dbDET4 D ON D.NUM_DOC = F.NUM_DOC
WHERE F.CLAVE_EMPRESA = @CVEEMPRESA
ORDER BY F.cve6, D.cve9;
