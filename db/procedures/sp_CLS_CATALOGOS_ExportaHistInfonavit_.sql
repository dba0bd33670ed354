-- sp_CLS_CATALOGOS_ExportaHistInfonavit_ @CveEmpresaOri, @CveEmpresaDes, @activo (CLS_CATALOGOS.ExportaHistInfonavit, NR720010): the Infonavit credit movements of the origin company's workers (activo SI, NO or * for both), for the destination, in the columns the catalog import (NR700010) reads.
SELECT M.CLAVE_TRABAJADOR AS clave_trabajador, M.NUM_CREDITO AS num_credito, M.FECHA_OTOR AS f_otorgado, M.FECHA_INICIO AS inicio_retencion,
  M.TIPO_CRED AS tipo_credito, M.FECHA_MOV AS f_movimiento, M.TIPO_MOV AS tipo_movimiento, M.VALOR AS valor, @CveEmpresaDes AS empresa
FROM dbMOVSINFONAVIT M INNER JOIN dbENC77 W ON W.cve107 = M.CLAVE_TRABAJADOR
WHERE W.cve340 = @CveEmpresaOri AND (@activo = '*' OR W.cve343 = @activo) ORDER BY M.CLAVE_TRABAJADOR, M.FECHA_MOV;
