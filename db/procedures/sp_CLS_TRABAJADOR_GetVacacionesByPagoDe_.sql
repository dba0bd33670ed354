-- sp_CLS_TRABAJADOR_GetVacacionesByPagoDe_ @CLAVE_TRABAJADOR, @PAGODE (CLS_TRABAJADOR.GetVacacionesByPagoDe): the worker's vacations, all (T)
-- or those paid as Vacaciones (V), in order, each with the days its year of service grants (dias_vacaciones).
SELECT V.ID, V.anio AS PERIODO, V.fecha_inicial, (SELECT D.num3 FROM dbENC77 E JOIN dbENC4 F ON F.cve6 = E.cve329 JOIN dbDET4 D ON D.NUM_DOC = F.NUM_DOC
    WHERE E.cve107 = V.CLAVE_TRABAJADOR AND D.cve9 = V.anio) AS dias_vacaciones, V.duracion, V.D1, V.D2, V.fecha_final, V.saldo_dias, V.anticipadas, V.aplicaEn,
  V.cancela_dias, V.PAGODE, V.anio, V.fecha_alta_ingreso
FROM dbVACACIONES V WHERE V.CLAVE_TRABAJADOR = @CLAVE_TRABAJADOR AND (@PAGODE = 'T' OR V.PAGODE = 'Vacaciones') ORDER BY V.fecha_inicial, V.ID;
