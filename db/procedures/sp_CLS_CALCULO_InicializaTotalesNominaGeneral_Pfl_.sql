-- sp_CLS_CALCULO_InicializaTotalesNominaGeneral_Pfl_ @FiltroEmpresa, @FiltroSucursal, @FiltroNomina, @TipoNomina, @USUARIO, @CVEEMPRESA,
-- @SOLOCAMBIOS (CLS_CALCULO.InicializaTotalesNominaGeneral): the results of the company's active workers of the payroll type in its
-- current period start again at 0 (an empty filter takes all); captures stay.
UPDATE dbTRABNOMI_ACT SET TOTAL = 0, EXENTO = 0
WHERE CLAVE_EMPRESA = @CVEEMPRESA
  AND CLAVE_PERIODO IN (SELECT txt61 FROM dbENC46 WHERE cve63 = @TipoNomina AND CLAVE_EMPRESA = @CVEEMPRESA)
  AND CLAVE_TRABAJADOR IN (SELECT E.cve107 FROM dbENC77 E INNER JOIN dbENC73 N ON E.num75 = N.NUM_DOC
    WHERE UPPER(E.cve343) IN ('SI', 'S') AND E.cve340 = @CVEEMPRESA AND N.cve116 = @TipoNomina
      AND IFNULL(@FiltroEmpresa, '') IN ('', '*', E.cve340) AND IFNULL(@FiltroSucursal, '') IN ('', '*', E.cve111) AND IFNULL(@FiltroNomina, '') IN ('', '*', N.cve116));
