-- sp_CON_DeleteContratosMasivos_ @fecha_inicial, @fecha_final, @ORIGEN (CLS_CONTRATOS.DeleteMasivos): the mass contracts begun between the dates
-- go, and the newest contract left of each of their workers is again the one in force.
UPDATE dbTRAHISCO SET estatus = CASE WHEN ID = (SELECT MAX(H.ID) FROM dbTRAHISCO H WHERE H.CLAVE_TRABAJADOR = dbTRAHISCO.CLAVE_TRABAJADOR
  AND NOT (IFNULL(H.ORIGEN, '') = 'M' AND date(H.fecha_inicial) BETWEEN date(@fecha_inicial) AND date(@fecha_final))) THEN 1 ELSE 0 END
WHERE CLAVE_TRABAJADOR IN (SELECT CLAVE_TRABAJADOR FROM dbTRAHISCO WHERE ORIGEN = 'M' AND date(fecha_inicial) BETWEEN date(@fecha_inicial) AND date(@fecha_final));
DELETE FROM dbTRAHISCO WHERE ORIGEN = 'M' AND date(fecha_inicial) BETWEEN date(@fecha_inicial) AND date(@fecha_final);
