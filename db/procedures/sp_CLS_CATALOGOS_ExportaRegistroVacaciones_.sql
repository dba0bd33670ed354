-- sp_CLS_CATALOGOS_ExportaRegistroVacaciones_ @CveEmpresaOri, @CveEmpresaDes, @activo (CLS_CATALOGOS.ExportaRegistroVacaciones, NR720010): the vacations of the origin company's workers (activo SI, NO or * for both), for the destination, in the columns the catalog import (NR700010) reads.
SELECT V.CLAVE_TRABAJADOR AS clave_trabajador, V.anio, V.fecha_inicial AS periodo_ini, V.fecha_final AS periodo_fin, V.fecha_inicial AS fecha_ini,
  V.duracion, V.fecha_final AS fecha_fin, V.saldo_dias AS saldo, V.fecha_alta_ingreso AS antiguedad,
  (SELECT S.PRESTACION FROM dbVACACIONES_SALDOS S WHERE S.CLAVE_TRABAJADOR = V.CLAVE_TRABAJADOR AND S.ANIO = V.anio) AS dias_vacaciones, @CveEmpresaDes AS empresa
FROM dbVACACIONES V INNER JOIN dbENC77 W ON W.cve107 = V.CLAVE_TRABAJADOR
WHERE W.cve340 = @CveEmpresaOri AND (@activo = '*' OR W.cve343 = @activo) ORDER BY V.CLAVE_TRABAJADOR, V.fecha_inicial;
