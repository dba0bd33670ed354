-- sp_CLS_TRABAJADOR_GetCodigosPostales_ @CODIGO_POSTAL (CLS_TRABAJADOR.GetCodigosPostales): the entity and municipality of the postal code.
SELECT abreviacion, desmun FROM dbCPMUNICIPIOS WHERE codigo_postal = @CODIGO_POSTAL;
