-- sp_CLS_CATALOGOS_ExportaCatDeptos_ @CveEmpresaOri, @CveEmpresaDes (CLS_CATALOGOS.ExportaCatDeptos, NR720010): the origin company's departments, keyed for the destination, in the columns the catalog import (NR700010) reads.
SELECT @CveEmpresaDes AS cve_empresa, cve3 AS cve_depto, txt2 AS nombre, txt3 AS cta_contable, cve4 AS cve_centro, cve_division
FROM dbENC2 WHERE CLAVE_EMPRESA = @CveEmpresaOri ORDER BY cve3;
