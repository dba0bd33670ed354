-- sp_CAL_CalculaPrimasDominicales_Pfl_ @Tiponomina, @USUARIO, @CVEEMPRESA (CLS_CALCULO.CalculoPrimasDominicales3_): for every worker of
-- the company's payroll type, the Sundays worked in its current period (overtime days that fall on a Sunday) become the capture
-- (CAP1) of the Sunday premium, concept 19.
DELETE FROM dbTRABNOMI_ACT WHERE CLAVE_CONCEPTO = '19' AND CLAVE_EMPRESA = @CVEEMPRESA
  AND CLAVE_PERIODO IN (SELECT txt61 FROM dbENC46 WHERE cve63 = @Tiponomina AND CLAVE_EMPRESA = @CVEEMPRESA);
INSERT INTO dbTRABNOMI_ACT (CLAVE_TRABAJADOR, CLAVE_CONCEPTO, CLAVE_PERIODO, CLAVE_EMPRESA, CAP1)
SELECT T.cve107, '19', E.txt61, E.CLAVE_EMPRESA, COUNT(DISTINCT H.FECHA)
FROM dbENC77 T INNER JOIN dbENC73 N ON T.num75 = N.NUM_DOC INNER JOIN dbENC46 E ON E.cve63 = N.cve116 AND E.CLAVE_EMPRESA = T.cve340
  INNER JOIN dbDET46 D ON D.NUM_DOC = E.NUM_DOC AND D.cve64 = E.txt61
  INNER JOIN dbHORASEXTRA H ON H.CLAVE_TRABAJADOR = T.cve107 AND H.FECHA BETWEEN D.fha64 AND D.fha65 AND strftime('%w', H.FECHA) = '0'
WHERE N.cve116 = @Tiponomina AND T.cve340 = @CVEEMPRESA
GROUP BY T.cve107, E.txt61, E.CLAVE_EMPRESA;
