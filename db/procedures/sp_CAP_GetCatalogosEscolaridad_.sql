-- sp_CAP_GetCatalogosEscolaridad_ (CLS_GENERAL.GetCatalogosEscolaridad, NCESC0010): the schooling levels.
SELECT CLAVE_ESCOLARIDAD, DESCRIPCION AS nombre_escolaridad FROM dtENC_ESCOLARIDAD ORDER BY CLAVE_ESCOLARIDAD;
