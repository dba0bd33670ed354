-- sp_CLS_CATALOGOS_GetCatalogoCriteriosISR_ (CLS_CATALOGOS.GetCatalogoCriteriosISR, NC410012): how the ISR of a period is projected (CLAVE, DESCRIPCION),
-- the values of the parameter ISPTProyectaPeriodo.
SELECT CLAVE, DESCRIPCION FROM dbCRITERIOSISR ORDER BY CLAVE;
