-- sp_rpt_ReciboCreaDatosGeneralesP1_ @periodo, @FECHAPAGO, @NOMINACAN, @AGRUPACION, @USUARIO, … (the receipt screens): the lines of
-- the period (perceptions and deductions) of the user's chosen workers, grouped by the screen's grouping, for the receipt reports.
DELETE FROM rptRECIBO_DATOS WHERE COALESCE(USUARIO, '') = COALESCE(@USUARIO, '');
INSERT INTO rptRECIBO_DATOS
SELECT @USUARIO, CASE @AGRUPACION WHEN 'Sucursal' THEN T.cve111 WHEN 'Departamento' THEN T.cve109 WHEN 'Puesto' THEN T.cve110 WHEN 'Tipo Trabajador' THEN T.cve329 ELSE T.cve340 END,
  N.CLAVE_EMPRESA, N.CLAVE_PERIODO, @FECHAPAGO, @NOMINACAN, N.CLAVE_TRABAJADOR, T.txt93 || ' ' || T.txt91 || ' ' || T.txt92, C.cve94, N.CLAVE_CONCEPTO, C.txt79, N.TOTAL
FROM rptRECIBO_TRABAJADORES R INNER JOIN dbTRABNOMI_ACT N ON N.CLAVE_TRABAJADOR = R.CLAVE_TRABAJADOR INNER JOIN dbENC77 T ON T.cve107 = N.CLAVE_TRABAJADOR
  INNER JOIN dbENC49 C ON C.cve93 = N.CLAVE_CONCEPTO
WHERE COALESCE(R.USUARIO, '') = COALESCE(@USUARIO, '') AND N.CLAVE_PERIODO = @periodo AND C.cve94 IN ('P', 'D');
