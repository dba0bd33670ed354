-- sp_CLS_CATALOGOS_GetCatalogoTiposFactoresPfl_ @LOGIN, @CLAVE_EMPRESA (CLS_CATALOGOS.GetCatalogoTiposFactoresPfl): the company's
-- integration factor types; INTEGRA is 1 when the type has its factors by years of service.
SELECT F.cve6 AS CLAVE_FACTOR, F.txt4 AS Descripcion, F.txt4 AS nombre_factor, F.cve7 AS tipo_trabajador,
  CASE WHEN EXISTS (SELECT 1 FROM dbDET4 D WHERE D.NUM_DOC = F.NUM_DOC) THEN 1 ELSE 0 END AS INTEGRA
FROM dbENC4 F WHERE F.CLAVE_EMPRESA = @CLAVE_EMPRESA ORDER BY F.cve6;
