-- sp_CLS_TRABAJADOR_GetCodigosPostales_ @CODIGO_POSTAL (CLS_TRABAJADOR.GetCodigosPostales): the entity and municipality of the postal code,
-- which NC100010 passes as a number (06000 as 6000).
SELECT abreviacion, desmun FROM dbCPMUNICIPIOS WHERE CAST(codigo_postal AS INTEGER) = CAST(@CODIGO_POSTAL AS INTEGER);
