-- sp_GRL_CatalogoTipoDocumentos_ (CLS_CATALOGOS.GetCatalogoTipoDocumentos): the types of a contract document.
SELECT CLAVE_TIPO, descripcion FROM dbTIPODOCUMENTO ORDER BY CLAVE_TIPO;
