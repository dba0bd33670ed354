-- sp_CON_GetVencimientosContratos2_ @documento, @fecha_inicial, @fecha_final, @duracion_default (CLS_CONTRATOS.GetVencimientosContratos2, NC430011):
-- as sp_CON_GetVencimientosContratos_, the contracts in force that end between the dates, each proposed anew; the document is the one printed.
DELETE FROM dbVENCIMIENTOSCONTRATOS;
INSERT INTO dbVENCIMIENTOSCONTRATOS (ID_CONTRATO, CLAVE_TRABAJADOR, fecha_inicio, duracion, fecha_final, generar, imprimir)
SELECT H.ID, H.CLAVE_TRABAJADOR, date(H.fecha_final, '+1 day') || ' 00:00:00', @duracion_default, date(H.fecha_final, '+' || @duracion_default || ' days') || ' 00:00:00', 'SI', 'SI'
FROM dbTRAHISCO H JOIN dbENC77 E ON E.cve107 = H.CLAVE_TRABAJADOR
WHERE E.cve343 = 'SI' AND H.estatus = 1 AND date(H.fecha_final) BETWEEN date(@fecha_inicial) AND date(@fecha_final);
SELECT V.ID, V.CLAVE_TRABAJADOR, E.txt91 || ' ' || E.txt92 || ' ' || E.txt93 AS nombre_completo, E.fha90 AS fecha_alta, H.fecha_final AS fecha_vencimiento,
  V.fecha_inicio, V.duracion, V.fecha_final, V.generar
FROM dbVENCIMIENTOSCONTRATOS V JOIN dbTRAHISCO H ON H.ID = V.ID_CONTRATO JOIN dbENC77 E ON E.cve107 = V.CLAVE_TRABAJADOR ORDER BY H.fecha_final, V.CLAVE_TRABAJADOR;
