-- sp_CLS_CATALOGOS_GetFactoresIntegracionDetalle_ @CLAVE (CLS_CATALOGOS.GetFactoresIntegracionDetalle): the years of service the factor type holds.
SELECT D.cve9 AS anio FROM dbENC4 F INNER JOIN dbDET4 D ON D.NUM_DOC = F.NUM_DOC WHERE F.cve6 = @CLAVE ORDER BY D.cve9;
