-- sp_CON_GetHistoricoVencimientos3_ @fecha_inicial, @fecha_final, @filtroSucursal, @filtroTipoTrabajador, @cveemp (CLS_CONTRATOS.GetHistoricoVencimientos3,
-- NC430012): the company's mass contracts begun between the dates, of the branches and factor types listed ('01','02'), each to print (IMPRIME SI).
SELECT H.ID, H.CLAVE_TRABAJADOR, E.txt91 || ' ' || E.txt92 || ' ' || E.txt93 AS nombre_completo, E.fha90 AS fecha_alta, H.fecha_final AS fecha_vencimiento,
  H.fecha_inicial AS fecha_inicio, H.duracion, H.fecha_final, 'SI' AS IMPRIME
FROM dbTRAHISCO H JOIN dbENC77 E ON E.cve107 = H.CLAVE_TRABAJADOR
WHERE H.ORIGEN = 'M' AND date(H.fecha_inicial) BETWEEN date(@fecha_inicial) AND date(@fecha_final) AND E.cve340 = @cveemp
  AND instr(@filtroSucursal, '''' || E.cve111 || '''') > 0 AND instr(@filtroTipoTrabajador, '''' || E.cve329 || '''') > 0
ORDER BY H.fecha_inicial, H.CLAVE_TRABAJADOR;
