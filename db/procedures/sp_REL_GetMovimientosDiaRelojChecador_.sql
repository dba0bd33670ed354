-- The punches of active workers at the clock @CLAVE_RELOJ, newest first:
-- @MOSTRAR_REGISTROS 0 this year, 1 this month and the one before, 2 this month, 3 the day of the
-- clock's last punch (CLS_RelojDataObject.GetMovimientosDiaRelojChecador).
SELECT r.ID, r.CLAVE_TRABAJADOR, RTRIM(t.txt91) + ' ' + RTRIM(t.txt92) + ' ' + RTRIM(t.txt93) AS nombre_completo, r.tipo, r.FECHA AS fecha, r.hora
FROM dbTBCHECA r INNER JOIN dbENC77 t ON t.cve107 = r.CLAVE_TRABAJADOR AND t.cve340 = r.clave_empresa
WHERE r.CLAVE_RELOJ = @CLAVE_RELOJ AND t.cve343 = 'SI'
  AND ((@MOSTRAR_REGISTROS = 0 AND DATEDIFF(yy, r.FECHA, GETDATE()) = 0)
    OR (@MOSTRAR_REGISTROS = 1 AND DATEDIFF(mm, r.FECHA, GETDATE()) BETWEEN 0 AND 1)
    OR (@MOSTRAR_REGISTROS = 2 AND DATEDIFF(mm, r.FECHA, GETDATE()) = 0)
    OR (@MOSTRAR_REGISTROS = 3 AND DATEDIFF(dd, r.FECHA, (SELECT MAX(m.FECHA) FROM dbTBCHECA m WHERE m.CLAVE_RELOJ = @CLAVE_RELOJ)) = 0))
ORDER BY r.ID DESC;
