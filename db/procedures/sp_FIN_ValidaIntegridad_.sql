-- sp_FIN_ValidaIntegridad_ @IDFIN (NC620010_01.ExecutaValidaIntegridadFiniquito_): the settlement's errors, a row each: a perception or
-- deduction below zero, or a line of a concept not in the catalog.
SELECT D.ID_FINIQUITO, D.CLAVE_CONCEPTO, D.TOTAL, CASE WHEN C.cve93 IS NULL THEN 'CONCEPTO NO EXISTE' ELSE 'IMPORTE NEGATIVO' END AS ERROR
FROM dbFINIQUITOSDET D LEFT JOIN dbENC49 C ON C.cve93 = D.CLAVE_CONCEPTO
WHERE D.ID_FINIQUITO = @IDFIN AND (C.cve93 IS NULL OR (C.cve94 IN ('P', 'D') AND D.TOTAL < 0));
