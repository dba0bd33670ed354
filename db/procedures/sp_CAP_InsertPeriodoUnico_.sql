-- sp_CAP_InsertPeriodoUnico_ (NC470010.InsertaPeriodoUnico, CLS_CALENDARIOS.InsertCalendariosNomina): adds the period @NAPP to the
-- company's payroll type @TipoNomina, with its own flags (a new dbENC45 row; the month of accumulation by name, kept by number).
-- @BISIESTO and @DIAS_BIM are not kept: vwCLS_PERIODO works them out from the dates.
INSERT INTO dbENC45 (NUM_DOC, cve65, cve66, cve67, cve68, cve69, cve70, cve71, cve72, cve73)
SELECT COALESCE(MAX(NUM_DOC), 0) + 1, @MesInicia, @MesFinal, @AñoInicia, @AñoFinal, @BimestreInicia, @BimestreFinal, @Especial1, @Especial2,
  COALESCE(NULLIF((instr('ENERO     FEBRERO   MARZO     ABRIL     MAYO      JUNIO     JULIO     AGOSTO    SEPTIEMBREOCTUBRE   NOVIEMBRE DICIEMBRE ',
    substr(upper(trim(@MesAcumula)) || '          ', 1, 10)) + 9) / 10, 0), @MesAcumula)
FROM dbENC45;
INSERT INTO dbDET46 (NUM_DOC, cve64, num49, fha64, fha65, num48, fha538, fha539, txt388, FECHA_PAGO, EJERCICIO, SECUENCIA, SECUENCIAS_MES, MES_CONTABLE,
  INCLUYE_BAJAS, INCLUYE_INGRESOS, CERRADO_OMITIR, REF_PERIODO, REF_INVERT, USUARIO)
SELECT E.NUM_DOC, @NAPP, (SELECT MAX(NUM_DOC) FROM dbENC45), @FechaInicial, @FechaFinal, @DiasporPeriodo, @FechaCorteInicial, @FechaCorteFinal, @Cerrado, @FECHA_PAGO,
  @EJERCICIO, @PeriodoActual, @PeriodosMes, @MES_CONTABLE, @INCLUYE_BAJAS, @INCLUYE_INGRESOS, @CERRADO_OMITIR, @REFPERIODO, @REFINVERT, @USUARIO
FROM dbENC46 E WHERE E.CLAVE_EMPRESA = @CVEEMPRESA AND E.cve63 = @TipoNomina;
