-- sp_GRL_GetAusentismosByFecha_ @CLAVE_AUSENTISMO, @fecha_i, @fecha_f (CLS_AUSENTISMO.GetAusentismosByTipoAndFecha): the absences of the
-- type between the two days, with the worker's name and the type's description.
SELECT A.tipo AS CLAVE_AUSENTISMO, A.ID, A.cve146 AS CLAVE_TRABAJADOR, E.txt91 || ' ' || E.txt92 || ' ' || E.txt93 AS nombre_completo,
  A.tipo AS tipo_ausentismo, T.descripcion, A.fha194 AS fecha_ausentismo
FROM dbAUSENTISMOS A LEFT JOIN dbENC77 E ON E.cve107 = A.cve146 AND E.cve340 = A.CLAVE_EMPRESA
LEFT JOIN dbTIPOSAUSENTISMO T ON T.CLAVE_COMPANIA = A.CLAVE_EMPRESA AND T.clave = A.tipo
WHERE A.tipo = @CLAVE_AUSENTISMO AND date(A.fha194) BETWEEN date(@fecha_i) AND date(@fecha_f) ORDER BY A.cve146;
