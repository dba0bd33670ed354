-- sp_CLS_CATALOGOS_ExportaCatTurnos_ @CveEmpresaOri, @CveEmpresaDes (CLS_CATALOGOS.ExportaCatTurnos, NR720010): the origin company's shifts, keyed for the destination, in the columns the catalog import (NR700010) reads.
SELECT @CveEmpresaDes AS cve_empresa, CLAVE_HORARIO AS cve_turno, descripcion, NULL AS dia, NULL AS hr_entrada, NULL AS hr_salcom, NULL AS hr_entcom,
  NULL AS hr_salida, NULL AS categoria
FROM dbHORARIOS WHERE CLAVE_EMPRESA = @CveEmpresaOri ORDER BY CLAVE_HORARIO;
