-- sp_CLS_CATALOGOS_GetImportarVerErrores_ (CLS_CATALOGOS.GetImportarVerErrores): what the last review found wrong.
SELECT ERROR FROM IMPORTAR_ERRORES ORDER BY LINEA;
