-- sp_CLS_CATALOGOS_ExportaCatCenCostos_ @CveEmpresaOri, @CveEmpresaDes (CLS_CATALOGOS.ExportaCatCenCostos, NR720010): the origin company's cost centers, keyed for the destination, in the columns the catalog import (NR700010) reads.
SELECT @CveEmpresaDes AS cve_empresa, cve1 AS cve_centro, txt1 AS nombre, NULL AS cta_contable FROM dbENC1 WHERE CLAVE_EMPRESA = @CveEmpresaOri ORDER BY cve1;
