-- sp_CAP_GetCatalogosCarreras_ (CLS_GENERAL.GetCatalogosCarreras, NCESC0010): the careers, each with its schooling level.
SELECT CLAVE_ESCOLARIDAD, CLAVE_CARRERA, nombre_carrera FROM dtDET_ESCOLARIDAD ORDER BY CLAVE_CARRERA;
