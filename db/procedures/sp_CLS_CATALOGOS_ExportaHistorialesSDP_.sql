-- sp_CLS_CATALOGOS_ExportaHistorialesSDP_ @CveEmpresaOri, @CveEmpresaDes, @activo (CLS_CATALOGOS.ExportaHistorialesSDP, NR720010): the branch, department and position history (tipo S, D or P) of the origin company's workers (activo SI, NO or * for both), for the destination, in the columns the catalog import (NR700010) reads.
SELECT H.CLAVE_TRABAJADOR AS clave, H.FECHA_CAMBIO AS fecha, H.TIPO_HIST AS tipo, H.CLAVE AS clave_sdp, @CveEmpresaDes AS empresa
FROM dbHISTORIAL_DPS H INNER JOIN dbENC77 W ON W.cve107 = H.CLAVE_TRABAJADOR
WHERE W.cve340 = @CveEmpresaOri AND (@activo = '*' OR W.cve343 = @activo) ORDER BY H.CLAVE_TRABAJADOR, H.FECHA_CAMBIO;
