-- sp_CLS_CATALOGOS_ExportaAcumulados_ @CveEmpresaOri, @CveEmpresaDes, @activo (CLS_CATALOGOS.ExportaAcumulados, NR720010): the monthly accumulated amounts of the origin company's workers (activo SI, NO or * for both), for the destination, in the columns the catalog import (NR700010) reads.
SELECT A.CLAVE_TRABAJADOR AS clave_trabajador, @CveEmpresaDes AS empresa, A.ANIO AS anio, A.CLAVE_CONCEPTO AS clave_concepto, A.enero, A.febrero, A.marzo,
  A.abril, A.mayo, A.junio, A.julio, A.agosto, A.septiembre, A.octubre, A.noviembre, A.diciembre
FROM dbTRABACUM_M A INNER JOIN dbENC77 W ON W.cve107 = A.CLAVE_TRABAJADOR AND W.cve340 = A.CLAVE_EMPRESA
WHERE W.cve340 = @CveEmpresaOri AND (@activo = '*' OR W.cve343 = @activo) ORDER BY A.CLAVE_TRABAJADOR, A.ANIO, A.CLAVE_CONCEPTO;
