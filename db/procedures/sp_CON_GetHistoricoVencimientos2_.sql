-- sp_CON_GetHistoricoVencimientos2_ @fecha_inicial, @fecha_final (CLS_CONTRATOS.GetHistoricoVencimientos2, NC430011): as
-- sp_CON_GetHistoricoVencimientos_, the mass contracts begun between the dates.
SELECT H.ID, H.CLAVE_TRABAJADOR, E.txt91 || ' ' || E.txt92 || ' ' || E.txt93 AS nombre_completo, E.fha90 AS fecha_alta, H.fecha_final AS fecha_vencimiento,
  H.fecha_inicial AS fecha_inicio, H.duracion, H.fecha_final
FROM dbTRAHISCO H JOIN dbENC77 E ON E.cve107 = H.CLAVE_TRABAJADOR
WHERE H.ORIGEN = 'M' AND date(H.fecha_inicial) BETWEEN date(@fecha_inicial) AND date(@fecha_final) ORDER BY H.fecha_inicial, H.CLAVE_TRABAJADOR;
