-- sp_CLS_CATALOGOS_GetCatalogoTiposFactoresPfl_ @LOGIN, @CLAVE_EMPRESA (CLS_CATALOGOS.GetCatalogoTiposFactoresPfl): the company's
-- integration factor types; INTEGRA SI when the benefits integrate the salary.
SELECT F.cve6 AS CLAVE_FACTOR, F.txt4 AS Descripcion, F.txt4 AS nombre_factor, F.cve7 AS tipo_trabajador,
  F.INTEGRA
FROM dbENC4 F WHERE F.CLAVE_EMPRESA = @CLAVE_EMPRESA ORDER BY F.cve6;
