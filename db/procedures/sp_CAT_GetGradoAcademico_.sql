-- sp_CAT_GetGradoAcademico_ @CVE_NIVEL, @CVE_GRADO (CLS_GENERAL.GetCatGradoAcademico): the grades (careers) of a schooling level, or one.
SELECT CLAVE_CARRERA AS clave, nombre_carrera AS descripcion FROM dtDET_ESCOLARIDAD
WHERE CLAVE_ESCOLARIDAD = @CVE_NIVEL AND (@CVE_GRADO = '' OR CLAVE_CARRERA = @CVE_GRADO) ORDER BY CLAVE_CARRERA;
