-- sp_CLS_CATALOGOS_ExportaRegistroIncapacidades_ @CveEmpresaOri, @CveEmpresaDes, @activo (CLS_CATALOGOS.ExportaRegistroIncapacidades, NR720010): the incapacities of the origin company's workers (activo SI, NO or * for both), for the destination, in the columns the catalog import (NR700010) reads.
SELECT C.CLAVE_TRABAJADOR AS clave_trabajador, C.numero_incapacidad AS num_incapacidad, C.fecha_inicial AS fecha, C.duracion, C.tipo,
  C.CLAVE_RIESGO AS cve_riesgo, C.clasificacion, C.CLAVE_SECUELA AS control, C.nota, @CveEmpresaDes AS empresa
FROM dbINCAPACIDADES C INNER JOIN dbENC77 W ON W.cve107 = C.CLAVE_TRABAJADOR
WHERE W.cve340 = @CveEmpresaOri AND (@activo = '*' OR W.cve343 = @activo) ORDER BY C.CLAVE_TRABAJADOR, C.fecha_inicial;
