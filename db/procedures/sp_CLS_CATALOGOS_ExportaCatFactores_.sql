-- sp_CLS_CATALOGOS_ExportaCatFactores_ @CveEmpresaOri, @CveEmpresaDes (CLS_CATALOGOS.ExportaCatFactores, NR720010): the origin company's integration factor types with their seniority table, keyed for the destination, in the columns the catalog import (NR700010) reads.
SELECT @CveEmpresaDes AS cve_empresa, E.cve6 AS cve_factor, E.txt4 AS nombre, E.cve7 AS categoria, D.cve9 AS anio, D.num2 AS aguinaldo, D.num3 AS vacaciones,
  D.num4 AS pvaca, D.P_EXTRA AS extra1, D.P_EXTRADIAS AS extra2, D.num7 AS factor, D.VARIABLE AS variable, D.IMPORTE_ANUAL AS importe
FROM dbENC4 E INNER JOIN dbDET4 D ON D.NUM_DOC = E.NUM_DOC WHERE E.CLAVE_EMPRESA = @CveEmpresaOri ORDER BY E.cve6, D.cve9;
