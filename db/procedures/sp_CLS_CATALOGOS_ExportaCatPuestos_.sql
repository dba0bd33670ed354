-- sp_CLS_CATALOGOS_ExportaCatPuestos_ @CveEmpresaOri, @CveEmpresaDes (CLS_CATALOGOS.ExportaCatPuestos, NR720010): the origin company's positions, keyed for the destination, in the columns the catalog import (NR700010) reads.
SELECT @CveEmpresaDes AS cve_empresa, CLAVE_DEPTO AS cve_depto, cve10 AS cve_puesto, txt6 AS nombre, txt342 AS factor, num9 AS sueldo, num10 AS plazas,
  txt236 AS cuenta, txt237 AS actividad1, txt238 AS actividad2, CUOTA_SINDICAL AS cuota, TOPE_SM AS tope_sm
FROM dbENC5 WHERE CLAVE_EMPRESA = @CveEmpresaOri ORDER BY CLAVE_DEPTO, cve10;
