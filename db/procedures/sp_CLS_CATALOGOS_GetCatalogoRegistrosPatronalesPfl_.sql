-- sp_CLS_CATALOGOS_GetCatalogoRegistrosPatronalesPfl_ @LOGIN, @CLAVE_EMPRESA (CLS_CATALOGOS.GetCatalogoRegistrosPatronalesPfl): the employer
-- registrations of the company's branches.
SELECT DISTINCT txt163 AS registro_patronal, txt163 AS descripcion_registro FROM dbENC7 WHERE cve349 = @CLAVE_EMPRESA AND COALESCE(txt163, '') <> '' ORDER BY txt163;
