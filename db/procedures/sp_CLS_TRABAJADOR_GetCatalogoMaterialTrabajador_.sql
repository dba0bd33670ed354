-- sp_CLS_TRABAJADOR_GetCatalogoMaterialTrabajador_ @OPERACION, @CLAVE_EMPRESA, @CLAVE_TRABAJADOR (CLS_TRABAJADOR.GetCatalogoMaterialTrabajador):
-- the company's materials; to add one (A), those the worker does not hold yet.
SELECT clave, nombre FROM dbMATERIALES WHERE CLAVE_COMPANIA = @CLAVE_EMPRESA
  AND (@OPERACION <> 'A' OR clave NOT IN (SELECT clave FROM dbTRABMATERIALES WHERE CLAVE_COMPANIA = @CLAVE_EMPRESA AND CLAVE_TRABAJADOR = @CLAVE_TRABAJADOR))
ORDER BY clave;
