-- sp_CAT_GetNivelAcademico_ @CVE_ESC, @FILTRO (CLS_GENERAL.GetCatNivelAcademico): the schooling levels, or one.
SELECT clave, descripcion FROM dbNIVELACADEMICO WHERE @CVE_ESC = '' OR clave = @CVE_ESC ORDER BY clave;
