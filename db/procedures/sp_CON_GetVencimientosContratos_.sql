-- sp_CON_GetVencimientosContratos_ @fecha_inicial, @fecha_final, @duracion_default (CLS_CONTRATOS.GetVencimientosContratos): the active
-- workers' contracts in force that end between the dates, each with the contract that would follow it (from the next day, for the days given).
SELECT H.ID, H.CLAVE_TRABAJADOR, E.txt91 || ' ' || E.txt92 || ' ' || E.txt93 AS nombre_completo, E.fha90 AS fecha_alta, H.fecha_final AS fecha_vencimiento,
  date(H.fecha_final, '+1 day') || ' 00:00:00' AS fecha_inicio, @duracion_default AS duracion,
  date(H.fecha_final, '+' || @duracion_default || ' days') || ' 00:00:00' AS fecha_final, 'SI' AS generar
FROM dbTRAHISCO H JOIN dbENC77 E ON E.cve107 = H.CLAVE_TRABAJADOR
WHERE E.cve343 = 'SI' AND H.estatus = 1 AND date(H.fecha_final) BETWEEN date(@fecha_inicial) AND date(@fecha_final) ORDER BY H.fecha_final, H.CLAVE_TRABAJADOR;
