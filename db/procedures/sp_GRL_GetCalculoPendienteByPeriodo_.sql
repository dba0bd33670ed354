-- sp_GRL_GetCalculoPendienteByPeriodo_ @TIPO_NOMINA, @PERIODO, @CVEEMPRESA (CLS_CATALOGOS.GetCalculoPendienteByPeriodo): PROCEDE is 0
-- while a concept captured in the period for the company's workers of the payroll type has no calculated total.
SELECT CASE WHEN EXISTS (SELECT 1 FROM dbTRABNOMI_ACT N INNER JOIN dbENC77 T ON T.cve107 = N.CLAVE_TRABAJADOR INNER JOIN dbENC73 M ON M.NUM_DOC = T.NUM_DOC
  WHERE N.CLAVE_PERIODO = @PERIODO AND M.cve116 = @TIPO_NOMINA AND (@CVEEMPRESA IN ('', '*') OR N.CLAVE_EMPRESA = @CVEEMPRESA) AND N.TOTAL IS NULL) THEN 0 ELSE 1 END AS PROCEDE;
