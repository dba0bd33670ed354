-- sp_CLS_CATALOGOS_GetCatalogoDocumentosVariosByEmpresa_ @TIPO, @CVEEMP (CLS_GENERAL.GetCatalogoDocumentosVariosByEmpresa): the documents of the
-- kind (CT contracts) that the company may use: all of them, the stand-in keeps no company per document.
SELECT clave, descripcion FROM dbDOCUMENTOSVARIOS WHERE TIPO = @TIPO ORDER BY clave;
