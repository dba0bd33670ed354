-- sp_CAT_GetInstituciones_ @CVE_ESC, @FILTRO (CLS_GENERAL.GetCatInstituciones): the institutions, or the one with the key ('' all), with
-- their type; the catalogue (@FILTRO S) and the worker's capture (N) list the same.
SELECT CLAVE AS clave, DESCRIPCION AS nombre, CVE_TIPO, CASE CVE_TIPO WHEN 1 THEN 'PRIVADA' ELSE 'PUBLICA' END AS TIPO
FROM dbINSTITUCIONES WHERE @CVE_ESC IN ('', CLAVE) ORDER BY CLAVE;
