-- sp_CAL_CalculaPensionesAlimenticias_ @CLAVE_EMPRESA, @CLAVE_TRABAJADOR, @CLAVE_NOMINA, @CLAVE_PERIODO, @CON_PERC, @CON_51, @CON_51A,
-- @CON_52, @CON_45, @CON_42, @CON_53A, @CON_59, @CON_51B, @CON_51D, @NOGR (CLS_CONCEPTO.CalculaPensionAlimenticia): the alimony of
-- the pay, by the worker's pension (TIPO_PENSION 1: VALOR_PENSION % of the perceptions less taxes, social security and union
-- and meal deductions; 2: the fixed VALOR_PENSION); no pension gives 0.
SELECT CASE N.TIPO_PENSION
    WHEN 1 THEN (@CON_PERC - @CON_51 - @CON_51A - @CON_51B - @CON_51D - @CON_52 - @CON_53A - @CON_59) * N.VALOR_PENSION / 100
    WHEN 2 THEN N.VALOR_PENSION ELSE 0 END AS PENSION
FROM dbENC77 T INNER JOIN dbENC73 N ON T.num75 = N.NUM_DOC
WHERE T.cve107 = @CLAVE_TRABAJADOR AND T.cve340 = @CLAVE_EMPRESA;
