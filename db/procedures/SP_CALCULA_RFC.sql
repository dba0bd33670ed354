-- SP_CALCULA_RFC @NOMBRES_AUX, @APATERNO_AUX, @AMATERNO_AUX, @FECHANACIMIENTO (MOD_FUNCIONES.CalculoRFCNuevo, NC810010): the RFC's
-- ten characters from the name: the first letter and first inner vowel of the first surname, the first letter of the second
-- (X without one) and of the name, then the birth date as YYMMDD.
WITH v(p) AS (SELECT instr(substr(UPPER(@APATERNO_AUX), 2), c) FROM (SELECT 'A' AS c UNION ALL SELECT 'E' UNION ALL SELECT 'I' UNION ALL SELECT 'O' UNION ALL SELECT 'U'))
SELECT substr(UPPER(@APATERNO_AUX), 1, 1)
  || IFNULL((SELECT substr(UPPER(@APATERNO_AUX), MIN(p) + 1, 1) FROM v WHERE p > 0), 'X')
  || IFNULL(NULLIF(substr(UPPER(IFNULL(@AMATERNO_AUX, '')), 1, 1), ''), 'X')
  || substr(UPPER(@NOMBRES_AUX), 1, 1)
  || substr(strftime('%Y%m%d', @FECHANACIMIENTO), 3) AS RFC;
