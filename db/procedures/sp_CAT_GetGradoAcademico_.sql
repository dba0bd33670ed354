-- sp_CAT_GetGradoAcademico_ @CVE_NIVEL, @CVE_GRADO (CLS_GENERAL.GetCatGradoAcademico): the grades of a schooling level, or one.
SELECT clave, descripcion FROM dbGRADOACADEMICO WHERE CVE_NIVEL = @CVE_NIVEL AND (@CVE_GRADO = '' OR clave = @CVE_GRADO) ORDER BY clave;
