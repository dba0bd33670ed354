-- sp_CON_DeleteContratosMasivos_ @fecha_inicial, @fecha_final, @ORIGEN (CLS_CONTRATOS.DeleteMasivos): the mass contracts begun between the dates
-- go, and each worker's newest contract left is again the one in force.
DELETE FROM dbTRAHISCO WHERE ORIGEN = 'M' AND date(fecha_inicial) BETWEEN date(@fecha_inicial) AND date(@fecha_final);
UPDATE dbTRAHISCO SET estatus = CASE WHEN ID = (SELECT MAX(H.ID) FROM dbTRAHISCO H WHERE H.CLAVE_TRABAJADOR = dbTRAHISCO.CLAVE_TRABAJADOR) THEN 1 ELSE 0 END;
