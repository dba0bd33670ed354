-- sp_CLS_CATALOGOS_ExportaRegistroAusentismos_ @CveEmpresaOri, @CveEmpresaDes, @activo (CLS_CATALOGOS.ExportaRegistroAusentismos, NR720010): the absences of the origin company's workers (activo SI, NO or * for both), for the destination, in the columns the catalog import (NR700010) reads.
SELECT @CveEmpresaDes AS clave_empresa, A.cve146 AS clave_trabajador, A.tipo AS ausentismo, A.fha194 AS fecha
FROM dbAUSENTISMOS A INNER JOIN dbENC77 W ON W.cve107 = A.cve146
WHERE W.cve340 = @CveEmpresaOri AND (@activo = '*' OR W.cve343 = @activo) AND A.tipo NOT IN ('I', 'V') ORDER BY A.cve146, A.fha194;
