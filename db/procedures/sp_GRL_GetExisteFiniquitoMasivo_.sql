-- sp_GRL_GetExisteFiniquitoMasivo_ @CVEEMPRESA, @CVETRABAJADOR, @FECHABAJA (CLS_FINIQUITO.GetExisteFiniquitoMasivo): the ID of the
-- worker's settlement in the company for that termination date, or 0.
SELECT COALESCE((SELECT MAX(ID) FROM dbFINIQUITOS WHERE CLAVE_COMPANIA = @CVEEMPRESA AND CLAVE_TRABAJADOR = @CVETRABAJADOR
  AND date(FECHA_BAJA) = date(@FECHABAJA)), 0);
