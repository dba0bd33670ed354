-- sp_CLS_CATALOGOS_ExportaCatSucursales_ @CveEmpresaOri, @CveEmpresaDes (CLS_CATALOGOS.ExportaCatSucursales, NR720010): the origin company's branches, keyed for the destination, in the columns the catalog import (NR700010) reads.
SELECT txt163 AS registro, @CveEmpresaDes AS cve_empresa, cve16 AS cve_sucursal, txt12 AS nombre, txt318 AS calle, txt389 AS numero, txt317 AS colonia,
  txt316 AS poblacion, txt315 AS municipio, txt314 AS estado, num148 AS cp, num149 AS telefono1, num150 AS telefono2, num151 AS telefono3,
  nomcomercial AS nom_comercial, txt13 AS gerente, representante1, ocupacion1, representante2, ocupacion2, num146 AS cta_contable, subclave AS subcveempresa,
  NULL AS formulario, RECIBONET AS recibonet, AUDITANET AS auditanet, GUARDATA AS guardata, COMMAN AS comman
FROM dbENC7 WHERE cve349 = @CveEmpresaOri ORDER BY cve16;
