-- sp_CLS_CATALOGOS_GetFactoresIntegracion_ @CLAVE_EMPRESA, @CLAVE (CLS_CATALOGOS.GetFactoresIntegracion): the company's factor type.
SELECT cve6 AS clave, txt4 AS descripcion, cve7 AS categoria, INTEGRA FROM dbENC4 WHERE CLAVE_EMPRESA = @CLAVE_EMPRESA AND cve6 = @CLAVE;
