-- sp_CAT_GetEntidadesFed_ @CLAVE_ENTIDAD (CLS_GENERAL.GetCatEntidades): the federal entities and their payroll tax rate, or one.
SELECT clave, descripcion, abreviacion, porcentaje FROM dbENC194 WHERE @CLAVE_ENTIDAD = '' OR clave = @CLAVE_ENTIDAD ORDER BY clave;
