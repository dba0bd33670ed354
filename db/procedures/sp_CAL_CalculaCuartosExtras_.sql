-- sp_CAL_CalculaCuartosExtras_ @CVEEMP, @CVETRA, @FECINI, @FECFIN, @COSTO, @FORMULARIO (CLS_CALCULO.CalculoCuartosExtras): the extra
-- cuartos the worker made between the dates (NC380010) and what they are worth at the cost of one.
SELECT IFNULL(SUM(CUARTOS_EXTRAS), 0) AS TOTAL_CUARTOS, IFNULL(SUM(CUARTOS_EXTRAS), 0) * @COSTO AS COSTO_TOTAL
FROM dbHORASEXTRA WHERE CLAVE_EMPRESA = @CVEEMP AND CLAVE_TRABAJADOR = @CVETRA AND date(FECHA) BETWEEN date(@FECINI) AND date(@FECFIN);
