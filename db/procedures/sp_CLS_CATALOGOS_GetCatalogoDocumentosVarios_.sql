-- sp_CLS_CATALOGOS_GetCatalogoDocumentosVarios_ @TIPO (CLS_GENERAL.GetCatalogoDocumentosVarios): the documents of the kind (DF, DV).
SELECT clave, descripcion FROM dbDOCUMENTOSVARIOS WHERE TIPO = @TIPO ORDER BY clave;
