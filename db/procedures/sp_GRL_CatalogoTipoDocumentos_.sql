-- sp_GRL_CatalogoTipoDocumentos_ (CLS_CATALOGOS.GetCatalogoTipoDocumentos): the types of a contract document, with the file of the
-- contract document of the same key (NC330011 prints a contract by it).
SELECT CLAVE_TIPO, descripcion, (SELECT MIN(txt30) FROM dbENC23 WHERE cve40 = CLAVE_TIPO) AS archivo FROM dbTIPODOCUMENTO ORDER BY CLAVE_TIPO;
