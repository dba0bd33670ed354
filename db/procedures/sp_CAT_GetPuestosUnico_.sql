-- sp_CAT_GetPuestosUnico_ @CLAVE_EMPRESA, @CLAVE_PUESTO (CLS_GENERAL.GetCatPuestosUnico, NC890010, NC890011): the company's positions, each key
-- once (its first row), or the one given, with its STPS occupation as OCUP_STPS.
SELECT P.*, P.CVE_STPS_OCUPACION AS OCUP_STPS FROM dbENC5 P WHERE P.NUM_DOC IN (SELECT MIN(NUM_DOC) FROM dbENC5 WHERE CLAVE_EMPRESA = @CLAVE_EMPRESA
  AND (IFNULL(@CLAVE_PUESTO, '') = '' OR cve10 = @CLAVE_PUESTO) GROUP BY cve10) ORDER BY P.cve10;
