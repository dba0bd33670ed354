-- sp_CLS_FINIQUITO_GetFiniquitosDiferenciaPrestaciones_ @CVEEMPRESA, @CVEFACTOR_ANT, @CVEFACTOR_NEW, @ANTIGUEDAD
-- (CLS_FINIQUITO.FactoresDiferentes): the bonus and vacation days the company's former benefits table gave at the seniority
-- (years) over those the new one gives.
SELECT A.num2 - N.num2 AS AGUINALDO_DIF, A.num3 - N.num3 AS VACACIONES_DIF
FROM dbENC4 EA INNER JOIN dbDET4 A ON A.NUM_DOC = EA.NUM_DOC, dbENC4 EN INNER JOIN dbDET4 N ON N.NUM_DOC = EN.NUM_DOC
WHERE EA.CLAVE_EMPRESA = @CVEEMPRESA AND EA.cve6 = @CVEFACTOR_ANT AND A.cve9 = @ANTIGUEDAD
  AND EN.CLAVE_EMPRESA = @CVEEMPRESA AND EN.cve6 = @CVEFACTOR_NEW AND N.cve9 = @ANTIGUEDAD;
