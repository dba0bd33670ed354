Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ESPIRIT.REPRH
Imports Xunit

''' <summary>
''' Part 009, the formula classes: each runs its ProcesarCalculoNomina on a worker, a period and
''' concepts made here, and the totals are the ones its own rules give.
''' </summary>
<Collection("SqlServer")>
Public Class Part009FormulasTests
    Implements IClassFixture(Of DisplayFixture)

    ''' <summary>The concepts by key, all of kind "C" unless named in Percepciones or Deducciones.</summary>
    Private Shared Function Conceptos(ByVal Claves As String, ByVal Percepciones As String, ByVal Deducciones As String) As CLS_COLLECTION_CONCEPTOS
        Dim C As New CLS_COLLECTION_CONCEPTOS
        For Each clave As String In Claves.Split(" "c)
            Dim tipo As String = If((" " & Percepciones & " ").Contains(" " & clave & " "), "P", If((" " & Deducciones & " ").Contains(" " & clave & " "), "D", "C"))
            C.Add(New CLS_CONCEPTO With {.Clave = clave, .IsVigente = True, .TipoConcepto = tipo, .Totaliza = tipo <> "C"})
        Next
        Return C
    End Function

    ''' <summary>
    ''' ALDEVIA: the salary is the daily wage by the days worked, the administrative cost a
    ''' percentage of it, the insurance a fixed amount by plan and size, and the card takes the
    ''' net pay. Captured absence counts keep the day counts off the absence tables.
    ''' </summary>
    <Fact>
    Public Sub AldeviaPaysSalaryCostAndInsurance()
        gPARAMS02.Modo_Operacion = ""
        gPARAMS02.SocioActivo = "SI"
        gPARAMS02.SocioPorcentaje = 10
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .CalcularNomina = True, .SueldoDiario = 500, .DiasTrabajados = 15,
                                           .ClaveSucursal = "01", .TipoPago = "TARJETA", .ClaveTipoNomina = "2"}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DIASF DPXP RETA DVAC DVIG DAUS DDESC DINCAP 01 GADM SEGU SUBT IVA TFAC PERC DEDU CHEQ TOTA TARJ", "01", "SEGU")
        For Each clave As String In {"DIASF", "DPXP", "RETA"}
            C.Item(clave).Capturado = True
        Next
        C.Item("DINCAP").Capturado = True
        C.Item("DINCAP").Cap1 = 1
        C.Item("SEGU").Capturado = True
        C.Item("SEGU").Cap1 = 1
        C.Item("SEGU").Cap2 = 2

        Dim F As I_FORMULARIO = New CLS_ALDEVIA
        F.ProcesarCalculoNomina(T, New CLS_PERIODO, C, New CLS_SALDOS_COLLECTION, New CLS_TIEMPoEXTRA_COLLECTION, Conceptos("01", "", ""))

        ' 15 days less 1 of captured incapacity, at 500 a day; 10% cost; plan 1 for 2 people is 130.
        Assert.Equal(14.0, C.Item("DVIG").Total)
        Assert.Equal(7000.0, C.Item("01").Total)
        Assert.Equal(700.0, C.Item("GADM").Total)
        Assert.Equal(130.0, C.Item("SEGU").Total)
        Assert.Equal(7700.0, C.Item("TFAC").Total)
        Assert.Equal(7000.0, C.Item("PERC").Total)
        Assert.Equal(130.0, C.Item("DEDU").Total)
        Assert.Equal(6870.0, C.Item("TARJ").Total)
        Assert.Equal(0.0, C.Item("CHEQ").Total)
    End Sub

    ''' <summary>
    ''' ALDEVIA: the social-welfare list "27, 45," adds its two keys into 49 (200 and 1000), exempt up to 7 days of the
    ''' minimum wage of 100 and taxed above it.
    ''' </summary>
    <Fact>
    Public Sub AldeviaAddsEachKeyOfTheSocialWelfareList()
        Dim Antes As Object() = {gPARAMS02.ConceptosPrevisionSocial, gPARAMS02.SalarioMinimoDf}
        gPARAMS02.ConceptosPrevisionSocial = "27, 45,"
        gPARAMS02.SalarioMinimoDf = 100
        ' A key the list does not hold shows its message modally: closed, so that the test fails rather than waits.
        Using mensajes As New Timer With {.Interval = 200}
            AddHandler mensajes.Tick, Sub() Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList().ForEach(Sub(x) x.Close())
            mensajes.Start()
            Try
                Dim W As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG DVAC DPEND 27 45 49 EX49 EXEN PGR1", "27 45", "")
                W.Item("DVIG").Total = 7
                W.Item("27").Total = 200
                W.Item("45").Total = 1000
                Call New CLS_ALDEVIA().c_49_PREVISION_SOCIAL_(New CLS_TRABAJADORc, New CLS_PERIODO, W)
                Assert.Equal(1200.0, W.Item("49").Total)
                Assert.Equal(700.0, W.Item("EX49").Total)
                Assert.Equal(500.0, W.Item("PGR1").Total)
            Finally
                gPARAMS02.ConceptosPrevisionSocial = Antes(0)
                gPARAMS02.SalarioMinimoDf = Antes(1)
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' A worker whose payroll is not calculated (on incapacity) gets only the day counts: CRYSTAL_INS
    ''' and REEF28 write his incapacity and absence days (REEF28 his vacation days too) and
    ''' clear the pay of his payment kind, card or cheque in CHEQ, cash in TOTA.
    ''' </summary>
    <Fact>
    Public Sub IncapacitatedWorkerGetsOnlyTheDayCounts()
        For Each F As I_FORMULARIO In New I_FORMULARIO() {New CLS_CRYSTAL_INS, New CLS_REEF28}
            For Each pago As String In {"TARJETA", "EFECTIVO"}
                Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .CalcularNomina = False, .DiasIncapacidad = 15, .DiasAusentismo = 2,
                                                   .DiasVacaciones = 3, .TipoPago = pago}
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DINCAP DAUS DVAC 01 CHEQ TOTA", "01", "")
                C.Item("01").Total = 100
                C.Item("CHEQ").Total = 500
                C.Item("TOTA").Total = 500

                F.ProcesarCalculoNomina(T, New CLS_PERIODO, C, New CLS_SALDOS_COLLECTION, New CLS_TIEMPoEXTRA_COLLECTION, Conceptos("01", "", ""))

                Assert.Equal(15.0, C.Item("DINCAP").Total)
                Assert.Equal(2.0, C.Item("DAUS").Total)
                Assert.Equal(If(TypeOf F Is CLS_REEF28, 3.0, 0.0), C.Item("DVAC").Total)
                Assert.Equal(100.0, C.Item("01").Total)
                Assert.Equal(If(pago = "TARJETA", 0.0, 500.0), C.Item("CHEQ").Total)
                Assert.Equal(If(pago = "TARJETA", 500.0, 0.0), C.Item("TOTA").Total)
            Next
        Next
    End Sub

    ''' <summary>
    ''' NOMINA_BASE_SQL keeps the worker in dbTRABAJADORESCALCULO (with PagoVigencia SI his absence
    ''' counts stay as his row held them), then runs each concept of the payroll's list by its
    ''' registered procedure, keeping each result before the next: the salary (usp_SUELDO) pays the
    ''' days less the unjustified absences, and the perceptions (usp_PERCEPCIONES) add up what the
    ''' salary kept.
    ''' </summary>
    <Fact>
    Public Sub NominaBaseSqlRunsEachConceptProcedureOnTheWorkersRow()
        gPARAMS02.PagoVigencia = "SI"
        Dim BAL As New LORVAVEX.ESPIRIT.BusinessLayer.CLS_TrabajadoresCalculoBAL
        BAL.Save(New LORVAVEX.ESPIRIT.EntityObjects.CLS_TrabajadoresCalculoInfo With {.Clave = "9001", .DIASF = 2})
        Dim T As New CLS_TRABAJADORc With {.Clave = "9001"}
        T.LoadKardexBasico()
        With T
            .ClaveCompania = "01" : .ClaveSucursal = "01" : .ClaveTipoNomina = "1" : .ClaveDepartamento = "" : .ClavePuesto = ""
            .Descanso1 = "" : .TipoFactor = "" : .TipoTrabajador = "" : .CategoriaFactor = "" : .Aplica_Uma = "NO" : .SueldoDiario = 400 : .DiasTrabajados = 15
        End With
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("1 PERC", "1", "")

        Dim F As I_FORMULARIO = New CLS_NOMINA_BASE_SQL
        F.ProcesarCalculoNomina(T, CLS_PERIODO.GetPeriodoByClave("202402"), C, New CLS_SALDOS_COLLECTION, New CLS_TIEMPoEXTRA_COLLECTION, Conceptos("1", "", ""))

        ' 15 days less 2 absences, at 400 a day.
        Assert.Equal(13.0, C.Item("1").Cap1)
        Assert.Equal(5200.0, C.Item("1").Total)
        Assert.Equal(5200.0, C.Item("1").Gravado)
        Assert.Equal(5200.0, C.Item("PERC").Total)
        Assert.Equal("01", BAL.GetEntityObject("9001").ClaveCompania)
    End Sub

    ''' <summary>
    ''' Runs the formula class in the full mode "A" on worker 1001 and period 202402 as the engine loads them (the
    ''' period's tables through MOD_TABLAS, a Friend module called by name) and the company's concept catalog; the run
    ''' shows no message.
    ''' </summary>
    Private Shared Function CalculaEnModoA(ByVal F As I_FORMULARIO) As CLS_COLLECTION_CONCEPTOS
        Dim P As CLS_PERIODO = CLS_PERIODO.GetPeriodoByClave("202402")
        g_PERIODO_ACTUAL = P.Clave
        LORVAVEX.PROCNASA.GLOBAL.gUSUARIO = LORVAVEX.PROCNASA.Classes.CLS_USUARIO.GetUsuaurioByLogin_("user")
        gPARAMS02.LoadParametrosByTrabajador("1001", "01")
        SetVariablesDeEntorno(P)
        Dim vistos As New List(Of String)
        Using mensajes As New Timer With {.Interval = 200}, L As New Label
            AddHandler mensajes.Tick, Sub()
                                          For Each M As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList()
                                              Dim texto = M.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                              vistos.Add(If(texto Is Nothing, M.Text, CStr(texto.GetValue(M))))
                                              M.Close()
                                          Next
                                      End Sub
            mensajes.Start()
            GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS").GetMethod("SetTablasCalculoGeneral").Invoke(Nothing, New Object() {"", "", "", L, "user", "01", "NO", P})
            Dim T As CLS_TRABAJADORc = CLS_TRABAJADORc.GetTrabajadorToCalculo("1001", "01", P)
            gPARAMS02.Modo_Operacion = "A"
            Dim C As CLS_COLLECTION_CONCEPTOS = CLS_CONCEPTO.GetCatalogoConceptosToCalculo2("1001")
            F.ProcesarCalculoNomina(T, P, C, New CLS_SALDOS_COLLECTION, New CLS_TIEMPoEXTRA_COLLECTION, CLS_CONCEPTO.GetCatalogoConceptosToCalculo2("1001"))
            mensajes.Stop()
            Assert.Empty(vistos)
            Return C
        End Using
    End Function

    ''' <summary>
    ''' SYVILIA: the salary is the days in force (16) by the daily wage (400), the seventh day a sixth of them (days
    ''' kept to two decimals) by the same wage, and both count in the days in force and the perceptions; taxed as ordinary
    ''' pay (rule 80, as the sample's concept capture keeps it), the fortnight's table gives the income tax.
    ''' </summary>
    <Fact>
    Public Sub SyviliaPaysTheDaysInForceAndTheSeventhDay()
        Dim C As CLS_COLLECTION_CONCEPTOS = CalculaEnModoA(New CLS_SYVILIA)
        Assert.Equal(6400.0, C.Item("01").Total)
        Assert.Equal(1068.0, C.Item("02").Total)
        Assert.Equal(18.67, C.Item("DVIG").Total, 2)
        Assert.Equal(7468.0, C.Item("PERC").Total)
        ' (7468 - 6382.81) x 17.92% + 583.65, no employment credit above 3642.60.
        Assert.Equal(778.12, C.Item("51").Total, 2)
    End Sub

    ''' <summary>
    ''' CRYSTAL_INS: the salary is the days in force by the daily wage, the fees the monthly wage whatever the days;
    ''' the social security quota is the one deduction, and the net, kept as the period's, leaves no overdraft.
    ''' </summary>
    <Fact>
    Public Sub CrystalInsPaysSalaryFeesAndTheNetOnTheCard()
        Dim C As CLS_COLLECTION_CONCEPTOS = CalculaEnModoA(New CLS_CRYSTAL_INS)
        Assert.Equal(6400.0, C.Item("01").Total)
        Assert.Equal(12160.0, C.Item("01A").Total)
        Assert.Equal(18560.0, C.Item("PERC").Total)
        Assert.True(C.Item("52").Total > 0)
        Assert.Equal(C.Item("52").Total, C.Item("DEDU").Total)
        Assert.Equal(0.0, C.Item("SGIRO").Total)
    End Sub

    ''' <summary>
    ''' CRYSTAL_INS: a union worker (category S) of company 005's branch 005 pays the union dues (150) at the month's end
    ''' alone.
    ''' </summary>
    <Fact>
    Public Sub CrystalInsChargesBranch005sDuesAtTheMonthsEnd()
        Dim Antes As Double = gPARAMS02.CuotaSindicalMonto
        gPARAMS02.CuotaSindicalMonto = 150
        Try
            Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .ClaveCompania = "005", .ClaveSucursal = "005", .CategoriaFactor = "S", .TipoTrabajador = "S"}
            For Each MesFin As Boolean In {False, True}
                Dim U As CLS_COLLECTION_CONCEPTOS = Conceptos("58 DNOM", "", "58")
                Call New CLS_CRYSTAL_INS().d_58_CUOTA_SINDICAL_(T, New CLS_PERIODO With {.MesFin = MesFin}, U, Conceptos("58", "", ""))
                Assert.Equal(If(MesFin, 150.0, 0.0), U.Item("58").Total)
            Next
        Finally
            gPARAMS02.CuotaSindicalMonto = Antes
        End Try
    End Sub

    ''' <summary>
    ''' ALMEVEL's settlement (CLS_ALMEVEL_fin): an indemnity given in months pays 30 days a month at the daily wage, at the
    ''' worker's wage or, for F05, at the rate in Cap3, whatever the seniority months hold.
    ''' </summary>
    <Fact>
    Public Sub AlmevelSettlementPaysTheIndemnityMonths()
        For Each clave As String In {"F01", "F05"}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("32", "32", "")
            C.Item("32").Cap3 = 400
            Dim F As New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = clave, .IndemnizacionMeses = 3, .AntiguedadMeses = 0}
            Call New CLS_ALMEVEL_fin().p_32_Indemnizacion(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO, C, F)
            Assert.Equal(90.0, C.Item("32").Cap1)
            Assert.Equal(36000.0, C.Item("32").Total)
        Next
    End Sub

    ''' <summary>
    ''' ALMEVEL: two rows of the same week are paid once, as one week, and a week marked truncated is not paid.
    ''' </summary>
    <Fact>
    Public Sub AlmevelOvertimePaysEachWeekOnceAndSkipsTruncatedWeeks()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 10C PGR1 EXEN", "10 11 17 18 10C", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
        ' The minimum wage's zone is looked up by branch; a branch with no row gives no minimum.
        Dim sucursales As New DataTable
        sucursales.Columns.Add("CLAVE_SUCURSAL")
        GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS").GetField("dbTRAHISSUjoindbSUCURSALjoindbREGIPATR").SetValue(Nothing, sucursales)

        Call New CLS_ALMEVEL().p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .ClaveSucursal = "1"}, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)

        ' Week 2 alone: 6 hours at 400 / 8 x 2 = 600.
        Assert.Equal(6.0, C.Item("10").Cap1)
        Assert.Equal(600.0, C.Item("10").Total)
    End Sub

    ''' <summary>
    ''' BAHIA: a week of overtime marked truncated is not paid, and the exempt share used by double hours and
    ''' holidays is counted once, so the rest day still finds its exempt half under the weekly ceiling (5 minimum wages).
    ''' </summary>
    <Fact>
    Public Sub BahiaSkipsTruncatedWeeksAndCountsTheExemptShareOnce()
        gPARAMS02.SalarioMinimoDf = 200
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 EXEN", "10 11 17 18", "")
        C.Item("17").AplicaUma = "NO"
        C.Item("18").AplicaUma = "NO"
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 4, .FestivoActual = 1, .DescansoActuales = 1})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 4, .IsSemanaTrunca = True})

        Call New CLS_BAHIA().p_10_HORAS_EXTRAS_(T, New CLS_PERIODO, C, H)

        ' Week 1 only: 4 double hours at 400 / 8 x 2; each of 400, 800 and 800 is half exempt, 1000 in all.
        Assert.Equal(4.0, C.Item("10").Cap1)
        Assert.Equal(400.0, C.Item("10").Total)
        Assert.Equal(400.0, C.Item("18").Exento)
        Assert.Equal(1000.0, C.Item("EXEN").Total)
    End Sub

    ''' <summary>
    ''' BAHIA: with PagoVigencia NO, a weekly worker absent the whole week has no days in force.
    ''' </summary>
    <Fact>
    Public Sub BahiaWorkerAbsentAllWeekHasNoDaysInForce()
        gPARAMS02.PagoVigencia = "NO"
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .DiasTrabajados = 7, .ClaveTipoNomina = "1"}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG DVAC DIASC DDESC DPXP DIASF DINCAP DIASM DIAST DIASO DIASP DIASR DIASS", "", "")
        C.Item("DIASF").Total = 6

        Call New CLS_BAHIA().c_DVIG_DiasTrabajados(T, New CLS_PERIODO, C)

        Assert.Equal(0.0, C.Item("DVIG").Total)
    End Sub

    ''' <summary>
    ''' BAHIA: with PagoVigencia NO the seventh day is a sixth of the payroll days (12 give 2), not of the days in force.
    ''' </summary>
    <Fact>
    Public Sub BahiaSeventhDayTakesThePayrollDaysWithPagoVigenciaNo()
        Dim Antes As String = gPARAMS02.PagoVigencia
        gPARAMS02.PagoVigencia = "NO"
        Try
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM DVIG SEPD DAUS DINCAP DIASF DIASM DIAST DIASO DIASP DIASR DIASS DIASC DDESC DIASX DVAC", "", "")
            C.Item("DNOM").Total = 12
            C.Item("DVIG").Total = 15
            Call New CLS_BAHIA().c_SEPD_SeptimoDia(New CLS_TRABAJADORc With {.Clave = "1001"}, New CLS_PERIODO, C)
            Assert.Equal(2.0, C.Item("SEPD").Total)
        Finally
            gPARAMS02.PagoVigencia = Antes
        End Try
    End Sub

    ''' <summary>
    ''' BELRETRO: paid-leave days, left out of the days in force that the salary pays, are paid by 02I at the
    ''' daily wage, whether captured as days or taken from DIASC.
    ''' </summary>
    <Fact>
    Public Sub BelretroPaysPaidLeaveDaysCapturedOrNot()
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400}
        For Each capturado As Boolean In {True, False}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC", "02I", "")
            C.Item("02I").Capturado = capturado
            C.Item("02I").Cap1 = If(capturado, 2, 0)
            C.Item("DIASC").Total = If(capturado, 0, 2)

            Call New CLS_BELRETRO().p_02I_PermisoCSueldo(T, New CLS_PERIODO, C, Nothing, Nothing, Nothing)

            Assert.Equal(800.0, C.Item("02I").Total)
            Assert.Equal(800.0, C.Item("02I").Gravado)
        Next
    End Sub

    ''' <summary>
    ''' BRIDANIA: overtime pays only the weeks that are not truncated, and half of the double hours, up to five
    ''' units a week, is exempt in EX10, concept 10 and EXEN.
    ''' </summary>
    <Fact>
    Public Sub BridaniaOvertimePaysWholeWeeksWithHalfExempt()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 EXEN", "10 11 17 18", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 6})

        Call New CLS_BRIDANIA().p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)

        ' Week 2 alone: 6 hours at 400 / 8 x 2 = 600, of which 300 is exempt (under 5 x 100).
        Assert.Equal(600.0, C.Item("10").Total)
        Assert.Equal(300.0, C.Item("EX10").Total)
        Assert.Equal(300.0, C.Item("10").Exento)
        Assert.Equal(300.0, C.Item("EXEN").Total)
    End Sub

    ''' <summary>
    ''' BRIDANIA: the year-end bonus is exempt up to 30 days of UMA, kept in its Exento and in EX30, and the rest is
    ''' taxable.
    ''' </summary>
    <Fact>
    Public Sub BridaniaBonusSplitsExemptAndTaxable()
        gPARAMS02.UMA_Diario = 100
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30", "30", "")
        C.Item("30").Cap1 = 15
        C.Item("30").Exento_UMA = True

        Call New CLS_BRIDANIA().p_30_AGUINALDO_(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO, C, Conceptos("EX30", "", ""))

        ' 15 days at 400 = 6000; 30 x 100 = 3000 exempt.
        Assert.Equal(6000.0, C.Item("30").Total)
        Assert.Equal(3000.0, C.Item("30").Exento)
        Assert.Equal(3000.0, C.Item("30").Gravado)
        Assert.Equal(3000.0, C.Item("EX30").Total)
    End Sub

    ''' <summary>
    ''' BRIDANIA settlements: a dismissal with three fixed months of indemnity pays 90 days, and the F03 indemnity
    ''' pays 20 days a year of seniority.
    ''' </summary>
    <Fact>
    Public Sub BridaniaSettlementPaysThreeMonthsAndTwentyDaysAYear()
        Dim T As New CLS_TRABAJADORc With {.SueldoDiario = 400, .Antiguedad = 2}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("32 32A", "32 32A", "")
        Dim Q As New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "02", .IndemnizacionMeses = 3}
        Dim F As New CLS_BRIDANIA_fin

        F.p_32_Indemnizacion(T, New CLS_PERIODO, C, Q)
        Q.ClaveFiniquito = "F03"
        Q.AntiguedadDias = 20
        F.p_32A_INDEMNIZACION_20_DIAS_AÑO_(T, New CLS_PERIODO, C, Q)

        Assert.Equal(90.0, C.Item("32").Cap1)
        Assert.Equal(36000.0, C.Item("32").Total)
        ' The type's 20 days a year, for 2 years.
        Assert.Equal(40.0, C.Item("32A").Cap1)
        Assert.Equal(16000.0, C.Item("32A").Total)
    End Sub

    ''' <summary>
    ''' BRISATIX: the seventh day counts a sixth of the payroll days, and paid leave (DIASC) is paid with its
    ''' seventh-day share, taxed by the same amount.
    ''' </summary>
    <Fact>
    Public Sub BrisatixSeventhDayCountsAndPaidLeaveIsTaxed()
        gPARAMS02.PagoVigencia = "NO"
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("SEPD DNOM DVIG DAUS DIASF DIASJ DIASM DIAST DIASO DIASP DIASR DIASS DIASC DIASX DINCAP 02I", "02I", "")
        C.Item("DNOM").Total = 6
        C.Item("DIASC").Total = 1

        Call New CLS_BRISATIX().c_SEPD_SeptimoDia(New CLS_TRABAJADORc With {.SueldoDiario = 300}, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C)

        Assert.Equal(1.0, C.Item("SEPD").Total)
        ' 1 day x 1.16 x 300.
        Assert.Equal(348.0, C.Item("02I").Total, 2)
        Assert.Equal(348.0, C.Item("02I").Gravado, 2)
    End Sub

    ''' <summary>
    ''' TORLERA's settlement (CLS_TORLERA_fin): the indemnity of 20 days a year pays 20 days for each year of an
    ''' F03 settlement (5 years at 400 a day), the indemnity of an F01 settlement with its months set pays those months
    ''' of 30 days, and an aguinaldo equal to the year's exempt cap (30 minimum wages of 100) is wholly exempt.
    ''' </summary>
    <Fact>
    Public Sub TorleraSettlementPaysTheIndemnityAndExemptsTheAguinaldoUpToTheCap()
        gPARAMS02.SalarioMinimoDf = 100
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .Antiguedad = 5}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 32 32A PGR3", "30 32 32A", "")
        C.Item("30").Capturado = True
        C.Item("30").Cap1 = 3000
        Dim F As New CLS_TORLERA_fin

        F.p_32A_INDEMNIZACION_20_DIAS_AÑO_(T, New CLS_PERIODO, C, New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F03", .AntiguedadDias = 20})
        F.p_32_Indemnizacion(T, New CLS_PERIODO, C, New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .IndemnizacionMeses = 3})
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, C, Conceptos("EX30", "", ""), New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01"})

        Assert.Equal(100.0, C.Item("32A").Cap1)
        Assert.Equal(40000.0, C.Item("32A").Total)
        Assert.Equal(90.0, C.Item("32").Cap1)
        Assert.Equal(36000.0, C.Item("32").Total)
        Assert.Equal(3000.0, C.Item("30").Exento)
        Assert.Equal(3000.0, C.Item("EX30").Total)
        Assert.Equal(0.0, C.Item("30").Gravado)
    End Sub

    ''' <summary>
    ''' The branch's minimum wage (zone A, 100 a day) and no incapacity table for the formulas that read them; the
    ''' tables are put back after.
    ''' </summary>
    Private Shared Sub ConTablas(ByVal Prueba As Action)
        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Sucursales As Reflection.FieldInfo = Tablas.GetField("dbTRAHISSUjoindbSUCURSALjoindbREGIPATR")
        Dim Minimos As Reflection.FieldInfo = Tablas.GetField("dbMINIMOS")
        Dim Incapacidades As Reflection.FieldInfo = Tablas.GetField("gdtINCAPACIDADES")
        Dim Antes As Object() = {Sucursales.GetValue(Nothing), Minimos.GetValue(Nothing), Incapacidades.GetValue(Nothing)}
        Dim S As New DataTable
        S.Columns.Add("CLAVE_SUCURSAL")
        S.Columns.Add("minimo")
        S.Rows.Add("1", "A")
        Dim M As New DataTable
        M.Columns.Add("minimo_a", GetType(Double))
        M.Rows.Add(100.0)
        Try
            Sucursales.SetValue(Nothing, S)
            Minimos.SetValue(Nothing, M)
            Incapacidades.SetValue(Nothing, Nothing)
            Prueba()
        Finally
            Sucursales.SetValue(Nothing, Antes(0))
            Minimos.SetValue(Nothing, Antes(1))
            Incapacidades.SetValue(Nothing, Antes(2))
        End Try
    End Sub

    ''' <summary>
    ''' LORVINOR: a settlement run in a later year than the leave pays the aguinaldo of the leave year, from
    ''' the hire date (20 October) to the leave date (31 December), both counted once; an indemnity given in months
    ''' pays 30 days a month; and the payroll's grocery vouchers keep their exempt part on concept 45.
    ''' </summary>
    <Fact>
    Public Sub LorvinorPaysTheLeaveYearsAguinaldoTheIndemnityMonthsAndSplitsTheVouchers()
        ConTablas(
            Sub()
                Dim T As New CLS_TRABAJADORc With {.Clave = "7777", .SueldoDiario = 400, .PrestacionAguinaldo = 15, .ClaveSucursal = "1"}
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 PGR2 32 DVIG DVAC DIASC DAUS 45 49 EX49 EXEN PGR1", "30 32 45 49", "")
                Dim Baja As New Date(Date.Today.Year - 1, 12, 31)
                Dim F As New CLS_LORVINOR_fin
                F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, C, Conceptos("EX30", "", ""),
                                           New FINIQUITOS.CLS_FINIQUITO With {.FechaIngreso = New Date(Baja.Year, 10, 20), .FechaBaja = Baja})
                F.p_32_Indemnizacion(T, New CLS_PERIODO, C, New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .IndemnizacionMeses = 3})
                C.Item("DVIG").Total = 15
                C.Item("45").Capturado = True
                C.Item("45").Cap1 = 500
                Call New CLS_LORVINOR().p_45_ValesDespensa(T, New CLS_PERIODO, C, Nothing, Nothing, Nothing)

                ' 73 days of 15 / 365 = 3 days at 400.
                Assert.Equal(3.0, C.Item("30").Cap1, 6)
                Assert.Equal(1200.0, C.Item("30").Total, 6)
                Assert.Equal(90.0, C.Item("32").Cap1)
                Assert.Equal(36000.0, C.Item("32").Total)
                ' 500 of vouchers, under 15 days of the minimum wage, all exempt.
                Assert.Equal(500.0, C.Item("45").Exento)
                Assert.Equal(0.0, C.Item("45").Gravado)
            End Sub)
    End Sub

    ''' <summary>
    ''' MELRIVAN: overtime of one week, even in two rows, is exempt under one week's ceiling (5 UMA of 50);
    ''' the seventh day captured as days is paid at the daily wage; the savings fund loan takes its own capture.
    ''' </summary>
    <Fact>
    Public Sub MelrivanExemptsOneWeeksOvertimeOnceAndPaysCapturedDays()
        gPARAMS02.UMA_Diario = 50
        gPARAMS02.SalarioMinimoDf = 50
        Dim T As New CLS_TRABAJADORc With {.Clave = "7777", .SueldoDiario = 400}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 BIMS PGR1 EXEN 02 DVIG 62 63", "10 11 17 18 02", "62 63")
        C.Item("10").Exento_UMA = True
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3})
        C.Item("02").Capturado = True
        C.Item("02").Cap1 = 1
        C.Item("62").Cap1 = 300
        Dim F As New CLS_MELRIVAN

        F.p_10_HORAS_EXTRAS_(T, New CLS_PERIODO, C, H)
        F.p_02_SeptimoDia(T, New CLS_PERIODO, C, Nothing, Nothing, Nothing)
        F.d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(T, New CLS_PERIODO, C, Nothing)

        ' 6 hours at 400 / 8 x 2 = 600; half would be 300, the ceiling is 250.
        Assert.Equal(600.0, C.Item("10").Total)
        Assert.Equal(250.0, C.Item("EX10").Total)
        Assert.Equal(250.0, C.Item("10").Exento)
        Assert.Equal(400.0, C.Item("02").Total)
        Assert.Equal(300.0, C.Item("62").Total)
    End Sub

    ''' <summary>
    ''' MELVIZO: one week of overtime is exempt under one week's ceiling; the settlement's aguinaldo runs
    ''' over the leave year, and an aguinaldo equal to the exempt cap (30 UMA of 100) is wholly exempt.
    ''' </summary>
    <Fact>
    Public Sub MelvizoExemptsOneWeeksOvertimeOnceAndPaysTheLeaveYearsAguinaldo()
        gPARAMS02.UMA_Diario = 50
        gPARAMS02.SalarioMinimoDf = 50
        Dim T As New CLS_TRABAJADORc With {.Clave = "7777", .SueldoDiario = 400, .PrestacionAguinaldo = 15}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 BIMS PGR1 EXEN 30 EX30", "10 11 17 18 30", "")
        C.Item("10").Exento_UMA = True
        C.Item("30").Exento_UMA = True
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3})
        Call New CLS_MELVIZO().p_10_HORAS_EXTRAS_(T, New CLS_PERIODO, C, H)
        Assert.Equal(600.0, C.Item("10").Total)
        Assert.Equal(250.0, C.Item("EX10").Total)

        gPARAMS02.UMA_Diario = 100
        Dim Baja As New Date(Date.Today.Year - 1, 12, 31)
        Dim Q As New FINIQUITOS.CLS_FINIQUITO With {.FechaIngreso = New Date(Baja.Year, 10, 20), .FechaBaja = Baja}
        Dim F As New CLS_MELVIZO_fin
        ConTablas(Sub() F.p_30_AGUINALDO_(T, New CLS_PERIODO, C, Conceptos("EX30", "", ""), Q))
        ' 73 days of 15 / 365 = 3 days at 400.
        Assert.Equal(3.0, C.Item("30").Cap1, 6)
        Assert.Equal(1200.0, C.Item("30").Total, 6)

        C.Item("30").Capturado = True
        C.Item("30").Cap1 = 3000
        F.p_30_AGUINALDO_(T, New CLS_PERIODO, C, Conceptos("EX30", "", ""), Q)
        Assert.Equal(3000.0, C.Item("EX30").Total)
        Assert.Equal(3000.0, C.Item("30").Exento)
        Assert.Equal(0.0, C.Item("30").Gravado)
    End Sub

    ''' <summary>
    ''' NASAF and NOMINA_BASE settlements (CLS_NASAF_fin, CLS_NOMINA_BASE_fin): the 20-days-a-year indemnity of an F03
    ''' settlement pays 20 days for each year (5 years at 400 a day), an aguinaldo equal to the year's exempt cap (30 minimum
    ''' wages of 100) is wholly exempt, and the savings-box payout is the balance kept on its deduction 64; NASAF's F05
    ''' indemnity in months pays those months of 30 days at the rate in Cap3.
    ''' </summary>
    <Fact>
    Public Sub NasafAndNominaBaseSettlementsPayIndemnityAguinaldoAndSavingsBox()
        gPARAMS02.SalarioMinimoDf = 100
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .Antiguedad = 5}
        For Each F As Object In New Object() {New CLS_NASAF_fin, New CLS_NOMINA_BASE_fin}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 32 32A 49Y PGR3", "30 32 32A 49Y", "")
            C.Item("30").Capturado = True
            C.Item("30").Cap1 = 3000
            Dim S As New CLS_SALDOS_COLLECTION
            S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})

            Dim Q As New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F03", .AntiguedadDias = 20}
            If TypeOf F Is CLS_NASAF_fin Then CType(F, CLS_NASAF_fin).p_32A_INDEMNIZACION_20_DIAS_AÑO_(T, New CLS_PERIODO, C, Q) Else CType(F, CLS_NOMINA_BASE_fin).p_32A_INDEMNIZACION_20_DIAS_AÑO_(T, New CLS_PERIODO, C, Q)
            F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, C, Conceptos("EX30", "", ""), New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01"})
            F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, C, Conceptos("49Y", "", ""), S)

            Assert.Equal(100.0, C.Item("32A").Cap1)
            Assert.Equal(40000.0, C.Item("32A").Total)
            Assert.Equal(3000.0, C.Item("30").Exento)
            Assert.Equal(0.0, C.Item("30").Gravado)
            Assert.Equal(1500.0, C.Item("49Y").Total)
        Next
        Dim C5 As CLS_COLLECTION_CONCEPTOS = Conceptos("32", "32", "")
        C5.Item("32").Cap3 = 400
        Call New CLS_NASAF_fin().p_32_Indemnizacion(T, New CLS_PERIODO, C5, New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F05", .IndemnizacionMeses = 3})
        Assert.Equal(90.0, C5.Item("32").Cap1)
        Assert.Equal(36000.0, C5.Item("32").Total)
    End Sub

    ''' <summary>
    ''' NASAF and NOMINA_BASE: paid-leave days, left out of the days in force that the salary pays, are paid by 02I at
    ''' the daily wage (NASAF whether captured as days or taken from DIASC); and the company's captured fund refund 44A adds
    ''' its exempt part to the worker's in EX44, while a 44Z captured with no amount pays nothing.
    ''' </summary>
    <Fact>
    Public Sub NasafAndNominaBasePayPaidLeaveAndKeepBothFundRefundsExempt()
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400}
        For Each F As Object In New Object() {New CLS_NASAF, New CLS_NOMINA_BASE}
            For Each capturado As Boolean In If(TypeOf F Is CLS_NASAF, {True, False}, {False})
                Dim L As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC", "02I", "")
                L.Item("02I").Capturado = capturado
                L.Item("02I").Cap1 = If(capturado, 2, 0)
                L.Item("DIASC").Total = If(capturado, 0, 2)
                F.p_02I_PermisoCSueldo(T, New CLS_PERIODO, L, Nothing, Nothing, Nothing)
                Assert.Equal(800.0, L.Item("02I").Total)
            Next

            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("42 44 44A EX44 44Z 28", "44 44A 44Z 28", "")
            C.Item("44A").Capturado = True
            C.Item("44A").Cap1 = 500
            C.Item("44Z").Capturado = True
            C.Item("44Z").Total = 700
            Dim S As New CLS_SALDOS_COLLECTION
            S.Add(New CLS_SALDOS With {.ClaveConcepto = "54", .Saldo = 1000})

            F.p_44_DevolucionFondoAhorroTrabajador(T, New CLS_PERIODO, C, Nothing, S, Nothing)
            F.p_44A_DevolucionFondoAhorroEmpresa(T, New CLS_PERIODO, C, Nothing, S, Nothing)
            F.p_44Z_LIQFAEMPTRAB_(T, New CLS_PERIODO, C)

            Assert.Equal(1500.0, C.Item("EX44").Total)
            Assert.Equal(0.0, C.Item("44Z").Total)
        Next
    End Sub

    ''' <summary>
    ''' NOMINA_BASE, OBMEVAN and PELRELIA: a week of overtime marked truncated is not paid, each week judged by its
    ''' own flag, and a week given in two rows is paid once.
    ''' </summary>
    <Fact>
    Public Sub OvertimeSkipsTruncatedWeeksAndPaysAWeekInTwoRowsOnce()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        For Each Formula As Object In {New CLS_NOMINA_BASE, New CLS_OBMEVAN, New CLS_PELRELIA}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 10C 11 15 17 EX17 18 EX18 HRSEX HRSTR PGR1 EXEN", "10 10C 11 17 18", "")
            Dim H As New CLS_TIEMPoEXTRA_COLLECTION
            H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
            H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
            H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})

            Formula.p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)

            ' Week 2 alone, once for its two rows: 6 hours at 400 / 8 x 2 = 600, half of it exempt (under 5 x 100).
            Assert.Equal(6.0, C.Item("10").Cap1)
            Assert.Equal(600.0, C.Item("10").Total)
            Assert.Equal(300.0, C.Item("EX10").Total)
        Next
    End Sub

    ''' <summary>
    ''' NASAF: the aguinaldo and vacation provisions take the table row of the year of service in progress, so a
    ''' worker hired in June 2019 is in his fifth year at the end of March 2024 (6 of 15 days of the period at 365 a year).
    ''' </summary>
    <Fact>
    Public Sub NasafProvisionsTakeTheYearOfServiceInProgress()
        Dim tabla As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            tabla.Columns.Add(columna)
        Next
        tabla.Rows.Add("A", "5", 15, 12, 25)
        tabla.Rows.Add("A", "6", 30, 24, 50)
        GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS").GetField("dbTIPOSINTEGRACION").SetValue(Nothing, tabla)
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #6/1/2019#}
        Dim P As New CLS_PERIODO With {.Categoria = "SEMANAL", .FechaInicial = #3/16/2024#, .FechaFinal = #3/31/2024#}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM SEPD DPEND AGUI PVAC PROPV", "", "")
        C.Item("DNOM").Total = 15
        Dim F As New CLS_NASAF

        F.c_AGUI_PROVISION_AGUINALDO_(T, P, C)
        F.c_PVAC_PROVISION_VACACIONES_(T, P, C)
        F.c_PROPV_PROVISION_PRIMA_VACACIONES_(T, P, C)

        ' 15 days x 15 / 365 x 365; 12 days; 12 days x 25%.
        Assert.Equal(225.0, C.Item("AGUI").Total, 2)
        Assert.Equal(180.0, C.Item("PVAC").Total, 2)
        Assert.Equal(45.0, C.Item("PROPV").Total, 2)
    End Sub

    ''' <summary>
    ''' NORBEREX and PALLADIUM: a listed key counts only as a whole entry of its list, spaces after the commas
    ''' allowed, so concept 1 is not taken for the listed 01, in the 2% payroll tax and in social welfare (49).
    ''' </summary>
    <Fact>
    Public Sub NorberexAndPalladiumMatchWholeListedKeys()
        gPARAMS02.Conceptos2pSn = "10, 01,"
        gPARAMS02.ConceptosPrevisionSocial = "10, 01,"
        gPARAMS02._2PorcientoSobreNomina = 0.02
        Try
            For Each F As Object In New Object() {New CLS_NORBEREX, New CLS_PALLADIUM}
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("1 01 2%SN 49 EX49", "1 01", "")
                C.Item("1").Total = 1000
                C.Item("01").Total = 500

                If TypeOf F Is CLS_NORBEREX Then
                    F.c_DOS_POR_CIENTO_SN_(New CLS_TRABAJADORc, New CLS_PERIODO, C)
                    F.c_49_PREVISION_SOCIAL_(New CLS_TRABAJADORc, New CLS_PERIODO, C)
                    Assert.Equal(500.0, C.Item("49").Total)
                Else
                    F.c_2pSn_DOS_POR_CIENTO_SN_(New CLS_TRABAJADORc, New CLS_PERIODO, C)
                End If

                Assert.Equal(10.0, C.Item("2%SN").Total, 2)
            Next
        Finally
            ' No stored parameter resets these, so the runs in mode A must not see them.
            gPARAMS02.Conceptos2pSn = ""
            gPARAMS02.ConceptosPrevisionSocial = ""
            gPARAMS02._2PorcientoSobreNomina = 0
        End Try
    End Sub

    ''' <summary>
    ''' NORBEREX: with no yearly concepts the vacation premium is exempt up to 15 minimum wages and taxable above:
    ''' 3000 splits 1500 and 1500, and 1000 is wholly exempt, adding nothing to PGR1.
    ''' </summary>
    <Fact>
    Public Sub NorberexVacationPremiumIsExemptUpToTheCap()
        gPARAMS02.SalarioMinimoDf = 100
        For Each total As Double In {3000.0, 1000.0}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1", "21", "")
            C.Item("21").Capturado = True
            C.Item("21").Cap2 = total

            Call New CLS_NORBEREX().p_21_PRIMA_VACACIONAL_PROPORCIONAL_(New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400}, New CLS_PERIODO, C, Nothing, "")

            Assert.Equal(Math.Min(total, 1500.0), C.Item("21").Exento)
            Assert.Equal(Math.Min(total, 1500.0), C.Item("EX21").Total)
            Assert.Equal(total - C.Item("21").Exento, C.Item("21").Gravado)
            Assert.Equal(total - C.Item("21").Exento, C.Item("PGR1").Total)
        Next
    End Sub

    ''' <summary>
    ''' NORBEREX's settlement (CLS_NORBEREX_fin): overtime (10, cap 5 UMA) and Sunday and rest-day work (17, 18, cap 5
    ''' minimum wages) share one exempt cap, and once 10 has used it 17 and 18 are wholly taxable, never negative; EX17
    ''' and EX18 are cleared when 17 and 18 are not captured; at or below the base wage 17 and 18 are wholly exempt.
    ''' </summary>
    <Fact>
    Public Sub NorberexSettlementOvertimeNeverGoesBelowZeroExempt()
        gPARAMS02.SalarioMinimoDf = 100
        gPARAMS02.UMA_Diario = 200
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 11 17 18 EX10 EX17 EX18 PGR1", "10 11 17 18", "")
        For Each clave As String In {"10", "17", "18"}
            C.Item(clave).Capturado = True
        Next
        C.Item("10").Cap1 = 8
        C.Item("10").Exento_UMA = True
        C.Item("17").Cap1 = 1
        C.Item("18").Cap1 = 1
        Dim F As New CLS_NORBEREX_fin

        F.p_10_HORAS_EXTRAS_FIN(New CLS_TRABAJADORc With {.SueldoDiario = 800}, New CLS_PERIODO, C, Nothing)

        ' 10: 8 hours at 800 / 8 x 2 = 1600, 800 exempt (under 1000); 17 and 18: 1600 each, nothing left under 500.
        Assert.Equal(800.0, C.Item("EX10").Total)
        For Each clave As String In {"17", "18"}
            Assert.Equal(0.0, C.Item("EX" & clave).Total)
            Assert.Equal(0.0, C.Item(clave).Exento)
            Assert.Equal(1600.0, C.Item(clave).Gravado)
        Next
        Assert.Equal(4000.0, C.Item("PGR1").Total)

        C.Item("17").Capturado = False
        C.Item("18").Capturado = False
        C.Item("EX17").Total = 300
        C.Item("EX18").Total = 300
        F.p_10_HORAS_EXTRAS_FIN(New CLS_TRABAJADORc With {.SueldoDiario = 800}, New CLS_PERIODO, C, Nothing)
        Assert.Equal(0.0, C.Item("EX17").Total)
        Assert.Equal(0.0, C.Item("EX18").Total)

        For Each clave As String In {"17", "18"}
            C.Item(clave).Capturado = True
            C.Item(clave).Cap1 = 0
            C.Item(clave).Cap2 = 500
            C.Item(clave).Gravado = 999
        Next
        F.p_17_TiempoExtraFestivoTrabajado(New CLS_TRABAJADORc With {.SueldoDiario = 50}, New CLS_PERIODO, C, Nothing, Nothing, Nothing)
        F.p_18_DescansoTrabajado(New CLS_TRABAJADORc With {.SueldoDiario = 50}, New CLS_PERIODO, C, Nothing, Nothing, Nothing)
        For Each clave As String In {"17", "18"}
            Assert.Equal(500.0, C.Item(clave).Exento)
            Assert.Equal(0.0, C.Item(clave).Gravado)
        Next
    End Sub

    ''' <summary>
    ''' NORBEREX's settlement (CLS_NORBEREX_fin): seniority given in months pays 30 days a month and given in days
    ''' pays the days by the years; with no savings balance the worker's and company's fund payouts are this period's 42
    ''' alone, however often the settlement is worked out; a captured cash grocery amount is paid.
    ''' </summary>
    <Fact>
    Public Sub NorberexSettlementPaysSeniorityFundAndCapturedGroceries()
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .Antiguedad = 7.8}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("32A 42 44 44A EX44 45A DVIG DVAC DPEND DICG", "32A 44 44A 45A", "42")
        Dim F As New CLS_NORBEREX_fin

        F.p_32A_Indemnizacion(T, New CLS_PERIODO, C, New FINIQUITOS.CLS_FINIQUITO With {.AntiguedadMeses = 3})
        Assert.Equal(90.0, C.Item("32A").Cap1)
        Assert.Equal(36000.0, C.Item("32A").Total)
        ' 20 days at 400 by 7 whole years.
        F.p_32A_Indemnizacion(T, New CLS_PERIODO, C, New FINIQUITOS.CLS_FINIQUITO With {.AntiguedadDias = 20})
        Assert.Equal(56000.0, C.Item("32A").Total)

        C.Item("42").Total = 200
        C.Item("44").Total = 1000
        C.Item("44A").Total = 1000
        F.p_44_LiquidacionFondoAhorroTrabajador(T, New CLS_PERIODO, C, Nothing, New CLS_SALDOS_COLLECTION, Nothing)
        F.p_44A_LiquidacionFondoAhorroEmpresa(T, New CLS_PERIODO, C, Nothing, New CLS_SALDOS_COLLECTION, Nothing)
        Assert.Equal(200.0, C.Item("44").Total)
        Assert.Equal(200.0, C.Item("44A").Total)
        Assert.Equal(400.0, C.Item("EX44").Total)

        C.Item("45A").Capturado = True
        C.Item("45A").Cap1 = 500
        F.p_45A_DESPENSA_EFECTIVO(T, New CLS_PERIODO With {.FechaInicial = #1/1/2024#}, C, Nothing)
        Assert.Equal(500.0, C.Item("45A").Total)
        Assert.Equal(500.0, C.Item("45A").Gravado)
    End Sub

    ''' <summary>
    ''' NORBEREX: a week of overtime marked truncated is not paid, whichever week it is; the other week's 6 double
    ''' hours at 400 / 8 x 2 are, once for its two rows, half exempt under 5 minimum wages.
    ''' </summary>
    <Fact>
    Public Sub NorberexOvertimeSkipsTheTruncatedWeek()
        gPARAMS02.SalarioMinimoDf = 100
        For Each trunca As Integer In {1, 2}
            Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400}
            Dim kardex As New DataTable
            kardex.Columns.Add("fecha_movimiento", GetType(Date))
            kardex.Columns.Add("tipo_movimiento")
            GetType(CLS_TRABAJADOR).GetField("_kardex", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(T, kardex)
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 PGR1 EXEN", "10 11 17 18", "")
            Dim H As New CLS_TIEMPoEXTRA_COLLECTION
            H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3, .IsSemanaTrunca = trunca = 1})
            H.Add(New CLS_TIEMPoEXTRA With {.Semana = If(trunca = 1, 2, 1), .HorasExtraActuales = 3})
            H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3, .IsSemanaTrunca = trunca = 2})

            Call New CLS_NORBEREX().p_10_HorasExtras(T, New CLS_PERIODO, C, H)

            Assert.Equal(6.0, C.Item("10").Cap1)
            Assert.Equal(600.0, C.Item("10").Total)
            Assert.Equal(300.0, C.Item("EX10").Total)
        Next
    End Sub

    ''' <summary>
    ''' PALLADIUM: captured triple hours are paid as captured, not doubled; other perceptions (29) are taxable;
    ''' a worker of a type starting with C pays the life insurance of 30.
    ''' </summary>
    <Fact>
    Public Sub PalladiumPaysTripleHoursOtherPerceptionsAndLifeInsurance()
        gPARAMS02.NoPagaFondoDepto = ""
        Dim sucursales As New DataTable
        sucursales.Columns.Add("CLAVE_SUCURSAL")
        GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS").GetField("dbTRAHISSUjoindbSUCURSALjoindbREGIPATR").SetValue(Nothing, sucursales)
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .TipoTrabajador = "CB", .ClaveSucursal = "1", .ClaveDepartamento = "100"}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 15 17 EX17 18 EX18 BIMS PGR1 EXEN 29 61", "10 11 15 17 18 29", "61")
        C.Item("11").Cap1 = 2
        C.Item("29").Cap1 = 500
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 4})
        Dim F As New CLS_PALLADIUM

        F.p_10_HORAS_EXTRAS_(T, New CLS_PERIODO, C, H)
        F.p_29_OTRAS_PERCEPCIONES_(T, New CLS_PERIODO, C)
        F.d_61_SEGURO_DE_VIDA_(T, New CLS_PERIODO, C)

        ' 2 hours at 400 / 8 x 3.
        Assert.Equal(2.0, C.Item("11").Cap1)
        Assert.Equal(300.0, C.Item("11").Total)
        Assert.Equal(500.0, C.Item("29").Gravado)
        Assert.Equal(30.0, C.Item("61").Total)
    End Sub

    ''' <summary>
    ''' OBMEVAN: captures are taken from their own concept and kept: 51E takes its Cap2 whatever 56C holds, and a
    ''' captured savings fund (42) pays the same amount when the payroll is calculated again.
    ''' </summary>
    <Fact>
    Public Sub ObmevanKeepsTheCapturedAmounts()
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("51E 56C 42 EX42 PSGR DVAC DVAA SEPVA DVIG SEPD DPEND DIASC DAUS DINCAP DIASO", "42", "51E")
        C.Item("51E").Cap2 = 250
        C.Item("42").Capturado = True
        C.Item("42").Cap1 = 500
        Dim F As New CLS_OBMEVAN
        Dim T As New CLS_TRABAJADORc With {.SueldoDiario = 400}

        F.d_51E_ComplementoSubsidioEmpleo(T, New CLS_PERIODO, C, Nothing, Nothing, Nothing)
        For vez As Integer = 1 To 2
            F.p_42_FondoAhorro(T, New CLS_PERIODO, C, Conceptos("EX42", "", ""), Nothing, Nothing, "N")
        Next

        Assert.Equal(250.0, C.Item("51E").Total)
        Assert.Equal(500.0, C.Item("42").Cap1)
        Assert.Equal(500.0, C.Item("42").Total)
    End Sub

    ''' <summary>
    ''' OBMEVAN: the fixed punctuality premium of a fortnight is paid by the 15 days of the fortnight, and a vacation
    ''' premium captured as nothing exempts nothing.
    ''' </summary>
    <Fact>
    Public Sub ObmevanPaysTheFortnightPremiumAndNoExemptionOnNoPremium()
        gPARAMS02.SalarioMinimoDf = 1000
        gPARAMS02.PremioPuntualidadCc = 1500
        Dim faltas As New DataTable
        For Each columna As String In {"cve146", "fha194", "tipo"}
            faltas.Columns.Add(columna)
        Next
        GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS").GetField("gdtFALTAS").SetValue(Nothing, faltas)
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("02G 02T 40 DVAC DVAA DINCAP DPEND DNOM SEPD SEPVA DAUS 01 05 20 20F 21 EX21 EXEN", "40 21", "")
        C.Item("DNOM").Total = 15
        C.Item("21").Capturado = True
        Dim F As New CLS_OBMEVAN
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400}

        F.p_40_PremioPuntualidad(T, New CLS_PERIODO With {.Categoria = "QUINCENAL", .TipoNomina = 2}, C, Nothing, Nothing, Nothing)
        F.p_21_PRIMA_VACACIONAL_CAPTURADA_(T, New CLS_PERIODO, C, Nothing)
        gPARAMS02.PremioPuntualidadCc = 0

        ' 1500 / 15 x 15 days.
        Assert.Equal(1500.0, C.Item("40").Total, 2)
        Assert.Equal(0.0, C.Item("EX21").Total)
        Assert.Equal(0.0, C.Item("21").Gravado)
        Assert.Equal(0.0, C.Item("EXEN").Total)
    End Sub

    ''' <summary>
    ''' OBMEVAN: the aguinaldo and its provision take the seniority row of the completed years: a worker hired in
    ''' December is in his first year in the next January (15 days a year, not the second year's 30).
    ''' </summary>
    <Fact>
    Public Sub ObmevanAguinaldoTakesTheSeniorityOfCompletedYears()
        gPARAMS02.SalarioMinimoDf = 1000
        Dim factores As New DataTable
        factores.Columns.Add("CLAVE_FACTOR")
        For Each columna As String In {"antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            factores.Columns.Add(columna, GetType(Integer))
        Next
        factores.Rows.Add("SA", 1, 15, 12, 25)
        factores.Rows.Add("SA", 2, 30, 14, 25)
        GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS").GetField("dbTIPOSINTEGRACION").SetValue(Nothing, factores)
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 PROAG DNOM DPEND", "30", "")
        C.Item("DNOM").Total = 365
        Dim T As New CLS_TRABAJADORc With {.SueldoDiario = 1, .TipoTrabajador = "SA", .FechaIngreso = New Date(2023, 12, 15)}
        Dim P As New CLS_PERIODO With {.FechaInicial = New Date(2024, 1, 1), .FechaFinal = New Date(2024, 1, 15)}
        Dim F As New CLS_OBMEVAN

        F.p_30_AGUINALDONOM_(T, P, C, Nothing)
        F.c_PROAG_PROVISION_AGUINALDO_(T, P, C)

        ' 15 days / 365 x 365 days at 1 a day.
        Assert.Equal(15.0, C.Item("30").Total, 6)
        Assert.Equal(15.0, C.Item("PROAG").Total, 6)
    End Sub

    ''' <summary>
    ''' OBMEVAN's settlement (CLS_OBMEVAN_fin): the indemnity of an F03 settlement pays 20 days for each year (5
    ''' years at 400 a day), an aguinaldo equal to the year's exempt cap (30 minimum wages of 100) is wholly exempt, and
    ''' the savings box pays the balance of its deduction (64).
    ''' </summary>
    <Fact>
    Public Sub ObmevanSettlementPaysTwentyDaysAYearTheExemptAguinaldoAndTheSavingsBox()
        gPARAMS02.SalarioMinimoDf = 100
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .Antiguedad = 5}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 32A PGR3 49Y", "30 32A 49Y", "")
        C.Item("30").Capturado = True
        C.Item("30").Cap1 = 3000
        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 2500})
        Dim F As New CLS_OBMEVAN_fin

        F.p_32A_INDEMNIZACION_20_DIAS_AÑO_(T, New CLS_PERIODO, C, New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F03", .AntiguedadDias = 20})
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, C, Conceptos("EX30", "", ""), New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01"})
        F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, C, Nothing, S)

        Assert.Equal(100.0, C.Item("32A").Cap1)
        Assert.Equal(40000.0, C.Item("32A").Total)
        Assert.Equal(3000.0, C.Item("30").Exento)
        Assert.Equal(0.0, C.Item("30").Gravado)
        Assert.Equal(2500.0, C.Item("49Y").Total)
    End Sub

    ''' <summary>
    ''' PELDADOR: captured leave, suspension and incapacity days reduce pay as the calculated ones do (2 days at
    ''' 400 are -800), and the overpaid salary is written to its own concept 73, leaving transport (72) as it was.
    ''' </summary>
    <Fact>
    Public Sub PeldadorCapturedLeaveDaysReducePayAndOverpaidSalaryKeepsItsConcept()
        Dim T As New CLS_TRABAJADORc With {.SueldoDiario = 400}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("06A 06C 02B 02C 02D DIPE DIASS DINCAP DIASM DIAST 72 73", "06A 06C 02B 02C 02D", "72 73")
        For Each clave As String In {"06A", "06C", "02B", "02C", "02D", "73"}
            C.Item(clave).Capturado = True
            C.Item(clave).Cap1 = 2
        Next
        C.Item("72").Total = 50
        Dim F As New CLS_PELDADOR

        F.p_06A_PermisoSinGoce(T, New CLS_PERIODO, C)
        F.p_06C_Suspension(T, New CLS_PERIODO, C)
        F.p_07_IncapacidadGeneral(T, New CLS_PERIODO, C)
        F.p_07B_IncapacidadMaternidad(T, New CLS_PERIODO, C)
        F.p_07C_IncapacidadRiesgo(T, New CLS_PERIODO, C)
        F.d_73_SUELDOPAGADODEMAS(T, New CLS_PERIODO, C, Nothing)

        For Each clave As String In {"06A", "06C", "02B", "02C", "02D"}
            Assert.Equal(-800.0, C.Item(clave).Total)
        Next
        Assert.Equal(800.0, C.Item("73").Total)
        Assert.Equal(50.0, C.Item("72").Total)
    End Sub

    ''' <summary>
    ''' PELDADOR and PELRIRIO: two overtime rows of the same week are paid once, as one week, and a week marked
    ''' truncated is not paid.
    ''' </summary>
    <Fact>
    Public Sub PeldadorAndPelririoOvertimePaysEachWeekOnceAndSkipsTruncatedWeeks()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        For Each pelririo As Boolean In {False, True}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 10C PGR1 EXEN", "10 11 17 18 10C", "")
            C.Item("17").AplicaUma = "NO"
            C.Item("18").AplicaUma = "NO"
            Dim H As New CLS_TIEMPoEXTRA_COLLECTION
            H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
            H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
            H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
            Dim T As New CLS_TRABAJADORc With {.SueldoDiario = 400}

            If pelririo Then
                Call New CLS_PELRIRIO().p_10_HORAS_EXTRAS_(T, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)
            Else
                Call New CLS_PELDADOR().p_10_HorasExtras(T, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)
            End If

            ' Week 2 alone: 6 hours at 400 / 8 x 2 = 600, half of it exempt (under 5 x 100).
            Assert.Equal(6.0, C.Item("10").Cap1)
            Assert.Equal(600.0, C.Item("10").Total)
            Assert.Equal(300.0, C.Item("EX10").Total)
        Next
    End Sub

    ''' <summary>
    ''' PELDADOR's settlement: an indemnity given in months pays 30 days a month whatever the seniority months
    ''' hold, one given as an amount records its days at the daily wage, and an aguinaldo equal to the year's exempt cap
    ''' (30 minimum wages of 100) is wholly exempt.
    ''' </summary>
    <Fact>
    Public Sub PeldadorSettlementPaysTheIndemnityMonthsAndExemptsTheAguinaldoUpToTheCap()
        gPARAMS02.SalarioMinimoDf = 100
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 32", "30 32", "")
        C.Item("30").Capturado = True
        C.Item("30").Cap1 = 3000
        Dim F As New CLS_PELDADOR

        F.p_32_Indemnizacion(T, New CLS_PERIODO, C, New FINIQUITOS.CLS_FINIQUITO With {.IndemnizacionMeses = 3, .AntiguedadMeses = 0})
        Assert.Equal(90.0, C.Item("32").Cap1)
        Assert.Equal(36000.0, C.Item("32").Total)
        F.p_32_Indemnizacion(T, New CLS_PERIODO, C, New FINIQUITOS.CLS_FINIQUITO With {.AntiguedadMonto = 12000})
        Assert.Equal(30.0, C.Item("32").Cap1)
        Assert.Equal(12000.0, C.Item("32").Total)
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, C, Conceptos("EX30", "", ""), New FINIQUITOS.CLS_FINIQUITO)

        Assert.Equal(3000.0, C.Item("30").Exento)
        Assert.Equal(3000.0, C.Item("EX30").Total)
        Assert.Equal(0.0, C.Item("30").Gravado)
    End Sub

    ''' <summary>
    ''' PELDADOR and PELRIRIO: a concept counts in the 2% payroll tax, the IETU base and social welfare only when
    ''' its whole key is in the parameter's list: with "11" listed, concept 1 is left out.
    ''' </summary>
    <Fact>
    Public Sub PeldadorAndPelririoMatchWholeKeysInConceptLists()
        gPARAMS02.Conceptos2pSn = "11,"
        gPARAMS02.ConceptosIETU = "11"
        gPARAMS02.ConceptosPrevisionSocial = "11,"
        gPARAMS02._2PorcientoSobreNomina = 0.02
        For Each pelririo As Boolean In {False, True}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("1 11 2%SN B2%N BIETU 49 EX49", "1 11", "")
            C.Item("1").Total = 1000
            C.Item("11").Total = 500

            If pelririo Then
                Dim F As New CLS_PELRIRIO
                F.c_DOS_POR_CIENTO_SN_(Nothing, Nothing, C)
                F.c_49_PREVISION_SOCIAL_(Nothing, Nothing, C)
                Assert.Equal(500.0, C.Item("BIETU").Total)
                Assert.Equal(500.0, C.Item("49").Total)
            Else
                Call New CLS_PELDADOR().c_DOS_POR_CIENTO_SN_(Nothing, Nothing, C)
            End If

            ' 2% of concept 11 alone.
            Assert.Equal(10.0, C.Item("2%SN").Total, 2)
        Next
    End Sub

    ''' <summary>
    ''' PELDADOR and PELRIRIO: the vacation provision looks up the completed years of service plus one, so a
    ''' worker hired in December is still in year 1 the next January: 12 days a year, not 14, by 15 days at 400.
    ''' </summary>
    <Fact>
    Public Sub PeldadorAndPelririoProvisionsLookUpCompletedYears()
        Dim tipos As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_vacaciones", "porcentaje_prima"}
            tipos.Columns.Add(columna)
        Next
        tipos.Rows.Add("S", "1", "12", "25")
        tipos.Rows.Add("S", "2", "14", "25")
        Dim campo = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS").GetField("dbTIPOSINTEGRACION")
        Dim antes As Object = campo.GetValue(Nothing)
        campo.SetValue(Nothing, tipos)
        Try
            Dim T As New CLS_TRABAJADORc With {.SueldoDiario = 400, .TipoTrabajador = "S", .FechaIngreso = New Date(2023, 12, 15)}
            Dim P As New CLS_PERIODO With {.FechaInicial = New Date(2024, 1, 1), .FechaFinal = New Date(2024, 1, 15), .Categoria = "QUINCENAL"}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("PVAC DVIG DICG DVAC DPEND DINCAP DIASM DIAST DAUS DNOM SEPD", "", "")
            C.Item("DVIG").Total = 15
            C.Item("DNOM").Total = 15

            Call New CLS_PELDADOR().c_PVAC_ProvisionVacaciones(T, P, C)
            Assert.Equal(197.26, C.Item("PVAC").Total, 2)
            C.Item("PVAC").Total = 0
            Call New CLS_PELRIRIO().c_PVAC_PROVISION_VACACIONES_(T, P, C)
            Assert.Equal(197.26, C.Item("PVAC").Total, 2)
        Finally
            campo.SetValue(Nothing, antes)
        End Try
    End Sub

    ''' <summary>PELDADOR without its production premium (24), which reads the period after the current one, which the sample data lacks.</summary>
    Private Class PeldadorSinPremioProduccion
        Inherits CLS_PELDADOR
        Public Overrides Function p_24_PremioProduccion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' PELDADOR: worker 1001 in category C has his net target (SUNE) met by the adjustment 50; run again with
    ''' the 50 read back as the engine keeps it (the amount in Cap1, the target in Cap3), he is paid the same 50
    ''' and meets the same target, not a 50 of nothing.
    ''' </summary>
    <Fact>
    Public Sub PeldadorPaysTheSolvedNetAdjustmentAgainWhenRunAgain()
        Dim P As CLS_PERIODO = CLS_PERIODO.GetPeriodoByClave("202402")
        g_PERIODO_ACTUAL = P.Clave
        LORVAVEX.PROCNASA.GLOBAL.gUSUARIO = LORVAVEX.PROCNASA.Classes.CLS_USUARIO.GetUsuaurioByLogin_("user")
        gPARAMS02.LoadParametrosByTrabajador("1001", "01")
        SetVariablesDeEntorno(P)
        Using L As New Label
            GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS").GetMethod("SetTablasCalculoGeneral").Invoke(Nothing, New Object() {"", "", "", L, "user", "01", "NO", P})
        End Using
        gPARAMS02.Modo_Operacion = "A"
        Dim T As CLS_TRABAJADORc = CLS_TRABAJADORc.GetTrabajadorToCalculo("1001", "01", P)
        T.CategoriaFactor = "C"
        T.SueldoMensual = 600
        Dim Ajustes As New List(Of Double)
        Dim C As CLS_COLLECTION_CONCEPTOS = CLS_CONCEPTO.GetCatalogoConceptosToCalculo2("1001")
        For corrida As Integer = 1 To 2
            Call New PeldadorSinPremioProduccion().ProcesarCalculoNomina(T, P, C, New CLS_SALDOS_COLLECTION, New CLS_TIEMPoEXTRA_COLLECTION, CLS_CONCEPTO.GetCatalogoConceptosToCalculo2("1001"))
            ' His 600 by his 16 net days, on his card.
            Assert.Equal(9600.0, C.Item("TARJ").Total, 2)
            Ajustes.Add(C.Item("50").Total)
            Dim Leido As CLS_CONCEPTO = C.Item("50")
            C = CLS_CONCEPTO.GetCatalogoConceptosToCalculo2("1001")
            C.Item("50").Cap1 = Leido.Cap1
            C.Item("50").Cap3 = Leido.Cap3
            C.Item("50").Capturado = Leido.Capturado
        Next
        Assert.Equal(Ajustes(0), Ajustes(1), 2)
    End Sub

    ''' <summary>
    ''' PELRELIA: the concept lists of social welfare, the 2% payroll tax and IETU take a key only as a whole
    ''' entry (key 1 is not in "21,"), and the social welfare exemption stops at the minimum wage times the days.
    ''' </summary>
    <Fact>
    Public Sub PelreliaConceptListsMatchWholeKeysAndSocialWelfareIsCapped()
        gPARAMS02.SalarioMinimoDf = 100
        gPARAMS02.ConceptosPrevisionSocial = "21, 27,"
        gPARAMS02.Conceptos2pSn = "21,"
        gPARAMS02.ConceptosIETU = "21"
        gPARAMS02._2PorcientoSobreNomina = 0.02
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("1 21 27 49 EX49 DNOM DPEND 2%SN B2%N BIETU", "1 21 27", "")
        C.Item("1").Total = 100
        C.Item("21").Total = 1000
        C.Item("27").Total = 800
        C.Item("DNOM").Total = 15
        Dim F As New CLS_PELRELIA

        F.c_49_PREVISION_SOCIAL_(New CLS_TRABAJADORc, New CLS_PERIODO, C)
        F.c_DOS_POR_CIENTO_SN_(New CLS_TRABAJADORc, New CLS_PERIODO, C)

        ' 49 sums 21 and 27; 15 days at 100 cap its exemption at 1500.
        Assert.Equal(1800.0, C.Item("49").Total)
        Assert.Equal(1500.0, C.Item("EX49").Total)
        Assert.Equal(1000.0, C.Item("B2%N").Total)
        Assert.Equal(20.0, C.Item("2%SN").Total)
        Assert.Equal(1000.0, C.Item("BIETU").Total)
    End Sub

    ''' <summary>
    ''' PELRELIA: an exemption is never negative nor more than is paid. A vacation premium under the cap of 15
    ''' minimum wages is wholly exempt and takes nothing off the taxed income, no premium exempts nothing, and fixed
    ''' overtime gets no exemption once the other overtime has used the week's cap.
    ''' </summary>
    <Fact>
    Public Sub PelreliaExemptionsAreNeverNegativeNorMoreThanPaid()
        gPARAMS02.SalarioMinimoDf = 100
        gPARAMS02.UMA_Diario = 100
        Dim F As New CLS_PELRELIA
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 700}
        For Each capturada As Boolean In {False, True}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN 20 20A", "21 20 20A", "")
            C.Item("21").Capturado = True
            C.Item("21").Cap2 = If(capturada, 0, 500)
            C.Item("21").Cap3 = If(capturada, 500, 0)
            If capturada Then
                F.p_21_PRIMA_VACACIONAL_CAPTURADA_(T, New CLS_PERIODO, C, Nothing)
            Else
                F.p_21_PRIMA_VACACIONAL_(T, New CLS_PERIODO, C, Nothing)
            End If
            Assert.Equal(500.0, C.Item("EX21").Total)
            Assert.Equal(0.0, C.Item("21").Gravado)
            Assert.Equal(0.0, C.Item("PGR1").Total)
        Next

        gPARAMS02.TipoPrimaVacacional = "C"
        Dim Z As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
        F.p_21_PRIMA_VACACIONAL_(T, New CLS_PERIODO, Z, Nothing)
        Assert.Equal(0.0, Z.Item("EX21").Total)
        Assert.Equal(0.0, Z.Item("EXEN").Total)
        Assert.Equal(0.0, Z.Item("21").Gravado)

        ' 7 captured fixed hours at 700 / 7 x 2 = 1400; double hours already hold 600 of the cap of 500.
        Dim X As CLS_COLLECTION_CONCEPTOS = Conceptos("10 17 18 10C EX10 EXEN", "10 17 18 10C", "")
        X.Item("10").Exento = 600
        X.Item("10C").Capturado = True
        X.Item("10C").Cap1 = 7
        F.p_10C_HORAS_EXTRAS_FIJAS_(T, New CLS_PERIODO, X, Nothing)
        Assert.Equal(0.0, X.Item("10C").Exento)
        Assert.Equal(1400.0, X.Item("10C").Gravado)
        Assert.Equal(0.0, X.Item("EXEN").Total)
    End Sub

    ''' <summary>
    ''' PELRELIA: with PagoVigencia NO the seventh day is a sixth of the payroll days, not of the days in force.
    ''' </summary>
    <Fact>
    Public Sub PelreliaSeventhDayFollowsThePayrollDaysWithoutPayByValidity()
        gPARAMS02.PagoVigencia = "NO"
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("SEPD DNOM DVIG DAUS DIASF DINCAP DIASM DIAST DIASO DIASP DIASR DIASS", "", "")
        C.Item("DNOM").Total = 12
        C.Item("DVIG").Total = 6

        Call New CLS_PELRELIA().c_SEPD_SeptimoDia(New CLS_TRABAJADORc With {.Clave = "1001"}, New CLS_PERIODO, C)

        Assert.Equal(2.0, C.Item("SEPD").Total)
    End Sub

    ''' <summary>
    ''' PELRELIA_033: overtime pays only the weeks that are not truncated, and a holiday's exempt part is taken
    ''' only up to what the week's budget (5 minimum wages of 100) still holds after the double hours.
    ''' </summary>
    <Fact>
    Public Sub PelreliaOvertimeSkipsTruncatedWeeksAndKeepsTheHolidayInTheBudget()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 10C PGR1 EXEN", "10 11 17 18 10C", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 4, .FestivoActual = 2})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 4})

        Call New CLS_PELRELIA_033().p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)

        ' Week 2 alone, once for its two rows: 8 hours at 400 / 8 x 2 = 800, half (400) exempt, leaving 100 of the 500 for the 1600 holiday.
        Assert.Equal(8.0, C.Item("10").Cap1)
        Assert.Equal(800.0, C.Item("10").Total)
        Assert.Equal(400.0, C.Item("10").Exento)
        Assert.Equal(100.0, C.Item("17").Exento)
        Assert.Equal(1500.0, C.Item("17").Gravado)
        Assert.Equal(500.0, C.Item("EXEN").Total)
    End Sub

    ''' <summary>
    ''' PELRELIA_033's settlement (CLS_PELRELIA_033_fin): an indemnity given in months pays 30 days a month at the
    ''' wage (F01) or at the rate in Cap3 (F05), the F03 indemnity pays 20 days a year, and the bonus of a leave in an
    ''' earlier year counts from 1 January of the leave's year.
    ''' </summary>
    <Fact>
    Public Sub PelreliaSettlementPaysIndemnityMonthsTwentyDaysAYearAndTheLeaveYearsBonus()
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_PELRELIA_033_fin
        For Each clave As String In {"F01", "F05"}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("32", "32", "")
            C.Item("32").Cap3 = 400
            F.p_32_Indemnizacion(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO, C, New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = clave, .IndemnizacionMeses = 3})
            Assert.Equal(90.0, C.Item("32").Cap1)
            Assert.Equal(36000.0, C.Item("32").Total)
        Next

        Dim T As New CLS_TRABAJADORc With {.Clave = "9064", .SueldoDiario = 365, .Antiguedad = 2, .PrestacionAguinaldo = 15}
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 32A", "30 32A", "")
        F.p_32A_INDEMNIZACION_20_DIAS_AÑO_(T, New CLS_PERIODO, A, New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F03", .AntiguedadDias = 20})
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, A, Conceptos("EX30", "", ""),
                                   New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = #1/1/2020#, .FechaBaja = #12/31/2023#})

        ' The type's 20 days a year for 2 years; the whole of 2023 gives the 15 bonus days, 3000 of them exempt.
        Assert.Equal(40.0, A.Item("32A").Cap1)
        Assert.Equal(14600.0, A.Item("32A").Total)
        Assert.Equal(15.0, A.Item("30").Cap1, 6)
        Assert.Equal(5475.0, A.Item("30").Total, 6)
        Assert.Equal(3000.0, A.Item("30").Exento)
    End Sub

    ''' <summary>
    ''' PELRELIA_033: the weekly bonus of payroll type 6 takes its days factor by completed years (a December hire
    ''' is in his first year in January), and a captured bonus is exempt only up to what the year's 30 minimum wages
    ''' still leave.
    ''' </summary>
    <Fact>
    Public Sub PelreliaWeeklyBonusUsesCompletedYearsAndTheYearsRemainingExemption()
        gPARAMS02.SalarioMinimoDf = 100
        gPARAMS02.PagoConfianza = False
        Dim factores As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo"}
            factores.Columns.Add(columna)
        Next
        factores.Rows.Add("T", "1", "15")
        factores.Rows.Add("T", "2", "20")
        GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS").GetField("dbTIPOSINTEGRACION").SetValue(Nothing, factores)
        Dim T As New CLS_TRABAJADORc With {.SueldoDiario = 365, .TipoTrabajador = "T", .FechaIngreso = #12/20/2023#}
        Dim P As New CLS_PERIODO With {.Categoria = "SEMANAL", .FechaInicial = #1/1/2024#, .FechaFinal = #1/7/2024#}
        Dim anuales As CLS_COLLECTION_CONCEPTOS = Conceptos("EX30", "", "")
        anuales.Item("EX30").AcumuladoAnual = 1000

        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 DNOM DPEND", "30", "")
        C.Item("DNOM").Total = 7
        Call New CLS_PELRELIA_033().p_30_AGUINALDONOM_(T, P, C, anuales)
        ' 15 / 365 x 7 days x 365.
        Assert.Equal(105.0, C.Item("30").Total, 6)

        C = Conceptos("30 EX30 DNOM DPEND", "30", "")
        C.Item("30").Capturado = True
        C.Item("30").Cap1 = 3000
        Call New CLS_PELRELIA_033().p_30_AGUINALDONOM_(T, P, C, anuales)
        Assert.Equal(2000.0, C.Item("30").Exento)
        Assert.Equal(1000.0, C.Item("30").Gravado)
        Assert.Equal(2000.0, C.Item("EX30").Total)
    End Sub

    ''' <summary>
    ''' PELRELIA_033: fixed overtime is exempt only up to what concepts 10, 17 and 18 leave of the 5 minimum wages,
    ''' and an anniversary vacation premium under its cap (15 minimum wages) is exempt as it is, with nothing taxable.
    ''' </summary>
    <Fact>
    Public Sub PelreliaFixedOvertimeAndVacationPremiumStayWithinTheirExemptCaps()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        gPARAMS02.Frecuencia_PrimaVac = "PA"
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 17 18 10C EX10 EXEN", "10 17 18 10C", "")
        C.Item("10").Exento = 400
        C.Item("10C").Capturado = True
        C.Item("10C").Cap1 = 3

        Call New CLS_PELRELIA_033().p_10C_HORAS_EXTRAS_FIJAS_(New CLS_TRABAJADORc With {.SueldoDiario = 700}, New CLS_PERIODO, C, Nothing)

        ' 3 hours at 700 / 7 x 2 = 600; half would be 300, but 400 of the 500 is already exempt.
        Assert.Equal(600.0, C.Item("10C").Total)
        Assert.Equal(100.0, C.Item("10C").Exento)
        Assert.Equal(500.0, C.Item("10C").Gravado)

        Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
        Dim T As New CLS_TRABAJADORc With {.ClaveCompania = "001", .CategoriaFactor = "S", .FechaIngreso = #3/3/2020#, .SueldoDiario = 400, .f_vaca = 12, .f_pvaca = 25}
        Dim P As New CLS_PERIODO With {.FechaInicial = #3/1/2024#, .FechaFinal = #3/15/2024#, .Ejercicio = 2024, .IsBisiesto = True}

        Call New CLS_PELRELIA_033().p_21_PRIMA_VACACIONAL_ANIVERSARIO_(T, P, V, Nothing)

        ' 12 x 400 x 25% = 1200, under 15 x 100.
        Assert.Equal(1200.0, V.Item("21").Total)
        Assert.Equal(1200.0, V.Item("21").Exento)
        Assert.Equal(0.0, V.Item("21").Gravado)
        Assert.Equal(1200.0, V.Item("EX21").Total)
    End Sub

    ''' <summary>
    ''' PELRELIA_033: the payroll-tax, IETU and social-welfare lists name whole keys, so concept 10 does not count
    ''' where only 110 is listed.
    ''' </summary>
    <Fact>
    Public Sub PelreliaListedConceptsMatchTheWholeKey()
        gPARAMS02.Conceptos2pSn = "110,"
        gPARAMS02.ConceptosIETU = "110"
        gPARAMS02.ConceptosPrevisionSocial = "110,"
        gPARAMS02._2PorcientoSobreNomina = 0.02
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 110 2%SN B2%N BIETU 49 EX49 DNOM DPEND", "10 110", "")
        C.Item("10").Total = 500
        C.Item("110").Total = 1000

        Dim F As New CLS_PELRELIA_033
        F.c_DOS_POR_CIENTO_SN_(New CLS_TRABAJADORc, New CLS_PERIODO, C)
        F.c_49_PREVISION_SOCIAL_(New CLS_TRABAJADORc, New CLS_PERIODO, C)

        Assert.Equal(1000.0, C.Item("B2%N").Total)
        Assert.Equal(20.0, C.Item("2%SN").Total)
        Assert.Equal(1000.0, C.Item("BIETU").Total)
        Assert.Equal(1000.0, C.Item("49").Total)
    End Sub

    ''' <summary>
    ''' NORBEREX, PALLADIUM, PELBENEX, PELRELIA and PELRIRIO: a settlement's proportional aguinaldo runs from 1 January of
    ''' the leave year, whatever today's year, and counts the leave day once.
    ''' </summary>
    <Fact>
    Public Sub SettlementAguinaldoRunsOverTheLeaveYear()
        ConTablas(
            Sub()
                Dim Baja As New Date(Date.Today.Year - 1, 12, 31)
                Dim T As New CLS_TRABAJADORc With {.Clave = "7777", .SueldoDiario = 400, .PrestacionAguinaldo = 15, .ClaveSucursal = "1",
                                                   .FechaIngreso = New Date(Baja.Year, 10, 20), .FechaBaja = Baja}
                Dim F As New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = T.FechaIngreso, .FechaBaja = Baja}
                For Each Calcula As Action(Of CLS_COLLECTION_CONCEPTOS) In {
                        Sub(C) Call New CLS_NORBEREX().p_30_AguinaldoProporcion(T, New CLS_PERIODO, C, Conceptos("EX30", "", ""), F),
                        Sub(C) Call New CLS_PALLADIUM_fin().p_30_AGUINALDO_(T, New CLS_PERIODO, C),
                        Sub(C) Call New CLS_PELBENEX_fin().p_30_AguinaldoProporcion(T, New CLS_PERIODO, C, Conceptos("EX30", "", ""), F),
                        Sub(C) Call New CLS_PELRELIA_fin().p_30_AguinaldoProporcion(T, New CLS_PERIODO, C, Conceptos("EX30", "", ""), F),
                        Sub(C) Call New CLS_PELRIRIO_fin().p_30_AguinaldoProporcion(T, New CLS_PERIODO, C, Conceptos("EX30", "", ""), F)}
                    Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 PGR1 PGR2 EXEN", "30", "")
                    Calcula(C)

                    ' 73 days of 15 / 365 = 3 days at 400.
                    Assert.Equal(1200.0, C.Item("30").Total, 6)
                Next
            End Sub)
    End Sub

    ''' <summary>
    ''' PELBENEX's settlement (CLS_PELBENEX_fin): an indemnity given in months pays 30 days a month, at the daily wage
    ''' or, for F05, at the rate in Cap3; the savings box pays the balance of its deduction 64; a premium captured as a
    ''' percentage alone applies it to the vacation days accrued in 20A; uncaptured vouchers are the wage by the net days
    ''' by the voucher factor, under the month's exempt cap.
    ''' </summary>
    <Fact>
    Public Sub PelbenexSettlementPaysIndemnityMonthsSavingsBoxPremiumAndVouchers()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        ' The voucher factor has no row in the sample's parameters, so it is put back for the runs that load them.
        Dim factor As Double = gPARAMS02.ValesDespensaCp
        gPARAMS02.ValesDespensaCp = 0.1
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .TipoTrabajador = "C"}
        Dim F As New CLS_PELBENEX_fin
        For Each clave As String In {"F01", "F05"}
            Dim C32 As CLS_COLLECTION_CONCEPTOS = Conceptos("32", "32", "")
            C32.Item("32").Cap3 = 400
            F.p_32_Indemnizacion(T, New CLS_PERIODO, C32, New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = clave, .IndemnizacionMeses = 3, .AntiguedadMeses = 0})
            Assert.Equal(90.0, C32.Item("32").Cap1)
            Assert.Equal(36000.0, C32.Item("32").Total)
        Next

        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("20A 21 EX21 49Y 45 49 EX49 DVIG DFXV DPEND DIASC DINCAP DIASF DIASJ DIASM DIAST DIASP DIASR DIASS DIASX", "20A 21 49Y 45 49", "")
        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
        F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, C, Nothing, S)
        Assert.Equal(1500.0, C.Item("49Y").Total)

        C.Item("20A").Cap1 = 10
        C.Item("21").Capturado = True
        C.Item("21").Cap2 = 50
        F.p_21_PRIMA_VACACIONAL_FIN_(T, New CLS_PERIODO, C, Nothing, New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01"})
        ' 10 days at 400, at 50%.
        Assert.Equal(2000.0, C.Item("21").Total)

        C.Item("DVIG").Total = 15
        F.p_45_ValesDespensa_FIN(T, New CLS_PERIODO With {.FechaInicial = New Date(2024, 1, 1)}, C, Nothing, S, Nothing)
        ' 400 x 15 x 0.1 = 600, under 3040 / 31 x 15 = 1471, all exempt.
        gPARAMS02.ValesDespensaCp = factor
        Assert.Equal(600.0, C.Item("45").Total)
        Assert.Equal(600.0, C.Item("45").Exento)
    End Sub

    ''' <summary>
    ''' PELBENEX: overtime skips a week marked truncated, and a week with no rest day keeps its exempt budget for
    ''' fixed overtime though an earlier week paid a rest day.
    ''' </summary>
    <Fact>
    Public Sub PelbenexOvertimeSkipsTruncatedWeeksAndKeepsTheBudgetForFixedHours()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 10C PGR1 EXEN", "10 11 17 18 10C", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .DescansoActuales = 1})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtra_fijas = 4})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtra_fijas = 3})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 3, .HorasExtraActuales = 3, .IsSemanaTrunca = True})

        Call New CLS_PELBENEX().p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO, C, H)

        Assert.Equal(0.0, C.Item("10").Cap1)
        Assert.Equal(0.0, C.Item("10").Total)
        ' The rest day pays 800, half exempt; week 2's fixed hours, once for its two rows, pay 400 / 7 x 2 x 7 = 800, half exempt.
        Assert.Equal(400.0, C.Item("18").Exento)
        Assert.Equal(800.0, C.Item("10C").Total)
        Assert.Equal(400.0, C.Item("10C").Exento)
    End Sub

    ''' <summary>
    ''' PELBENEX: a vacation amount captured without days is paid, and so is a premium amount; with the year's
    ''' exempt cap spent, the whole premium is taxable in PGR1.
    ''' </summary>
    <Fact>
    Public Sub PelbenexPaysCapturedVacationAndPremiumAmounts()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim T As New CLS_TRABAJADORc With {.SueldoDiario = 400}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("20 DVAC PGR1 21 EX21 DPVA", "20 21", "")
        C.Item("20").Capturado = True
        C.Item("20").Cap2 = 1500
        C.Item("21").Capturado = True
        C.Item("21").Cap3 = 700
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("EX21", "", "")
        A.Item("EX21").AcumuladoAnual = 1500
        Dim F As New CLS_PELBENEX

        F.p_20_VACACIONES_(T, New CLS_PERIODO, C)
        F.p_21_PRIMA_VACACIONAL_(T, New CLS_PERIODO, C, A)

        Assert.Equal(1500.0, C.Item("20").Total)
        Assert.Equal(700.0, C.Item("21").Total)
        Assert.Equal(0.0, C.Item("21").Exento)
        Assert.Equal(2200.0, C.Item("PGR1").Total)
    End Sub

    ''' <summary>
    ''' PELBENEX: keys are looked up whole. A blank position key earns no productivity incentive, and a perception
    ''' with key 1 is neither social welfare nor in the 2% payroll tax when only 51 is listed.
    ''' </summary>
    <Fact>
    Public Sub PelbenexMatchesWholeKeysOnly()
        ' Both lists have no row in the sample's parameters, so they are put back for the runs that load them.
        Dim prevision As String = gPARAMS02.ConceptosPrevisionSocial, dosPorCiento As String = gPARAMS02.Conceptos2pSn
        gPARAMS02.ConceptosPrevisionSocial = "51,"
        gPARAMS02.Conceptos2pSn = "51,"
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG DVAC DPEND DIASC 06 PGR1 1 DNOM 49 EX49 45 2%SN B2%N BIETU", "06 1", "")
        C.Item("DVIG").Total = 15
        C.Item("1").Total = 100
        Dim F As New CLS_PELBENEX

        F.p_06_IncentivoProductividad(New CLS_TRABAJADORc With {.SueldoDiario = 400, .TipoFactor = "SA", .ClavePuesto = ""}, New CLS_PERIODO, C, Nothing, Nothing, Nothing)
        F.c_49_PREVISION_SOCIAL_(New CLS_TRABAJADORc, New CLS_PERIODO, C)
        F.c_DOS_POR_CIENTO_SN_(New CLS_TRABAJADORc, New CLS_PERIODO, C)
        gPARAMS02.ConceptosPrevisionSocial = prevision
        gPARAMS02.Conceptos2pSn = dosPorCiento

        Assert.Equal(0.0, C.Item("06").Total)
        Assert.Equal(0.0, C.Item("49").Total)
        Assert.Equal(0.0, C.Item("B2%N").Total)
    End Sub

    ''' <summary>
    ''' PELBENEX: a fixed-quota INFONAVIT credit starting inside the period charges twice the quota over the
    ''' bimester's days for the days from its start, once.
    ''' </summary>
    <Fact>
    Public Sub PelbenexInfonavitChargesTheStartingQuotaOnce()
        Dim P As New CLS_PERIODO With {.FechaInicial = New Date(2024, 1, 1), .FechaFinal = New Date(2024, 1, 15), .Dias = 15, .Dias_Bim = 60}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("56 DVIG DVAC DIASC DPEND SEPD DFXV DIASZ", "", "56")
        C.Item("DVIG").Total = 15

        Call New CLS_PELBENEX().d_56_CreditoInfonavit(New CLS_TRABAJADORc With {.Clave = "1001", .TipoCredito = 2, .ValorCredito = 900, .FechaIniciaCredito = New Date(2024, 1, 5)}, P, C, Nothing, Nothing, Nothing)

        ' 900 x 2 / 60 x 10 days from the 5th to the 15th.
        Assert.Equal(300.0, C.Item("56").Total, 2)
    End Sub

    ''' <summary>
    ''' PM_BAQ: overtime skips a week marked truncated, pays a week given in two rows once, and a week with no
    ''' rest day keeps its exempt budget (5 minimum wages of 100) for fixed overtime though an earlier week paid one.
    ''' </summary>
    <Fact>
    Public Sub PmBaqOvertimeSkipsTruncatedWeeksPaysAWeekOnceAndKeepsTheBudgetForFixedHours()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 10C PGR1 EXEN", "10 11 17 18 10C", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .DescansoActuales = 1})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtra_fijas = 4})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtra_fijas = 3})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 3, .HorasExtraActuales = 3, .IsSemanaTrunca = True})

        Call New CLS_PM_BAQ().p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)

        Assert.Equal(0.0, C.Item("10").Total)
        ' The rest day pays 800, half exempt; week 2's 7 fixed hours pay 400 / 7 x 2 x 7 = 800, half exempt.
        Assert.Equal(400.0, C.Item("18").Exento)
        Assert.Equal(800.0, C.Item("10C").Total)
        Assert.Equal(400.0, C.Item("10C").Exento)
    End Sub

    ''' <summary>
    ''' PM_BAQ: paid leave (02I) is paid at the daily wage whether captured as days or taken from DIASC; social
    ''' welfare 45P above its cap (15 months of UMA 100) is exempt up to the cap; and the 2% payroll tax, IETU and
    ''' social welfare lists, typed with spaces, take a key only as a whole entry (key 1 is not in "5, 11,").
    ''' </summary>
    <Fact>
    Public Sub PmBaqPaysPaidLeaveCapsSocialWelfareAndMatchesWholeKeys()
        gPARAMS02.UMA_Diario = 100
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .SueldoMensual = 100000}
        Dim F As New CLS_PM_BAQ
        For Each capturado As Boolean In {True, False}
            Dim L As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC", "02I", "")
            L.Item("02I").Capturado = capturado
            L.Item("02I").Cap1 = If(capturado, 2, 0)
            L.Item("DIASC").Total = If(capturado, 0, 2)
            F.p_02I_PermisoCSueldo(T, New CLS_PERIODO, L, Nothing, Nothing, Nothing)
            Assert.Equal(800.0, L.Item("02I").Total)
        Next

        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("01 45P 1 11 2%SN B2%N BIETU 49 EX49", "01 45P 1 11", "")
        C.Item("01").Total = 1000
        F.p_45P_Prevision_Social(T, New CLS_PERIODO, C, Nothing)
        ' 100000 / 2 - 1000 = 49000, over 100 x 30 x 15 = 45000.
        Assert.Equal(49000.0, C.Item("45P").Total)
        Assert.Equal(45000.0, C.Item("45P").Exento)

        Dim listas As String() = {gPARAMS02.Conceptos2pSn, gPARAMS02.ConceptosIETU, gPARAMS02.ConceptosPrevisionSocial}
        gPARAMS02.Conceptos2pSn = "5, 11,"
        gPARAMS02.ConceptosIETU = "5, 11,"
        gPARAMS02.ConceptosPrevisionSocial = "5, 11,"
        gPARAMS02._2PorcientoSobreNomina = 0.02
        C.Item("1").Total = 1000
        C.Item("11").Total = 500
        F.c_DOS_POR_CIENTO_SN_(T, New CLS_PERIODO, C)
        F.c_49_PREVISION_SOCIAL_(T, New CLS_PERIODO, C)
        gPARAMS02.Conceptos2pSn = listas(0)
        gPARAMS02.ConceptosIETU = listas(1)
        gPARAMS02.ConceptosPrevisionSocial = listas(2)

        Assert.Equal(500.0, C.Item("B2%N").Total)
        Assert.Equal(500.0, C.Item("BIETU").Total)
        Assert.Equal(500.0, C.Item("49").Total)
    End Sub

    ''' <summary>
    ''' PM_BAQ: the vacation and aguinaldo provisions look up the year of service in progress, so a worker hired
    ''' in December is still in year 1 the next January; and an anniversary vacation premium under its cap (15 minimum
    ''' wages of 100) is exempt as it is, with nothing taxable.
    ''' </summary>
    <Fact>
    Public Sub PmBaqProvisionsAndPremiumTakeTheYearOfServiceAndItsCap()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        gPARAMS02.Frecuencia_PrimaVac = "PA"
        Dim tipos As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_vacaciones", "porcentaje_prima", "dias_aguinaldo"}
            tipos.Columns.Add(columna)
        Next
        tipos.Rows.Add("S", "1", "12", "25", "15")
        tipos.Rows.Add("S", "2", "14", "25", "20")
        tipos.Rows.Add("S", "4", "12", "25", "15")
        Dim campo = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS").GetField("dbTIPOSINTEGRACION")
        Dim antes As Object = campo.GetValue(Nothing)
        campo.SetValue(Nothing, tipos)
        Try
            Dim F As New CLS_PM_BAQ
            Dim T As New CLS_TRABAJADORc With {.SueldoDiario = 400, .TipoTrabajador = "S", .FechaIngreso = New Date(2023, 12, 15)}
            Dim P As New CLS_PERIODO With {.FechaInicial = New Date(2024, 1, 1), .FechaFinal = New Date(2024, 1, 15), .Categoria = "QUINCENAL"}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("PVAC AGUI COSO COS3 DNOM SEPD DPEND", "", "")
            C.Item("DNOM").Total = 15
            F.c_PVAC_PROVISION_VACACIONES_(T, P, C)
            F.c_AGUI_PROVISION_AGUINALDO_(T, P, C)
            ' 12 and 15 days a year, by 15 days at 400.
            Assert.Equal(197.26, C.Item("PVAC").Total, 2)
            Assert.Equal(246.58, C.Item("AGUI").Total, 2)

            Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
            T.FechaIngreso = New Date(2020, 3, 3)
            F.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(T, New CLS_PERIODO With {.FechaInicial = New Date(2024, 3, 1), .FechaFinal = New Date(2024, 3, 15), .Ejercicio = 2024, .IsBisiesto = True}, V, Nothing)
            ' Year 4: 12 x 400 x 25% = 1200, under 15 x 100.
            Assert.Equal(1200.0, V.Item("21").Total)
            Assert.Equal(1200.0, V.Item("21").Exento)
            Assert.Equal(0.0, V.Item("21").Gravado)
        Finally
            campo.SetValue(Nothing, antes)
        End Try
    End Sub

    ''' <summary>
    ''' PELRIRIO: a weekly payroll in the month's second week projects the month's base from the month's pay over
    ''' the month's days, so a week paid at the same daily rate as the week before is taxed as that week alone.
    ''' </summary>
    <Fact>
    Public Sub PelririoProjectsTheMonthFromItsPayAndDaysSoFar()
        Dim dias As Double = gPARAMS02.DiasProyecta
        gPARAMS02.DiasProyecta = 30.4
        Dim Impuesto As New List(Of Double)
        For Each acumulado As Double In {0, 2800}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG SEPD DPEND DVAC DIASC DVAA SEPVA DAUS PGR1 IMP1 SUBS CRED 51 51A 800", "", "")
            Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG SEPD DPEND DVAC DIASC DVAA SEPVA DAUS PGR1 IMP1 CRED", "", "")
            C.Item("DVIG").Total = 7
            C.Item("PGR1").Total = 2800
            A.Item("DVIG").AcumuladoMensual = If(acumulado = 0, 0, 7)
            A.Item("PGR1").AcumuladoMensual = acumulado
            Call New CLS_PELRIRIO().d_51_ISPT_(New CLS_TRABAJADORc With {.Clave = "1001"}, New CLS_PERIODO, C, A)
            Impuesto.Add(C.Item("IMP1").Total)
        Next
        gPARAMS02.DiasProyecta = dias

        Assert.NotEqual(0.0, Impuesto(0))
        Assert.Equal(Impuesto(0), Impuesto(1), 6)
    End Sub

    ''' <summary>
    ''' PM_BAQ's and PELRIRIO's settlements: the F03 indemnity pays the type's 20 days a year for 2 years, the
    ''' savings box pays the balance of its deduction 64, and vouchers are exempt only for what the month's accumulated
    ''' vouchers leave of the cap (100 a day for 15 days); PM_BAQ's aguinaldo equal to the year's cap (30 minimum
    ''' wages) is wholly exempt and a rest day's exempt part takes no stale holiday exemption.
    ''' </summary>
    <Fact>
    Public Sub PmBaqAndPelririoSettlementsPayTwentyDaysAYearTheSavingsBoxAndTheVouchersLeftUnderTheCap()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 365, .Antiguedad = 2}
        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("45 EX30", "", "")
        A.Item("45").AcumuladoMensual = 1000
        For Each baq As Boolean In {True, False}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("32A 49Y 45 49 EX49 EXEN PGR1 DVIG DNOM SEPD DPEND 30 EX30", "32A 49Y 45 49 30", "")
            C.Item("DVIG").Total = 15
            C.Item("45").Capturado = True
            C.Item("45").Cap1 = 1000
            Dim Finiquito As New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F03", .AntiguedadDias = 20}
            If baq Then
                Dim F As New CLS_PM_BAQ_fin
                F.p_32A_INDEMNIZACION_20_DIAS_AÑO_(T, New CLS_PERIODO, C, Finiquito)
                F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, C, A, S)
                F.p_45_ValesDespensa_FIN(T, New CLS_PERIODO, C, A, S, Nothing)
                C.Item("30").Capturado = True
                C.Item("30").Cap1 = 3000
                F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, C, A, Finiquito)
                Assert.Equal(3000.0, C.Item("30").Exento)
                Assert.Equal(0.0, C.Item("30").Gravado)

                Dim H As CLS_COLLECTION_CONCEPTOS = Conceptos("10 11 EX10 17 EX17 18 EX18 PGR1", "10 11 17 18", "")
                H.Item("EX17").Total = 300
                H.Item("18").Capturado = True
                H.Item("18").Cap1 = 1
                F.p_10_HORAS_EXTRAS_FIN(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO, H, Nothing)
                ' 2 x 400 for the rest day, half of it exempt, under 5 x 100.
                Assert.Equal(400.0, H.Item("18").Exento)
            Else
                Dim F As New CLS_PELRIRIO_fin
                F.p_32A_INDEMNIZACION_20_DIAS_AÑO_(T, New CLS_PERIODO, C, Finiquito)
                F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, C, A, S)
                F.p_45_ValesDespensa_FIN(T, New CLS_PERIODO, C, A, S, Nothing)
            End If

            Assert.Equal(40.0, C.Item("32A").Cap1)
            Assert.Equal(14600.0, C.Item("32A").Total)
            Assert.Equal(1500.0, C.Item("49Y").Total)
            ' 1000 more vouchers on 1000 already paid: 500 of the 1500 is left exempt, the other 500 is taxable.
            Assert.Equal(500.0, C.Item("EX49").Total)
            Assert.Equal(500.0, C.Item("PGR1").Total)
        Next
    End Sub

    ''' <summary>
    ''' PM_NF and PM_PELRIRIO: two overtime rows of the same week are paid once, as one week, and a week marked
    ''' truncated is not paid, whichever row of the week carries the mark.
    ''' </summary>
    <Fact>
    Public Sub PmNfAndPmPelririoOvertimePaysEachWeekOnceAndSkipsTruncatedWeeks()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        For Each pelririo As Boolean In {False, True}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 10C PGR1 EXEN", "10 11 17 18 10C", "")
            Dim H As New CLS_TIEMPoEXTRA_COLLECTION
            H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3})
            H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
            H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
            H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
            Dim T As New CLS_TRABAJADORc With {.SueldoDiario = 400}

            If pelririo Then
                Call New CLS_PM_PELRIRIO().p_10_HORAS_EXTRAS_(T, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)
            Else
                Call New CLS_PM_NF().p_10_HORAS_EXTRAS_(T, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)
            End If

            ' Week 2 alone: 6 hours at 400 / 8 x 2 = 600, half of it exempt (under 5 x 100).
            Assert.Equal(600.0, C.Item("10").Total)
            Assert.Equal(300.0, C.Item("EX10").Total)
        Next
    End Sub

    ''' <summary>
    ''' PM_NF and PM_PELRIRIO: paid leave days are paid (2 days at 400 are +800) whether captured or taken from
    ''' DIASC, as the days in force leave them out; social welfare above the cap (45000 at a UMA of 100) exempts the
    ''' cap; a captured company fund refund adds its exemption to the worker's in EX44; and a proportional vacation
    ''' premium of nothing exempts nothing.
    ''' </summary>
    <Fact>
    Public Sub PmNfAndPmPelririoPayLeaveCapSocialWelfareAndKeepBothFundRefundsExempt()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .SueldoMensual = 200000, .f_pvaca = 25}
        For Each capturado As Boolean In {True, False}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC", "02I", "")
            C.Item("02I").Capturado = capturado
            C.Item("02I").Cap1 = If(capturado, 2, 0)
            C.Item("DIASC").Total = If(capturado, 0, 2)

            Call New CLS_PM_NF().p_02I_PermisoCSueldo(T, New CLS_PERIODO, C, Nothing, Nothing, Nothing)

            Assert.Equal(800.0, C.Item("02I").Total)
        Next

        For Each pelririo As Boolean In {False, True}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("01 45P 51 52 42 44 44A EX44 20 20A 21 EX21 PGR1 EXEN", "01 45P 44 44A 20 20A 21", "51 52")
            C.Item("01").Total = 1000
            For Each clave As String In {"44", "44A"}
                C.Item(clave).Capturado = True
            Next
            C.Item("44").Cap1 = 1000
            C.Item("44A").Cap1 = 500

            If pelririo Then
                Dim F As New CLS_PM_PELRIRIO
                F.p_45P_Prevision_Social(T, New CLS_PERIODO, C, Nothing)
                F.p_44_DevolucionFondoAhorroTrabajador(T, New CLS_PERIODO, C, Nothing, New CLS_SALDOS_COLLECTION, Nothing)
                F.p_44A_DevolucionFondoAhorroEmpresa(T, New CLS_PERIODO, C, Nothing, New CLS_SALDOS_COLLECTION, Nothing)
                F.p_21_PRIMA_VACACIONAL_PROPORCIONAL_(T, New CLS_PERIODO, C, Nothing)
                Assert.Equal(0.0, C.Item("21").Exento)
                Assert.Equal(0.0, C.Item("21").Gravado)
            Else
                Dim F As New CLS_PM_NF
                F.p_45P_Prevision_Social(T, New CLS_PERIODO, C, Nothing)
                F.p_44_DevolucionFondoAhorroTrabajador(T, New CLS_PERIODO, C, Nothing, New CLS_SALDOS_COLLECTION, Nothing)
                F.p_44A_DevolucionFondoAhorroEmpresa(T, New CLS_PERIODO, C, Nothing, New CLS_SALDOS_COLLECTION, Nothing)
            End If

            Assert.Equal(45000.0, C.Item("45P").Exento)
            Assert.Equal(1500.0, C.Item("EX44").Total)
        Next
    End Sub

    ''' <summary>
    ''' PM_NF and PM_PELRIRIO: social welfare, the 2% payroll tax and the IETU base take a concept only when its
    ''' whole key is in the parameter's list, typed with spaces or not: with "11" listed, concept 1 is left out.
    ''' </summary>
    <Fact>
    Public Sub PmNfAndPmPelririoMatchWholeKeysInConceptLists()
        gPARAMS02.Conceptos2pSn = "11, 21,"
        gPARAMS02.ConceptosIETU = "11, 21"
        gPARAMS02.ConceptosPrevisionSocial = "11, 21,"
        gPARAMS02._2PorcientoSobreNomina = 0.02
        For Each pelririo As Boolean In {False, True}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("1 11 21 2%SN B2%N BIETU 49 EX49", "1 11 21", "")
            C.Item("1").Total = 1000
            C.Item("11").Total = 500
            C.Item("21").Total = 100

            If pelririo Then
                Dim F As New CLS_PM_PELRIRIO
                F.c_DOS_POR_CIENTO_SN_(Nothing, Nothing, C)
                F.c_49_PREVISION_SOCIAL_(Nothing, Nothing, C)
            Else
                Dim F As New CLS_PM_NF
                F.c_DOS_POR_CIENTO_SN_(Nothing, Nothing, C)
                F.c_49_PREVISION_SOCIAL_(Nothing, Nothing, C)
            End If

            Assert.Equal(600.0, C.Item("B2%N").Total)
            Assert.Equal(600.0, C.Item("BIETU").Total)
            Assert.Equal(600.0, C.Item("49").Total)
        Next
    End Sub

    ''' <summary>
    ''' PM_PELRIRIO's and PM_NF's settlements: the indemnity of F03 and of 15 years or more is 20 days a year
    ''' (5 and 15 years at 400 a day), an aguinaldo equal to the year's exempt cap (30 minimum wages of 100) is wholly
    ''' exempt, and the savings box pays the balance of its deduction (64).
    ''' </summary>
    <Fact>
    Public Sub PmPelririoAndPmNfSettlementsPayTwentyDaysAYearTheExemptAguinaldoAndTheSavingsBox()
        gPARAMS02.SalarioMinimoDf = 100
        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 2500})
        For Each pelririo As Boolean In {True, False}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 32A 49Y", "30 32A 49Y", "")
            C.Item("30").Capturado = True
            C.Item("30").Cap1 = 3000
            Dim F03 As New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F03", .AntiguedadDias = 20}
            Dim F01 As New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .AntiguedadDias = 20}
            Dim Cinco As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .Antiguedad = 5}
            Dim Quince As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .Antiguedad = 15}
            Dim Indemnizacion(1) As Double

            If pelririo Then
                Dim F As New CLS_PM_PELRIRIO_fin
                F.p_32A_INDEMNIZACION_20_DIAS_AÑO_(Cinco, New CLS_PERIODO, C, F03)
                Indemnizacion(0) = C.Item("32A").Total
                F.p_32A_INDEMNIZACION_20_DIAS_AÑO_(Quince, New CLS_PERIODO, C, F01)
                Indemnizacion(1) = C.Item("32A").Total
                F.p_30_AguinaldoProporcion(Cinco, New CLS_PERIODO, C, Conceptos("EX30", "", ""), F01)
                F.p_49Y_LiquidacionCajaAhorro(Cinco, New CLS_PERIODO, C, Nothing, S)
            Else
                Dim F As New CLS_PM_NF_fin
                F.p_32A_INDEMNIZACION_20_DIAS_AÑO_(Cinco, New CLS_PERIODO, C, F03)
                Indemnizacion(0) = C.Item("32A").Total
                F.p_32A_INDEMNIZACION_20_DIAS_AÑO_(Quince, New CLS_PERIODO, C, F01)
                Indemnizacion(1) = C.Item("32A").Total
                F.p_30_AguinaldoProporcion(Cinco, New CLS_PERIODO, C, Conceptos("EX30", "", ""), F01)
                F.p_49Y_LiquidacionCajaAhorro(Cinco, New CLS_PERIODO, C, Nothing, S)
            End If

            Assert.Equal(40000.0, Indemnizacion(0))
            Assert.Equal(120000.0, Indemnizacion(1))
            Assert.Equal(3000.0, C.Item("30").Exento)
            Assert.Equal(0.0, C.Item("30").Gravado)
            Assert.Equal(2500.0, C.Item("49Y").Total)
        Next
    End Sub

    ''' <summary>
    ''' QRMTY: triple hours captured on concept 11 stay as captured (2 hours, 300 at 400 a day); the uncaptured
    ''' savings fund payout is paid on concept 71 (twice the year's 42 less what 71 paid); captured vouchers above the
    ''' days' exempt cap (10 days of 100) keep their taxable part on concept 45; and social welfare (49) is counted
    ''' afresh from the whole listed keys.
    ''' </summary>
    <Fact>
    Public Sub QrmtyKeepsCapturedTripleHoursPaysTheFundSplitsTheVouchersAndCountsSocialWelfareOnce()
        ConTablas(
            Sub()
                gPARAMS02.ConceptosPrevisionSocial = "11, 45,"
                Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .ClaveSucursal = "1"}
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("1 10 EX10 11 17 EX17 18 EX18 BIMS PGR1 EXEN 71 05 45 49 EX49 DVIG DVAC DPEND", "1 10 11 17 18 71 45", "")
                C.Item("11").Cap1 = 2
                C.Item("45").Capturado = True
                C.Item("45").Cap1 = 2000
                C.Item("DVIG").Total = 10
                C.Item("1").Total = 999
                C.Item("49").Total = 999
                Dim H As New CLS_TIEMPoEXTRA_COLLECTION
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 10})
                Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("42 71", "", "")
                A.Item("42").AcumuladoAnual = 5000
                A.Item("71").AcumuladoAnual = 1000
                Dim F As New CLS_QRMTY

                F.p_10_HORAS_EXTRAS_(T, New CLS_PERIODO, C, H)
                F.p_71_DEVOLUCION_FONDO_AHORRO_(T, New CLS_PERIODO, C, A)
                F.p_45_VALES_DESPENSA_(T, New CLS_PERIODO, C)
                F.c_49_PREVISION_SOCIAL_(T, New CLS_PERIODO, C)

                Assert.Equal(2.0, C.Item("11").Cap1)
                Assert.Equal(300.0, C.Item("11").Total)
                Assert.Equal(9000.0, C.Item("71").Total)
                ' 2000 capped at 15.2 minimum wages (1520), of which 10 x 100 is exempt.
                Assert.Equal(1000.0, C.Item("45").Exento)
                Assert.Equal(520.0, C.Item("45").Gravado)
                Assert.Equal(1820.0, C.Item("49").Total)
            End Sub)
    End Sub

    ''' <summary>
    ''' RALMEDOR: overtime of one week, even in two rows, is exempt under one week's ceiling (5 x 100); triple hours
    ''' captured in 11 are paid as captured and not doubled; a captured IMSS amount leaves the days in force alone; the
    ''' savings fund loan takes its own capture.
    ''' </summary>
    <Fact>
    Public Sub RalmedorExemptsOneWeeksOvertimeOnceAndKeepsTheCapturedAmounts()
        ConTablas(
            Sub()
                Dim T As New CLS_TRABAJADORc With {.Clave = "7777", .SueldoDiario = 400, .ClaveSucursal = "1"}
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 BIMS PGR1 EXEN 52 62 63 DVIG", "10 11 17 18", "52 62 63")
                Dim H As New CLS_TIEMPoEXTRA_COLLECTION
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 8})
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 8})
                C.Item("11").Cap1 = 2
                Dim F As New CLS_RALMEDOR

                F.p_10_HORAS_EXTRAS_(T, New CLS_PERIODO, C, H)
                ' 16 hours at 400 / 8 x 2 = 1600, half of it over the week's 500; 2 triple hours at 150.
                Assert.Equal(1600.0, C.Item("10").Total)
                Assert.Equal(500.0, C.Item("EX10").Total)
                Assert.Equal(2.0, C.Item("11").Cap1)
                Assert.Equal(300.0, C.Item("11").Total)

                C.Item("DVIG").Total = 15
                C.Item("52").Capturado = True
                C.Item("52").Cap1 = 300
                F.d_52_Imss(T, New CLS_PERIODO, C, Nothing, Nothing, Nothing)
                Assert.Equal(300.0, C.Item("52").Total)
                Assert.Equal(15.0, C.Item("DVIG").Total)

                C.Item("62").Cap1 = 250
                F.d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(T, New CLS_PERIODO, C, Nothing)
                Assert.Equal(250.0, C.Item("62").Total)
            End Sub)
    End Sub

    ''' <summary>
    ''' RALMEDOR and REEF: the anniversary premium of a 2024 period is paid when the hire date's anniversary falls
    ''' in it, whatever the clock's year (fourth year: 16 days at 400 at 25%, 1500 of it exempt); the aguinaldo provision
    ''' of a worker hired in December 2023 takes the first year's row in January 2024 (15 days of 15 / 365 at 365).
    ''' </summary>
    <Fact>
    Public Sub RalmedorAndReefTakeTheSeniorityYearOfThePeriod()
        Dim tipos As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            tipos.Columns.Add(columna)
        Next
        tipos.Rows.Add("A", "1", "15", "12", "25")
        tipos.Rows.Add("A", "2", "30", "24", "50")
        tipos.Rows.Add("A", "4", "15", "16", "25")
        Dim campo = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS").GetField("dbTIPOSINTEGRACION")
        Dim antes As Object = campo.GetValue(Nothing)
        campo.SetValue(Nothing, tipos)
        Try
            ConTablas(
                Sub()
                    Dim P As New CLS_PERIODO With {.FechaInicial = New Date(2024, 1, 1), .FechaFinal = New Date(2024, 1, 15)}
                    Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN DVIG DVAC DPEND AGUI", "21", "")
                    Call New CLS_RALMEDOR().p_21_PRIMA_VACACIONAL_ANIVERSARIO_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .TipoTrabajador = "A", .ClaveSucursal = "1", .FechaIngreso = New Date(2020, 1, 10)}, P, C, Nothing)
                    Assert.Equal(1600.0, C.Item("21").Total)
                    Assert.Equal(1500.0, C.Item("21").Exento)

                    Dim T As New CLS_TRABAJADORc With {.SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = New Date(2023, 12, 15)}
                    C.Item("DVIG").Total = 15
                    Call New CLS_RALMEDOR().c_AGUI_PROVISION_AGUINALDO_(T, P, C)
                    Assert.Equal(225.0, C.Item("AGUI").Total, 2)
                    C.Item("AGUI").Total = 0
                    Call New CLS_REEF().c_AGUI_PROVISION_AGUINALDO_(T, P, C)
                    Assert.Equal(225.0, C.Item("AGUI").Total, 2)
                End Sub)
        Finally
            campo.SetValue(Nothing, antes)
        End Try
    End Sub

    ''' <summary>
    ''' REEF: overtime skips a week marked truncated and pays a week given in two rows once; a seventh day captured
    ''' as days is paid at the daily wage.
    ''' </summary>
    <Fact>
    Public Sub ReefOvertimePaysEachWeekOnceSkipsTruncatedWeeksAndPaysCapturedSeventhDays()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim T As New CLS_TRABAJADORc With {.SueldoDiario = 400}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 PGR1 EXEN 02 DVIG", "10 11 17 18 02", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
        Dim F As New CLS_REEF

        F.p_10_HORAS_EXTRAS_(T, New CLS_PERIODO, C, H)
        ' Week 2 alone, once for its two rows: 6 hours at 400 / 8 x 2 = 600, half of it exempt.
        Assert.Equal(6.0, C.Item("10").Cap1)
        Assert.Equal(600.0, C.Item("10").Total)
        Assert.Equal(300.0, C.Item("EX10").Total)

        C.Item("02").Capturado = True
        C.Item("02").Cap1 = 1
        F.p_02_SeptimoDia(T, New CLS_PERIODO, C, Nothing, Nothing, Nothing)
        Assert.Equal(400.0, C.Item("02").Total)
    End Sub

    ''' <summary>
    ''' REEF's settlement (CLS_REEF_fin): an indemnity given in months pays 30 days a month; a settlement run in a
    ''' later year than the leave pays the aguinaldo of the leave year, from the hire date (20 October) to the leave date
    ''' (31 December); the savings box pays the balance of its deduction 64.
    ''' </summary>
    <Fact>
    Public Sub ReefSettlementPaysTheIndemnityMonthsTheLeaveYearsAguinaldoAndTheSavingsBox()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim Baja As New Date(Date.Today.Year - 1, 12, 31)
        Dim T As New CLS_TRABAJADORc With {.Clave = "7777", .SueldoDiario = 400, .PrestacionAguinaldo = 15}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 32 49Y", "30 32 49Y", "")
        Dim F As New CLS_REEF_fin

        F.p_32_Indemnizacion(T, New CLS_PERIODO, C, New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .IndemnizacionMeses = 3})
        Assert.Equal(90.0, C.Item("32").Cap1)
        Assert.Equal(36000.0, C.Item("32").Total)

        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, C, Conceptos("EX30", "", ""),
                                   New FINIQUITOS.CLS_FINIQUITO With {.FechaIngreso = New Date(Baja.Year, 10, 20), .FechaBaja = Baja})
        ' 73 days of 15 / 365 = 3 days at 400, under the 3000 exempt.
        Assert.Equal(1200.0, C.Item("30").Total, 6)
        Assert.Equal(1200.0, C.Item("30").Exento, 6)

        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
        F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, C, Nothing, S)
        Assert.Equal(1500.0, C.Item("49Y").Total)
    End Sub

    ''' <summary>
    ''' REEF28: a week of overtime given in two rows is paid once, and a week is left unpaid when any of its rows
    ''' is marked truncated; the 2% payroll tax takes the listed keys whole, in a list typed with spaces.
    ''' </summary>
    <Fact>
    Public Sub Reef28OvertimeWeeksAndTheTwoPercentListTakeEachWeekAndKeyOnce()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 PGR1 EXEN", "10 11 17 18", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})

        Call New CLS_REEF28().p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)

        ' Week 2 alone, once for its two rows: 6 hours at 400 / 8 x 2 = 600, half of it exempt (under 5 x 100).
        Assert.Equal(6.0, C.Item("10").Cap1)
        Assert.Equal(600.0, C.Item("10").Total)
        Assert.Equal(300.0, C.Item("EX10").Total)

        gPARAMS02.Conceptos2pSn = "01, 11,"
        gPARAMS02._2PorcientoSobreNomina = 0.02
        Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("01 1 11 2%SN B2%N", "01 1 11", "")
        D.Item("01").Total = 1000
        D.Item("1").Total = 500
        D.Item("11").Total = 300
        Call New CLS_REEF28().c_DOS_POR_CIENTO_SN_(New CLS_TRABAJADORc, New CLS_PERIODO, D)
        gPARAMS02.Conceptos2pSn = ""

        Assert.Equal(1300.0, D.Item("B2%N").Total)
        Assert.Equal(26.0, D.Item("2%SN").Total, 6)
    End Sub

    ''' <summary>
    ''' REEF28: a credit in times the minimum wage (type 3) with no subsidy factor charges the base by the
    ''' credit; a credit starting late in the period with more absences since than days charges nothing.
    ''' </summary>
    <Fact>
    Public Sub Reef28InfonavitChargesTypeThreeAndNeverANegativeAmount()
        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Antes As Object() = {Tablas.GetField("gdtFALTAS").GetValue(Nothing), Tablas.GetField("gdtINCAPACIDADES").GetValue(Nothing)}
        Dim Faltas As New DataTable
        For Each columna As String In {"cve146", "fha194", "tipo"}
            Faltas.Columns.Add(columna)
        Next
        For Each dia As String In {"14/01/2024", "15/01/2024", "15/01/2024"}
            Faltas.Rows.Add("1001", dia, "F")
        Next
        Dim Incapacidades As New DataTable
        Incapacidades.Columns.Add("CLAVE_TRABAJADOR")
        Incapacidades.Columns.Add("fecha")
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.FactorSubcidio = 0
        Dim P As New CLS_PERIODO With {.FechaInicial = New Date(2024, 1, 1), .FechaFinal = New Date(2024, 1, 15), .FechaCorteFinal = New Date(2024, 1, 15), .Dias = 15, .Dias_Bim = 60}
        Try
            Tablas.GetField("gdtFALTAS").SetValue(Nothing, Faltas)
            Tablas.GetField("gdtINCAPACIDADES").SetValue(Nothing, Incapacidades)
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("56 DVIG DPEND DVAC DPXP", "", "56")
            C.Item("56").AplicaUma = "SI"
            Call New CLS_REEF28().d_56_CreditoInfonavit(New CLS_TRABAJADORc With {.Clave = "1001", .TipoCredito = 3, .ValorCredito = 3}, P, C, Nothing, Nothing, Nothing)
            ' 100 x 3 x 2 / 60 x 15 days.
            Assert.Equal(150.0, C.Item("56").Total, 6)

            Dim Inicio As New Date(2024, 1, 14)
            Call New CLS_REEF28().d_56_CreditoInfonavit(New CLS_TRABAJADORc With {.Clave = "1001", .TipoCredito = 2, .ValorCredito = 900,
                                                                                   .FechaOtorgamiento = Inicio, .FechaIniciaCredito = Inicio}, P, C, Nothing, Nothing, Nothing)
            ' 2 days from the 14th, 3 absences since.
            Assert.Equal(0.0, C.Item("56").Total)
        Finally
            Tablas.GetField("gdtFALTAS").SetValue(Nothing, Antes(0))
            Tablas.GetField("gdtINCAPACIDADES").SetValue(Nothing, Antes(1))
        End Try
    End Sub

    ''' <summary>
    ''' REEF28's settlement (CLS_REEF28_fin): overtime exempt parts never go below zero when the hours' exempt
    ''' takes a larger base than the holiday's and rest day's; a settlement run in a later year pays the aguinaldo of
    ''' the leave year, all exempt when it equals the cap; an indemnity given in months pays 30 days a month; the
    ''' savings box pays the balance of its deduction 64.
    ''' </summary>
    <Fact>
    Public Sub Reef28SettlementKeepsExemptsAtZeroPaysTheLeaveYearsAguinaldoIndemnityMonthsAndSavingsBox()
        ConTablas(
            Sub()
                gPARAMS02.UMA_Diario = 200
                gPARAMS02.SalarioMinimoDf = 100
                Dim Baja As New Date(Date.Today.Year - 1, 12, 31)
                Dim T As New CLS_TRABAJADORc With {.Clave = "7777", .SueldoDiario = 1000, .PrestacionAguinaldo = 15, .ClaveSucursal = "1",
                                                   .FechaIngreso = New Date(Baja.Year, 10, 20), .FechaBaja = Baja}
                Dim F As New CLS_REEF28_fin
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 11 EX10 17 EX17 18 EX18 PGR1 30 EX30 32 49Y", "10 11 17 18 30 32 49Y", "")
                For Each clave As String In {"10", "17", "18"}
                    C.Item(clave).Capturado = True
                Next
                C.Item("10").Cap1 = 8
                C.Item("10").Exento_UMA = True
                C.Item("17").Cap1 = 1
                C.Item("18").Cap1 = 1
                F.p_10_HORAS_EXTRAS_FIN(T, New CLS_PERIODO, C, Nothing)

                ' 8 hours at 1000 / 8 x 2 = 2000, half exempt under 5 x 200; the holiday's and rest day's cap, 5 x 100, is used up.
                Assert.Equal(1000.0, C.Item("EX10").Total)
                Assert.Equal(0.0, C.Item("EX17").Total)
                Assert.Equal(0.0, C.Item("17").Exento)
                Assert.Equal(0.0, C.Item("18").Exento)
                Assert.Equal(2000.0, C.Item("18").Gravado)

                Dim Q As New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = T.FechaIngreso, .FechaBaja = Baja, .IndemnizacionMeses = 3}
                F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, C, Conceptos("EX30", "", ""), Q)
                F.p_32_Indemnizacion(T, New CLS_PERIODO, C, Q)
                Dim S As New CLS_SALDOS_COLLECTION
                S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
                F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, C, Conceptos("49Y", "", ""), S)

                ' 73 days of 15 / 365 = 3 days at 1000, the cap of 30 x 100.
                Assert.Equal(3000.0, C.Item("30").Total, 6)
                Assert.Equal(3000.0, C.Item("30").Exento, 6)
                Assert.Equal(90.0, C.Item("32").Cap1)
                Assert.Equal(90000.0, C.Item("32").Total)
                Assert.Equal(1500.0, C.Item("49Y").Total)
            End Sub)
    End Sub

    ''' <summary>
    ''' RENBERO_031: a week of overtime marked truncated is not paid and a week given in two rows is paid once;
    ''' fixed overtime is exempt only up to what concepts 10, 17 and 18 leave of the 5 minimum wages; a vacation premium
    ''' of nothing exempts nothing; and the social-welfare, payroll-tax and IETU lists take a key only as a whole entry,
    ''' spaces after the commas aside (key 9 is not in "29, 45,").
    ''' </summary>
    <Fact>
    Public Sub Renbero031OvertimeExemptionsAndConceptListsFollowTheirRules()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_RENBERO_031
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 10C 11 17 EX17 18 EX18 PGR1 EXEN", "10 10C 11 17 18", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
        F.p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)

        ' Week 2 alone, once for its two rows: 6 hours at 400 / 8 x 2 = 600, half of it exempt (under 5 x 100).
        Assert.Equal(6.0, C.Item("10").Cap1)
        Assert.Equal(600.0, C.Item("10").Total)
        Assert.Equal(300.0, C.Item("EX10").Total)

        Dim X As CLS_COLLECTION_CONCEPTOS = Conceptos("10 17 18 10C EX10 EXEN", "10 17 18 10C", "")
        X.Item("10").Exento = 400
        X.Item("10C").Capturado = True
        X.Item("10C").Cap1 = 3
        F.p_10C_HORAS_EXTRAS_FIJAS_(New CLS_TRABAJADORc With {.SueldoDiario = 700}, New CLS_PERIODO, X, Nothing)

        ' 3 hours at 700 / 7 x 2 = 600; half would be 300, but 400 of the 500 is already exempt.
        Assert.Equal(100.0, X.Item("10C").Exento)
        Assert.Equal(500.0, X.Item("10C").Gravado)

        Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 PGR1 EXEN", "20 20A 21", "")
        F.p_21_PRIMA_VACACIONAL_PROPORCIONAL_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .f_pvaca = 25}, New CLS_PERIODO, V, Nothing)
        Assert.Equal(0.0, V.Item("21").Exento)
        Assert.Equal(0.0, V.Item("21").Gravado)
        Assert.Equal(0.0, V.Item("EX21").Total)

        gPARAMS02.ConceptosPrevisionSocial = "29, 45,"
        gPARAMS02.Conceptos2pSn = "29, 45,"
        gPARAMS02.ConceptosIETU = "29, 45"
        gPARAMS02._2PorcientoSobreNomina = 0.02
        Dim L As CLS_COLLECTION_CONCEPTOS = Conceptos("9 45 49 EX49 DNOM DPEND 2%SN B2%N BIETU", "9 45", "")
        L.Item("9").Total = 50
        L.Item("45").Total = 1000
        L.Item("DNOM").Total = 15
        F.c_49_PREVISION_SOCIAL_(New CLS_TRABAJADORc, New CLS_PERIODO, L)
        F.c_DOS_POR_CIENTO_SN_(New CLS_TRABAJADORc, New CLS_PERIODO, L)

        Assert.Equal(1000.0, L.Item("49").Total)
        Assert.Equal(1000.0, L.Item("B2%N").Total)
        Assert.Equal(20.0, L.Item("2%SN").Total)
        Assert.Equal(1000.0, L.Item("BIETU").Total)
    End Sub

    ''' <summary>
    ''' RENBERO_031's settlement (CLS_RENBERO_031_fin): the proportional aguinaldo runs from 1 January of the leave
    ''' year, whatever today's year; an aguinaldo equal to the exempt cap (30 minimum wages of 100) is wholly exempt; an
    ''' indemnity given in months pays 30 days a month; the F03 indemnity pays 20 days for each year (5 years at 400 a
    ''' day); and the savings-box payout is the balance kept on its deduction 64.
    ''' </summary>
    <Fact>
    Public Sub Renbero031SettlementPaysAguinaldoIndemnityAndSavingsBox()
        gPARAMS02.SalarioMinimoDf = 100
        ConTablas(
            Sub()
                Dim Baja As New Date(Date.Today.Year - 1, 12, 31)
                Dim T As New CLS_TRABAJADORc With {.Clave = "7777", .SueldoDiario = 400, .PrestacionAguinaldo = 15, .ClaveSucursal = "1",
                                                   .FechaIngreso = New Date(Baja.Year, 10, 20), .FechaBaja = Baja, .Antiguedad = 5}
                Dim F As New CLS_RENBERO_031_fin
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 32 32A 49Y PGR1 PGR2 EXEN", "30 32 32A 49Y", "")
                F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, C, Conceptos("EX30", "", ""),
                                           New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = T.FechaIngreso, .FechaBaja = Baja})
                ' 73 days of 15 / 365 = 3 days at 400.
                Assert.Equal(1200.0, C.Item("30").Total, 6)

                Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30", "30", "")
                A.Item("30").Capturado = True
                A.Item("30").Cap1 = 3000
                F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, A, Conceptos("EX30", "", ""), New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01"})
                Assert.Equal(3000.0, A.Item("30").Exento)
                Assert.Equal(0.0, A.Item("30").Gravado)
                Assert.Equal(3000.0, A.Item("EX30").Total)

                F.p_32_Indemnizacion(T, New CLS_PERIODO, C, New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .IndemnizacionMeses = 3})
                Assert.Equal(90.0, C.Item("32").Cap1)
                Assert.Equal(36000.0, C.Item("32").Total)

                F.p_32A_INDEMNIZACION_20_DIAS_AÑO_(T, New CLS_PERIODO, C, New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F03", .AntiguedadDias = 20})
                Assert.Equal(100.0, C.Item("32A").Cap1)
                Assert.Equal(40000.0, C.Item("32A").Total)

                Dim S As New CLS_SALDOS_COLLECTION
                S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
                F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, C, Conceptos("49Y", "", ""), S)
                Assert.Equal(1500.0, C.Item("49Y").Total)
            End Sub)
    End Sub

    ''' <summary>
    ''' RENBERO_CV: the payroll-tax, IETU and social-welfare lists name whole keys, typed with spaces or not, so
    ''' concept 1 does not count where 51 is listed; social welfare is exempt up to the paid days by the minimum wage.
    ''' </summary>
    <Fact>
    Public Sub RenberoCvMatchesWholeKeysAndCapsSocialWelfare()
        Dim prevision As String = gPARAMS02.ConceptosPrevisionSocial, dosPorCiento As String = gPARAMS02.Conceptos2pSn, ietu As String = gPARAMS02.ConceptosIETU
        gPARAMS02.ConceptosPrevisionSocial = "110, 51,"
        gPARAMS02.Conceptos2pSn = "110, 51,"
        gPARAMS02.ConceptosIETU = "110, 51"
        gPARAMS02._2PorcientoSobreNomina = 0.02
        gPARAMS02.SalarioMinimoDf = 100
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("1 51 110 2%SN B2%N BIETU 49 EX49 DNOM DPEND", "1 51 110", "")
        C.Item("1").Total = 100
        C.Item("51").Total = 1000
        C.Item("DNOM").Total = 5
        Dim F As New CLS_RENBERO_CV

        F.c_DOS_POR_CIENTO_SN_(New CLS_TRABAJADORc, New CLS_PERIODO, C)
        F.c_49_PREVISION_SOCIAL_(New CLS_TRABAJADORc, New CLS_PERIODO, C)
        gPARAMS02.ConceptosPrevisionSocial = prevision
        gPARAMS02.Conceptos2pSn = dosPorCiento
        gPARAMS02.ConceptosIETU = ietu

        Assert.Equal(1000.0, C.Item("B2%N").Total)
        Assert.Equal(20.0, C.Item("2%SN").Total)
        Assert.Equal(1000.0, C.Item("BIETU").Total)
        Assert.Equal(1000.0, C.Item("49").Total)
        ' 5 paid days by 100.
        Assert.Equal(500.0, C.Item("EX49").Total)
    End Sub

    ''' <summary>
    ''' RENBERO_CV: paid leave is paid whether its days are captured or counted; overtime skips a week marked
    ''' truncated and pays a week given in two rows once.
    ''' </summary>
    <Fact>
    Public Sub RenberoCvPaysPaidLeaveAndEachOvertimeWeekOnce()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400}
        Dim F As New CLS_RENBERO_CV
        For Each capturado As Boolean In {True, False}
            Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC", "02I", "")
            D.Item("02I").Capturado = capturado
            D.Item("02I").Cap1 = If(capturado, 2, 0)
            D.Item("DIASC").Total = If(capturado, 0, 2)

            F.p_02I_PermisoCSueldo(T, New CLS_PERIODO, D, Nothing, Nothing, Nothing)

            Assert.Equal(800.0, D.Item("02I").Total)
        Next

        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 10C PGR1 EXEN", "10 11 17 18 10C", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 2})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 2})

        F.p_10_HORAS_EXTRAS_(T, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)

        ' Week 2 alone: 4 hours at 400 / 8 x 2 = 400, of which 200 is exempt (under 5 x 100).
        Assert.Equal(4.0, C.Item("10").Cap1)
        Assert.Equal(400.0, C.Item("10").Total)
        Assert.Equal(200.0, C.Item("10").Exento)
        Assert.Equal(200.0, C.Item("EX10").Total)
    End Sub

    ''' <summary>
    ''' RENBERO_CV's settlement (CLS_RENBERO_CV_fin): an indemnity given in months pays 30 days a month, at the daily
    ''' wage or, for F05, at the rate in Cap3; F03's indemnity is 20 days a year of service; the proportional aguinaldo
    ''' runs from 1 January of the leave year, whatever today's year; the savings box pays the balance of its deduction 64.
    ''' </summary>
    <Fact>
    Public Sub RenberoCvSettlementPaysIndemnityAguinaldoAndSavingsBox()
        Dim F As New CLS_RENBERO_CV_fin
        Dim T As New CLS_TRABAJADORc With {.Clave = "7777", .SueldoDiario = 400, .Antiguedad = 10}
        For Each clave As String In {"F01", "F05"}
            Dim C32 As CLS_COLLECTION_CONCEPTOS = Conceptos("32", "32", "")
            C32.Item("32").Cap3 = 400
            F.p_32_Indemnizacion(T, New CLS_PERIODO, C32, New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = clave, .IndemnizacionMeses = 3, .AntiguedadMeses = 0})
            Assert.Equal(90.0, C32.Item("32").Cap1)
            Assert.Equal(36000.0, C32.Item("32").Total)
        Next

        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("32A 49Y", "32A 49Y", "")
        F.p_32A_INDEMNIZACION_20_DIAS_AÑO_(T, New CLS_PERIODO, C, New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F03", .AntiguedadDias = 20})
        ' 10 years by 20 days at 400.
        Assert.Equal(200.0, C.Item("32A").Cap1)
        Assert.Equal(80000.0, C.Item("32A").Total)

        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
        F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, C, Nothing, S)
        Assert.Equal(1500.0, C.Item("49Y").Total)

        ConTablas(
            Sub()
                Dim Baja As New Date(Date.Today.Year - 1, 12, 31)
                Dim W As New CLS_TRABAJADORc With {.Clave = "7777", .SueldoDiario = 400, .PrestacionAguinaldo = 15, .FechaIngreso = New Date(Baja.Year, 10, 20)}
                Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30", "30", "")
                F.p_30_AguinaldoProporcion(W, New CLS_PERIODO, A, Conceptos("EX30", "", ""), New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = W.FechaIngreso, .FechaBaja = Baja})
                ' 73 days of 15 / 365 = 3 days at 400.
                Assert.Equal(1200.0, A.Item("30").Total, 6)
            End Sub)
    End Sub

    ''' <summary>
    ''' RENVOTIX and RESIDENCIAL settlements (CLS_RENVOTIX_fin, CLS_RESIDENCIAL_fin): a settlement run in a later
    ''' year than the leave pays the aguinaldo of the leave year (20 October to 31 December, 73 days of 15 / 365 at 400);
    ''' an aguinaldo equal to the year's exempt cap (30 minimum wages of 100) is wholly exempt; an indemnity given in
    ''' months pays those months of 30 days; the 20-days-a-year indemnity pays 20 days for each of 5 years; and the
    ''' savings-box payout is the balance kept on its deduction 64.
    ''' </summary>
    <Fact>
    Public Sub RenvotixAndResidencialSettlementsPayTheLeaveYearsAguinaldoIndemnityAndSavingsBox()
        ConTablas(
            Sub()
                gPARAMS02.SalarioMinimoDf = 100
                Dim Baja As New Date(Date.Today.Year - 1, 12, 31)
                Dim T As New CLS_TRABAJADORc With {.Clave = "7777", .SueldoDiario = 400, .PrestacionAguinaldo = 15, .ClaveSucursal = "1", .Antiguedad = 5,
                                                   .FechaIngreso = New Date(Baja.Year, 10, 20), .FechaBaja = Baja}
                Dim Q As New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F03", .IndemnizacionMeses = 3, .AntiguedadDias = 20, .FechaIngreso = T.FechaIngreso, .FechaBaja = Baja}
                For Each F As Object In New Object() {New CLS_RENVOTIX_fin, New CLS_RESIDENCIAL_fin}
                    Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 PGR2 32 32A PGR3 49Y", "30 32 32A 49Y", "")
                    Dim S As New CLS_SALDOS_COLLECTION
                    S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
                    If TypeOf F Is CLS_RENVOTIX_fin Then F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, C, Conceptos("EX30", "", ""), Q) Else F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, C, Conceptos("EX30", "", ""))
                    Assert.Equal(3.0, C.Item("30").Cap1, 6)
                    Assert.Equal(1200.0, C.Item("30").Total, 6)
                    C.Item("30").Capturado = True
                    C.Item("30").Cap1 = 3000
                    If TypeOf F Is CLS_RENVOTIX_fin Then F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, C, Conceptos("EX30", "", ""), Q) Else F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, C, Conceptos("EX30", "", ""))
                    F.p_32_Indemnizacion(T, New CLS_PERIODO, C, Q)
                    If TypeOf F Is CLS_RENVOTIX_fin Then CType(F, CLS_RENVOTIX_fin).p_32A_INDEMNIZACION_20_DIAS_AÑO_(T, New CLS_PERIODO, C, Q) Else CType(F, CLS_RESIDENCIAL_fin).p_32A_INDEMNIZACION_20_DIAS_AÑO_(T, New CLS_PERIODO, C, Q)
                    F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, C, Conceptos("49Y", "", ""), S)

                    Assert.Equal(3000.0, C.Item("30").Exento)
                    Assert.Equal(0.0, C.Item("30").Gravado)
                    Assert.Equal(90.0, C.Item("32").Cap1)
                    Assert.Equal(36000.0, C.Item("32").Total)
                    Assert.Equal(100.0, C.Item("32A").Cap1, 6)
                    Assert.Equal(40000.0, C.Item("32A").Total, 6)
                    Assert.Equal(1500.0, C.Item("49Y").Total)
                Next
            End Sub)
    End Sub

    ''' <summary>
    ''' RENVOTIX and RESIDENCIAL: paid-leave days, left out of the days in force, are paid by 02I at the daily wage
    ''' whether captured as days or taken from DIASC; a week of overtime marked truncated is not paid, each week judged by
    ''' its own flag, and a week given in two rows is paid once.
    ''' </summary>
    <Fact>
    Public Sub RenvotixAndResidencialPayPaidLeaveAndEachOvertimeWeekOnce()
        ConTablas(
            Sub()
                gPARAMS02.UMA_Diario = 100
                gPARAMS02.SalarioMinimoDf = 100
                Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .ClaveSucursal = "1"}
                For Each F As Object In New Object() {New CLS_RENVOTIX, New CLS_RESIDENCIAL}
                    For Each capturado As Boolean In {True, False}
                        Dim L As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC", "02I", "")
                        L.Item("02I").Capturado = capturado
                        L.Item("02I").Cap1 = If(capturado, 2, 0)
                        L.Item("DIASC").Total = If(capturado, 0, 2)
                        F.p_02I_PermisoCSueldo(T, New CLS_PERIODO, L, Nothing, Nothing, Nothing)
                        Assert.Equal(800.0, L.Item("02I").Total)
                    Next

                    Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 10C 11 15 17 EX17 18 EX18 HRSEX HRSTR PGR1 PGR2 EXEN", "10 10C 11 17 18", "")
                    Dim H As New CLS_TIEMPoEXTRA_COLLECTION
                    H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
                    H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
                    H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})

                    F.p_10_HORAS_EXTRAS_(T, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)

                    ' Week 2 alone, once for its two rows: 6 hours at 400 / 8 x 2 = 600, half of it exempt (under 5 x 100).
                    Assert.Equal(6.0, C.Item("10").Cap1)
                    Assert.Equal(600.0, C.Item("10").Total)
                    Assert.Equal(300.0, C.Item("EX10").Total)
                Next
            End Sub)
    End Sub

    ''' <summary>
    ''' RENVOTIX and RESIDENCIAL: the aguinaldo, vacation and premium provisions take the table row of the year of
    ''' service in progress (a worker hired in June 2019 is in his fifth year at the end of March 2024); and a listed key
    ''' counts only as a whole entry of its list, spaces after the commas allowed, so concept 1 is not taken for the
    ''' listed 01 in the 2% payroll tax, the IETU base or social welfare (49).
    ''' </summary>
    <Fact>
    Public Sub RenvotixAndResidencialTakeTheYearOfServiceInProgressAndWholeListedKeys()
        Dim tabla As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            tabla.Columns.Add(columna)
        Next
        tabla.Rows.Add("A", "5", 15, 12, 25)
        tabla.Rows.Add("A", "6", 30, 24, 50)
        GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS").GetField("dbTIPOSINTEGRACION").SetValue(Nothing, tabla)
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #6/1/2019#}
        Dim P As New CLS_PERIODO With {.Categoria = "SEMANAL", .FechaInicial = #3/16/2024#, .FechaFinal = #3/31/2024#}
        gPARAMS02.Conceptos2pSn = "10, 01,"
        gPARAMS02.ConceptosIETU = "10, 01"
        gPARAMS02.ConceptosPrevisionSocial = "10, 01,"
        gPARAMS02._2PorcientoSobreNomina = 0.02
        Try
            For Each F As Object In New Object() {New CLS_RENVOTIX, New CLS_RESIDENCIAL}
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM SEPD DPEND AGUI PROAG PVAC PROPV 1 01 2%SN B2%N BIETU 49 EX49", "1 01", "")
                C.Item("DNOM").Total = 15

                F.c_AGUI_PROVISION_AGUINALDO_(T, P, C)
                F.c_PROAG_PROVISION_AGUINALDO_(T, P, C)
                F.c_PVAC_PROVISION_VACACIONES_(T, P, C)
                F.c_PROPV_PROVISION_PRIMA_VACACIONES_(T, P, C)

                ' 15 days x 15 / 365 x 365; 12 days; 12 days x 25%.
                Assert.Equal(225.0, C.Item("AGUI").Total, 2)
                Assert.Equal(225.0, C.Item("PROAG").Total, 2)
                Assert.Equal(180.0, C.Item("PVAC").Total, 2)
                Assert.Equal(45.0, C.Item("PROPV").Total, 2)

                C.Item("1").Total = 1000
                C.Item("01").Total = 500
                F.c_DOS_POR_CIENTO_SN_(New CLS_TRABAJADORc, New CLS_PERIODO, C)
                If TypeOf F Is CLS_RENVOTIX Then
                    F.c_49_PREVISION_SOCIAL_(New CLS_TRABAJADORc, New CLS_PERIODO, C)
                    Assert.Equal(500.0, C.Item("49").Total)
                End If
                Assert.Equal(10.0, C.Item("2%SN").Total, 2)
                Assert.Equal(500.0, C.Item("BIETU").Total)
            Next
        Finally
            ' No stored parameter resets these, so the runs in mode A must not see them.
            gPARAMS02.Conceptos2pSn = ""
            gPARAMS02.ConceptosIETU = ""
            gPARAMS02.ConceptosPrevisionSocial = ""
            gPARAMS02._2PorcientoSobreNomina = 0
        End Try
    End Sub

    ''' <summary>
    ''' RENBERO's settlement (CLS_RENBERO_fin): an indemnity given in months pays 30 days a month, at the daily wage
    ''' or, for F05, at the rate in Cap3; an F03 indemnity pays 20 days a year; the aguinaldo runs over the leave year;
    ''' the savings box pays the balance of its deduction 64.
    ''' </summary>
    <Fact>
    Public Sub RenberoSettlementPaysIndemnityMonthsTwentyDaysAYearTheLeaveYearsBonusAndTheSavingsBox()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_RENBERO_fin
        For Each clave As String In {"F01", "F05"}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("32", "32", "")
            C.Item("32").Cap3 = 400
            F.p_32_Indemnizacion(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO, C, New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = clave, .IndemnizacionMeses = 3})
            Assert.Equal(90.0, C.Item("32").Cap1)
            Assert.Equal(36000.0, C.Item("32").Total)
        Next

        Dim T As New CLS_TRABAJADORc With {.Clave = "9066", .SueldoDiario = 365, .Antiguedad = 2, .PrestacionAguinaldo = 15}
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 32A 49Y", "30 32A 49Y", "")
        F.p_32A_INDEMNIZACION_20_DIAS_AÑO_(T, New CLS_PERIODO, A, New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F03", .AntiguedadDias = 20})
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, A, Conceptos("EX30", "", ""),
                                   New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = #1/1/2020#, .FechaBaja = #12/31/2023#})
        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
        F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, A, Nothing, S)

        ' The type's 20 days a year for 2 years; the whole of 2023 gives the 15 bonus days, 3000 of them exempt.
        Assert.Equal(40.0, A.Item("32A").Cap1)
        Assert.Equal(14600.0, A.Item("32A").Total)
        Assert.Equal(15.0, A.Item("30").Cap1, 6)
        Assert.Equal(5475.0, A.Item("30").Total, 6)
        Assert.Equal(3000.0, A.Item("30").Exento)
        Assert.Equal(1500.0, A.Item("49Y").Total)
    End Sub

    ''' <summary>
    ''' RENBERO: paid leave days captured are paid as when counted; fixed overtime takes no negative exemption when
    ''' concepts 10, 17 and 18 already spent the five-day cap; a premium of 0 takes no exemption.
    ''' </summary>
    <Fact>
    Public Sub RenberoPaysCapturedLeaveAndNeverExemptsBelowZeroOrANoPremium()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400}
        Dim F As New CLS_RENBERO
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC 10 EX10 17 18 10C EXEN 20 20A 21 EX21", "02I 10 17 18 10C 20 20A 21", "")
        C.Item("02I").Capturado = True
        C.Item("02I").Cap1 = 2
        C.Item("10").Exento = 600
        C.Item("10C").Capturado = True
        C.Item("10C").Cap1 = 9

        F.p_02I_PermisoCSueldo(T, New CLS_PERIODO, C, Nothing, Nothing, Nothing)
        F.p_10C_HORAS_EXTRAS_FIJAS_(T, New CLS_PERIODO, C, Nothing)
        F.p_21_PRIMA_VACACIONAL_PROPORCIONAL_(T, New CLS_PERIODO, C, Nothing)

        Assert.Equal(800.0, C.Item("02I").Total)
        ' 9 units of 400 / 7 x 2, all taxable.
        Assert.Equal(0.0, C.Item("10C").Exento)
        Assert.Equal(C.Item("10C").Total, C.Item("10C").Gravado)
        Assert.Equal(0.0, C.Item("21").Gravado)
        Assert.Equal(0.0, C.Item("EX21").Total)
        Assert.Equal(0.0, C.Item("EXEN").Total)
    End Sub

    ''' <summary>
    ''' RENBERO: key 1 is not in the 2% payroll tax or IETU lists "21,"; the vacation provision looks up the
    ''' completed years plus one (a December hire is in year 1 the next January: 12 days, not 14, by 15 days at 400);
    ''' the anniversary falls on its own day.
    ''' </summary>
    <Fact>
    Public Sub RenberoMatchesWholeKeysAndCountsCompletedYears()
        Dim dosPorCiento As String = gPARAMS02.Conceptos2pSn, ietu As String = gPARAMS02.ConceptosIETU
        gPARAMS02.Conceptos2pSn = "21,"
        gPARAMS02.ConceptosIETU = "21,"
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("1 2%SN B2%N BIETU PVAC DNOM DPEND", "1", "")
        C.Item("1").Total = 100
        C.Item("DNOM").Total = 15
        Dim F As New CLS_RENBERO
        F.c_DOS_POR_CIENTO_SN_(New CLS_TRABAJADORc, New CLS_PERIODO, C)
        gPARAMS02.Conceptos2pSn = dosPorCiento
        gPARAMS02.ConceptosIETU = ietu
        Assert.Equal(0.0, C.Item("B2%N").Total)
        Assert.Equal(0.0, C.Item("BIETU").Total)

        Dim tipos As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_vacaciones", "porcentaje_prima"}
            tipos.Columns.Add(columna)
        Next
        tipos.Rows.Add("S", "1", "12", "25")
        tipos.Rows.Add("S", "2", "14", "25")
        Dim campo = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS").GetField("dbTIPOSINTEGRACION")
        Dim antes As Object = campo.GetValue(Nothing)
        campo.SetValue(Nothing, tipos)
        Try
            Dim T As New CLS_TRABAJADORc With {.SueldoDiario = 400, .TipoTrabajador = "S", .FechaIngreso = New Date(2023, 12, 15)}
            F.c_PVAC_PROVISION_VACACIONES_(T, New CLS_PERIODO With {.FechaInicial = New Date(2024, 1, 1), .FechaFinal = New Date(2024, 1, 15), .Categoria = "QUINCENAL"}, C)
            Assert.Equal(197.26, C.Item("PVAC").Total, 2)
        Finally
            campo.SetValue(Nothing, antes)
        End Try

        Assert.Equal(Date.Today, F.fnUltimoAniversario(Date.Today.AddYears(-4)))
    End Sub

    ''' <summary>
    ''' RENBERO, RENBERO_CV and RENBERO_031: company 005's branch 005 takes its category S union dues once a month,
    ''' in the period that closes it, while its other branches take them every period.
    ''' </summary>
    <Fact>
    Public Sub RenberoFamilyChargesBranch005sUnionDuesAtMonthEnd()
        gPARAMS02.CuotaSindicalMonto = 100
        Try
            For Each F As Object In New Object() {New CLS_RENBERO, New CLS_RENBERO_CV, New CLS_RENBERO_031}
                For Each Caso As Object() In New Object() {New Object() {"005", False, 0.0}, New Object() {"005", True, 100.0}, New Object() {"001", False, 100.0}}
                    Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("58 DNOM DVAC DPEND", "", "58")
                    Dim T As New CLS_TRABAJADORc With {.ClaveCompania = "005", .ClaveSucursal = Caso(0), .CategoriaFactor = "S", .TipoTrabajador = ""}
                    F.d_58_CUOTA_SINDICAL_(T, New CLS_PERIODO With {.MesFin = Caso(1)}, C, Conceptos("58", "", "58"))
                    Assert.Equal(CDbl(Caso(2)), C.Item("58").Total)
                Next
            Next
        Finally
            gPARAMS02.CuotaSindicalMonto = 0
        End Try
    End Sub
    ''' <summary>
    ''' RESIDENCIAL: each week of overtime has its own exempt cap (5 minimum wages of 100), so a second week of 9
    ''' double hours is as exempt as the first; and with PagoVigencia NO the seventh day is a sixth of the payroll days,
    ''' not of the days in force.
    ''' </summary>
    <Fact>
    Public Sub ResidencialGivesEachOvertimeWeekItsCapAndTheSeventhDayThePayrollDays()
        ConTablas(
            Sub()
                gPARAMS02.UMA_Diario = 100
                gPARAMS02.SalarioMinimoDf = 100
                gPARAMS02.PagoVigencia = "NO"
                Dim F As New CLS_RESIDENCIAL
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 PGR1 EXEN", "10 11 17 18", "")
                Dim H As New CLS_TIEMPoEXTRA_COLLECTION
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 9})
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 9})
                F.p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .ClaveSucursal = "1"}, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)

                ' Each week: 9 hours at 400 / 8 x 2 = 900, half of it exempt.
                Assert.Equal(1800.0, C.Item("10").Total)
                Assert.Equal(900.0, C.Item("EX10").Total)
                Assert.Equal(900.0, C.Item("10").Gravado)

                Dim S As CLS_COLLECTION_CONCEPTOS = Conceptos("SEPD DNOM DVIG DAUS DIASF DINCAP DIASM DIAST DIASO DIASP DIASR DIASS DIASC DDESC DIASX DVAC", "", "")
                S.Item("DNOM").Total = 6
                S.Item("DVIG").Total = 3
                F.c_SEPD_SeptimoDia(New CLS_TRABAJADORc With {.Clave = "1001"}, New CLS_PERIODO, S)
                Assert.Equal(1.0, S.Item("SEPD").Total)
            End Sub)
    End Sub

    ''' <summary>
    ''' RESIDENCIAL: with proportional premiums a captured premium of 20 days (20 x 400 x 25% = 2000) is exempt
    ''' only up to 15 minimum wages of 100; and a weekly payroll in the month's second week projects the month's base from
    ''' the month's pay over the month's days, so a week paid as the week before is taxed as that week alone.
    ''' </summary>
    <Fact>
    Public Sub ResidencialCapsACapturedPremiumAndTaxesASecondWeekOnTheMonthsDays()
        Dim tipo As String = gPARAMS02.TipoPrimaVacacional
        Dim dias As Double = gPARAMS02.DiasProyecta
        Try
            ConTablas(
                Sub()
                    gPARAMS02.SalarioMinimoDf = 100
                    gPARAMS02.TipoPrimaVacacional = "P"
                    Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN 20 20A", "21 20 20A", "")
                    V.Item("21").Capturado = True
                    V.Item("21").Cap1 = 20
                    Call New CLS_RESIDENCIAL().p_21_PRIMA_VACACIONAL_(New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .ClaveSucursal = "1", .f_pvaca = 25}, New CLS_PERIODO, V, Nothing)
                    Assert.Equal(2000.0, V.Item("21").Total)
                    Assert.Equal(1500.0, V.Item("21").Exento)
                    Assert.Equal(500.0, V.Item("21").Gravado)
                End Sub)

            gPARAMS02.DiasProyecta = 30.4
            Dim Impuesto As New List(Of Double)
            For Each acumulado As Double In {0, 2800}
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG SEPD DPEND DVAC DIASC PGR1 IMP1 SUBS CRED 51 51A 800", "", "")
                Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG DPEND DVAC PGR1 IMP1 CRED", "", "")
                C.Item("DVIG").Total = 7
                C.Item("PGR1").Total = 2800
                A.Item("DVIG").AcumuladoMensual = If(acumulado = 0, 0, 7)
                A.Item("PGR1").AcumuladoMensual = acumulado
                Call New CLS_RESIDENCIAL().d_51_ISPT_(New CLS_TRABAJADORc With {.Clave = "1001"}, New CLS_PERIODO, C, A)
                Impuesto.Add(C.Item("IMP1").Total)
            Next
            Assert.NotEqual(0.0, Impuesto(0))
            Assert.Equal(Impuesto(0), Impuesto(1), 6)
        Finally
            gPARAMS02.TipoPrimaVacacional = tipo
            gPARAMS02.DiasProyecta = dias
        End Try
    End Sub
    ''' <summary>
    ''' ROYAL: triple hours captured in 11 are paid once over two weeks; a week marked truncated pays its earlier
    ''' hours (nine double with their exempt half, three triple) and its earlier rest day; a holiday amount captured in
    ''' 17 is taxed once, whatever the weeks.
    ''' </summary>
    <Fact>
    Public Sub RoyalOvertimePaysCapturedTripleHoursOnceAndTruncatedWeeksFromTheirEarlierHours()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 BIMS", "10 11 17 18", "")
        C.Item("11").Capturado = True
        C.Item("11").Cap1 = 2
        C.Item("17").Cap2 = 500
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 4})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 4})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 3, .IsSemanaTrunca = True, .HorasExtraActuales = 5, .HorasExtraAnteriores = 12, .DescansoAnteriores = 1})

        Call New CLS_ROYAL().p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO, C, H)

        ' 4 + 4 + 9 hours at 400 / 8 x 2, half exempt; 2 captured and 3 earlier triple hours at 150.
        Assert.Equal(1700.0, C.Item("10").Total)
        Assert.Equal(850.0, C.Item("10").Exento)
        Assert.Equal(850.0, C.Item("10").Gravado)
        Assert.Equal(750.0, C.Item("11").Total)
        Assert.Equal(500.0, C.Item("17").Gravado)
        ' The rest day pays 800, half of it exempt.
        Assert.Equal(800.0, C.Item("18").Total)
        Assert.Equal(400.0, C.Item("18").Exento)
    End Sub

    ''' <summary>
    ''' ROYAL: a fixed Infonavit credit granted late in the period with more absences since than days charges
    ''' nothing; the savings box loan keeps what is left of each of its loans; the 2% payroll tax list, typed with
    ''' spaces, takes a key only as a whole entry; and the provisions of a worker hired in December take year 1 the
    ''' next January.
    ''' </summary>
    <Fact>
    Public Sub RoyalChargesNoNegativeCreditKeepsEveryLoansBalanceAndTakesWholeKeysAndYears()
        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Campos As String() = {"gdtFALTAS", "gdtINCAPACIDADES", "dbTIPOSINTEGRACION"}
        Dim Antes As Object() = Array.ConvertAll(Campos, Function(c) Tablas.GetField(c).GetValue(Nothing))
        Dim Faltas As New DataTable
        For Each columna As String In {"cve146", "fha194", "tipo"}
            Faltas.Columns.Add(columna)
        Next
        For Each dia As String In {"14/01/2024", "15/01/2024", "15/01/2024"}
            Faltas.Rows.Add("1001", dia, "F")
        Next
        Dim Incapacidades As New DataTable
        Incapacidades.Columns.Add("CLAVE_TRABAJADOR")
        Incapacidades.Columns.Add("fecha")
        Dim Tipos As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_vacaciones"}
            Tipos.Columns.Add(columna)
        Next
        Tipos.Rows.Add("S", "1", "12")
        Tipos.Rows.Add("S", "2", "14")
        Dim Lista As String = gPARAMS02.Conceptos2pSn
        Dim P As New CLS_PERIODO With {.FechaInicial = New Date(2024, 1, 1), .FechaFinal = New Date(2024, 1, 15), .FechaCorteFinal = New Date(2024, 1, 15), .Dias_Bim = 60}
        Dim F As New CLS_ROYAL
        Try
            Tablas.GetField("gdtFALTAS").SetValue(Nothing, Faltas)
            Tablas.GetField("gdtINCAPACIDADES").SetValue(Nothing, Incapacidades)
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Tipos)
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("56 DVIG DPEND DVAC DPXP 63 PVAC 1 11 2%SN", "1 11", "56 63")
            F.d_56_CREDITO_INFONAVIT_(New CLS_TRABAJADORc With {.Clave = "1001", .TipoCredito = 2, .ValorCredito = 900, .FechaOtorgamiento = New Date(2024, 1, 14)}, P, C, Nothing)
            ' 2 days from the 14th, 3 absences since.
            Assert.Equal(0.0, C.Item("56").Total)

            Dim S As New CLS_SALDOS_COLLECTION
            S.Add(New CLS_SALDOS With {.ClaveConcepto = "63", .Saldo = 1000, .Descuento = 200})
            S.Add(New CLS_SALDOS With {.ClaveConcepto = "63", .Saldo = 500, .Descuento = 100})
            F.d_63_PRESTAMO_CAJA_AHORRO_(New CLS_TRABAJADORc, P, C, S)
            Assert.Equal(300.0, C.Item("63").Total)
            Assert.Equal(1200.0, C.Item("63").Saldo)

            gPARAMS02.Conceptos2pSn = "5, 11,"
            gPARAMS02._2PorcientoSobreNomina = 0.02
            C.Item("1").Total = 1000
            C.Item("11").Total = 500
            F.c_DOS_POR_CIENTO_SN_(New CLS_TRABAJADORc, P, C)
            Assert.Equal(10.0, C.Item("2%SN").Total, 6)

            C.Item("DVIG").Total = 15
            F.c_PVAC_PROVISION_VACACIONES_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .TipoTrabajador = "S", .FechaIngreso = New Date(2023, 12, 15)}, P, C)
            ' 12 days a year, by 15 days at 400.
            Assert.Equal(197.26, C.Item("PVAC").Total, 2)
        Finally
            gPARAMS02.Conceptos2pSn = Lista
            For i As Integer = 0 To Campos.Length - 1
                Tablas.GetField(Campos(i)).SetValue(Nothing, Antes(i))
            Next
        End Try
    End Sub

    ''' <summary>
    ''' ROYAL's settlement (CLS_ROYAL_fin): a settlement run in a later year pays the aguinaldo of the leave year,
    ''' all exempt when it equals what is left of the cap (30 UMA of 100); a rest day's exempt part takes no stale
    ''' holiday exemption; the Sunday premium excludes a worker type only when it is a whole entry of the list.
    ''' </summary>
    <Fact>
    Public Sub RoyalSettlementPaysTheLeaveYearsAguinaldoTheRestDayAndTheSundayPremium()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_ROYAL_fin
        ConTablas(
            Sub()
                Dim T As New CLS_TRABAJADORc With {.Clave = "7777", .SueldoDiario = 400, .PrestacionAguinaldo = 15, .ClaveSucursal = "1"}
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30", "30", "")
                C.Item("30").Exento_UMA = True
                Dim Baja As New Date(Date.Today.Year - 1, 12, 31)
                Dim Q As New FINIQUITOS.CLS_FINIQUITO With {.FechaIngreso = New Date(Baja.Year, 10, 20), .FechaBaja = Baja}
                F.p_30_AGUINALDO_(T, New CLS_PERIODO, C, Conceptos("EX30", "", ""), Q)
                ' 73 days of 15 / 365 = 3 days at 400.
                Assert.Equal(1200.0, C.Item("30").Total, 6)

                Dim K As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30", "30", "")
                K.Item("30").Exento_UMA = True
                K.Item("30").Capturado = True
                K.Item("30").Cap1 = 3000
                F.p_30_AGUINALDO_(T, New CLS_PERIODO, K, Conceptos("EX30", "", ""), Q)
                Assert.Equal(3000.0, K.Item("30").Exento)
                Assert.Equal(0.0, K.Item("30").Gravado)
            End Sub)

        Dim H As CLS_COLLECTION_CONCEPTOS = Conceptos("10 11 EX10 17 EX17 18 EX18 PGR1", "10 11 17 18", "")
        H.Item("EX17").Total = 300
        H.Item("18").Capturado = True
        H.Item("18").Cap1 = 1
        F.p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO, H, Nothing)
        ' 2 x 400 for the rest day, half of it exempt, under 5 x 100.
        Assert.Equal(400.0, H.Item("18").Exento)

        Dim Antes As Object() = {gPARAMS02.NoPagaPrimaDominicalTT, gPARAMS02.PrimaDominical}
        gPARAMS02.NoPagaPrimaDominicalTT = ",SA,SB,"
        gPARAMS02.PrimaDominical = 0.25
        Try
            Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("19 EX19 PGR1", "19", "")
            D.Item("19").Cap1 = 2
            F.p_19_PRIMA_DOMINICAL_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .TipoTrabajador = "S", .ClaveDepartamento = "", .ClavePuesto = "",
                                                           .Descanso1 = "", .Descanso2 = ""}, New CLS_PERIODO, D)
            ' 2 Sundays at 400 x 25%, under 2 x 100.
            Assert.Equal(200.0, D.Item("19").Total)
        Finally
            gPARAMS02.NoPagaPrimaDominicalTT = Antes(0)
            gPARAMS02.PrimaDominical = Antes(1)
        End Try
    End Sub

    ''' <summary>
    ''' SYTETIX: a January 2024 run takes the IMSS rates in force at the period's end, not today's (worker's pdt 1%
    ''' of 500 for 15 days, employer's pdp 2%), and a worker hired in December 2023 is in his first year of service for the
    ''' aguinaldo, vacation and premium provisions (15 days of 15, 12 and 12 at 25% over 365, at 365).
    ''' </summary>
    <Fact>
    Public Sub SytetixTakesTheImssRatesOfThePeriodAndTheYearOfService()
        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Campos As Reflection.FieldInfo() = {Tablas.GetField("dbPORCIMSS"), Tablas.GetField("gdtREgPATRONALES"), Tablas.GetField("dbTIPOSINTEGRACION")}
        Dim Antes As Object() = Campos.Select(Function(c) c.GetValue(Nothing)).ToArray()
        Dim Tasas As New DataTable
        Tasas.Columns.Add("FECHA", GetType(Date))
        For Each columna As String In "cpt pdt crpt ivt cvt cvst ivst cfp cpp pdp crpp ivp guard retiro cvp APINF".Split(" "c)
            Tasas.Columns.Add(columna, GetType(Double))
        Next
        Tasas.Rows.Add(#1/1/2024#, 0, 1, 0, 0, 0, 0, 0, 0, 0, 2, 0, 0, 0, 0, 0, 0)
        Tasas.Rows.Add(#6/1/2025#, 0, 3, 0, 0, 0, 0, 0, 0, 0, 4, 0, 0, 0, 0, 0, 0)
        Dim Registros As New DataTable
        Registros.Columns.Add("CLAVE_TRABAJADOR")
        Dim Tipos As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            Tipos.Columns.Add(columna)
        Next
        Tipos.Rows.Add("A", "1", "15", "12", "25")
        Tipos.Rows.Add("A", "2", "30", "24", "50")
        gPARAMS02.SalarioMinimoDf = 100
        Campos(0).SetValue(Nothing, Tasas)
        Campos(1).SetValue(Nothing, Registros)
        Campos(2).SetValue(Nothing, Tipos)
        Try
            Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 365, .SueldoIntegrado = 500, .DiasTrabajados = 15, .TipoTrabajador = "A", .FechaIngreso = #12/15/2023#}
            Dim P As New CLS_PERIODO With {.FechaInicial = #1/1/2024#, .FechaFinal = #1/15/2024#}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("52 52A 50 DVIG DICG DVAC DPEND DINCAP DIASM DIAST DAUS DIPE DPXP 21 30 10 17 18 19 45 PIMSP PROIV PROCV AGUI PVAC PROPV", "", "52 52A")
            C.Item("DVIG").Total = 15
            Dim F As New CLS_SYTETIX
            F.d_52_Imss(T, P, C)
            F.c_PIMSP_ProvisionImss(T, P, C)
            F.c_AGUI_ProvisionAguinaldo(T, P, C)
            F.c_PVAC_ProvisionVacaciones(T, P, C)
            F.c_PROPV_ProvisionPrimaVacaciones(T, P, C)

            Assert.Equal(75.0, C.Item("52").Total, 2)
            Assert.Equal(150.0, C.Item("PIMSP").Total, 2)
            Assert.Equal(225.0, C.Item("AGUI").Total, 2)
            Assert.Equal(180.0, C.Item("PVAC").Total, 2)
            Assert.Equal(45.0, C.Item("PROPV").Total, 2)
        Finally
            For i As Integer = 0 To 2
                Campos(i).SetValue(Nothing, Antes(i))
            Next
        End Try
    End Sub

    ''' <summary>
    ''' SYTETIX: at month end a negative tax balance (51A) is kept for the month's days, accumulated vacation days
    ''' included (10 days worked now, 10 worked and 10 of vacation before: 30 of 30); only the whole listed key 01 pays the
    ''' 2% payroll tax; and a card-paid worker whose payroll is not calculated keeps no card pay.
    ''' </summary>
    <Fact>
    Public Sub SytetixKeepsTheMonthsTaxBalanceMatchesWholeKeysAndClearsAnUncalculatedCardPay()
        Dim dias As Double = gPARAMS02.DiasProyecta
        gPARAMS02.DiasProyecta = 30
        gPARAMS02.Conceptos2pSn = "10, 01,"
        gPARAMS02._2PorcientoSobreNomina = 0.02
        Try
            Dim F As New CLS_SYTETIX
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG DPEND DVAC DIASC SEPD PGR1 PSGR IMP1 SUBS CRED 51 51A 800 PERC DAUS DINCAP", "", "")
            Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG DPEND DVAC DIASC SEPD PGR1 PSGR IMP1 CRED DAUS DINCAP", "", "")
            C.Item("DVIG").Total = 10
            C.Item("PGR1").Total = 1000
            A.Item("DVIG").AcumuladoMensual = 10
            A.Item("DVAC").AcumuladoMensual = 10
            A.Item("PGR1").AcumuladoMensual = 1000
            F.d_51_ISPT_(New CLS_TRABAJADORc With {.Clave = "1001"}, New CLS_PERIODO With {.MesFin = True}, C, A)
            ' 2000 in the month: a tax of 94.57 less a credit of 406.83.
            Assert.Equal(-312.26, C.Item("51A").Total, 2)

            C = Conceptos("1 01 2%SN", "1 01", "")
            C.Item("1").Total = 1000
            C.Item("01").Total = 500
            F.c_DOS_POR_CIENTO_SN_(New CLS_TRABAJADORc, New CLS_PERIODO, C)
            Assert.Equal(10.0, C.Item("2%SN").Total, 2)

            C = Conceptos("CHEQ TARJ TOTA", "", "")
            C.Item("TARJ").Total = 500
            F.ProcesarCalculoNomina(New CLS_TRABAJADORc With {.Clave = "1001", .CalcularNomina = False, .DiasTrabajados = 15, .TipoPago = "TARJETA"},
                                    New CLS_PERIODO, C, New CLS_SALDOS_COLLECTION, New CLS_TIEMPoEXTRA_COLLECTION, Conceptos("01", "", ""))
            Assert.Equal(0.0, C.Item("TARJ").Total)
        Finally
            gPARAMS02.DiasProyecta = dias
            gPARAMS02.Conceptos2pSn = ""
            gPARAMS02._2PorcientoSobreNomina = 0
        End Try
    End Sub

    ''' <summary>
    ''' TALVIVEL: a weekly tax in the month's second week projects the month from the month's pay over the month's
    ''' days; captured paid-leave days are paid, not charged; a weekly worker absent six days has no days in force; the
    ''' anniversary premium is paid when the anniversary of the period's year falls in it, and exempts no more than
    ''' itself; key 1 is not in the 2% payroll tax list "31,"; this year's anniversary counts on its own day.
    ''' </summary>
    <Fact>
    Public Sub TalvivelProjectsTheMonthPaysLeaveAndTheAnniversaryPremiumAndMatchesWholeKeys()
        Dim F As New CLS_TALVIVEL
        Dim dias As Double = gPARAMS02.DiasProyecta
        gPARAMS02.DiasProyecta = 30.4
        Dim Impuesto As New List(Of Double)
        For Each acumulado As Double In {0, 2800}
            Dim I As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG SEPD DPEND DVAC DIASC DAUS PGR1 IMP1 SUBS CRED 51 51A 800", "", "")
            Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG DPEND DVAC PGR1 IMP1 CRED", "", "")
            I.Item("DVIG").Total = 7
            I.Item("PGR1").Total = 2800
            A.Item("DVIG").AcumuladoMensual = If(acumulado = 0, 0, 7)
            A.Item("PGR1").AcumuladoMensual = acumulado
            F.d_51_ISPT_(New CLS_TRABAJADORc With {.Clave = "1001"}, New CLS_PERIODO, I, A)
            Impuesto.Add(I.Item("IMP1").Total)
        Next
        gPARAMS02.DiasProyecta = dias
        Assert.NotEqual(0.0, Impuesto(0))
        Assert.Equal(Impuesto(0), Impuesto(1), 6)

        ConTablas(
            Sub()
                Dim vigencia As String = gPARAMS02.PagoVigencia, dosPorCiento As String = gPARAMS02.Conceptos2pSn
                gPARAMS02.PagoVigencia = "NO"
                gPARAMS02.Conceptos2pSn = "31,"
                Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .ClaveSucursal = "1", .ClaveTipoNomina = "1", .DiasTrabajados = 7,
                                                   .FechaIngreso = #3/20/2019#, .f_vaca = 12, .f_pvaca = 25}
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC DVIG DVAC DDESC DPXP DIASF DINCAP DIASM DIAST DIASO DIASP DIASR DIASS 21 EX21 PGR1 EXEN 1 2%SN B2%N BIETU", "02I 21 1", "")
                C.Item("02I").Capturado = True
                C.Item("02I").Cap1 = 2
                C.Item("DIASF").Total = 6
                C.Item("1").Total = 100
                Try
                    F.p_02I_PermisoCSueldo(T, New CLS_PERIODO, C, Nothing, Nothing, Nothing)
                    F.c_DVIG_DiasTrabajados(T, New CLS_PERIODO, C)
                    F.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(T, New CLS_PERIODO With {.FechaInicial = #3/16/2024#, .FechaFinal = #3/31/2024#}, C, Nothing)
                    F.c_DOS_POR_CIENTO_SN_(T, New CLS_PERIODO, C)
                Finally
                    gPARAMS02.PagoVigencia = vigencia
                    gPARAMS02.Conceptos2pSn = dosPorCiento
                End Try

                Assert.Equal(800.0, C.Item("02I").Total)
                Assert.Equal(0.0, C.Item("DVIG").Total)
                ' 12 days at 400 and 25%, under the cap of 15 minimum wages (1500).
                Assert.Equal(1200.0, C.Item("21").Total)
                Assert.Equal(1200.0, C.Item("21").Exento)
                Assert.Equal(0.0, C.Item("21").Gravado)
                Assert.Equal(0.0, C.Item("B2%N").Total)
            End Sub)

        Assert.Equal(Date.Today, F.fnUltimoAniversario(Date.Today.AddYears(-4)))
    End Sub

    ''' <summary>
    ''' TALVIVEL's and TELBEREN's settlements: the proportional aguinaldo runs over the leave year (all of 2023 gives
    ''' the 15 days, 3000 of them exempt); TALVIVEL's indemnity given in months pays 30 days a month, at the daily wage or,
    ''' for F05, at the rate in Cap3, and its savings box pays the balance of deduction 64.
    ''' </summary>
    <Fact>
    Public Sub TalvivelAndTelberenSettlementsPayTheLeaveYearsAguinaldoIndemnityMonthsAndTheSavingsBox()
        ConTablas(
            Sub()
                Dim T As New CLS_TRABAJADORc With {.Clave = "9066", .SueldoDiario = 365, .ClaveSucursal = "1", .PrestacionAguinaldo = 15,
                                                   .FechaIngreso = #1/1/2020#, .FechaBaja = #12/31/2023#}
                For Each F As Object In New Object() {New CLS_TALVIVEL_fin, New CLS_TELBEREN}
                    Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 PGR2", "30", "")
                    F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, A, Conceptos("EX30", "", ""))
                    Assert.Equal(15.0, A.Item("30").Cap1, 6)
                    Assert.Equal(5475.0, A.Item("30").Total, 6)
                    Assert.Equal(3000.0, A.Item("30").Exento)
                Next
            End Sub)

        Dim Fin As New CLS_TALVIVEL_fin
        For Each clave As String In {"F01", "F05"}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("32", "32", "")
            C.Item("32").Cap3 = 400
            Fin.p_32_Indemnizacion(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO, C,
                                   New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = clave, .IndemnizacionMeses = 3, .AntiguedadMeses = 40})
            Assert.Equal(90.0, C.Item("32").Cap1)
            Assert.Equal(36000.0, C.Item("32").Total)
        Next
        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
        Dim Y As CLS_COLLECTION_CONCEPTOS = Conceptos("49Y", "49Y", "")
        Fin.p_49Y_LiquidacionCajaAhorro(New CLS_TRABAJADORc, New CLS_PERIODO, Y, Nothing, S)
        Assert.Equal(1500.0, Y.Item("49Y").Total)
    End Sub

    ''' <summary>
    ''' TELBEREN: the vouchers' exempt and taxable split sits on 45 (1000 of vouchers under the 100 a day for 15 days
    ''' are all exempt); key 1 is not in the 2% payroll tax list "21,"; the anniversary premium is paid when the anniversary
    ''' of the period's year falls in it (the fifth year: 12 days at 400 and 25%).
    ''' </summary>
    <Fact>
    Public Sub TelberenSplitsTheVouchersOn45MatchesWholeKeysAndPaysTheAnniversaryPremiumOfThePeriodsYear()
        Dim F As New CLS_TELBEREN
        Dim tabla As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_vacaciones", "porcentaje_prima"}
            tabla.Columns.Add(columna)
        Next
        tabla.Rows.Add("A", "5", 12, 25)
        Dim campo = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS").GetField("dbTIPOSINTEGRACION")
        Dim antes As Object = campo.GetValue(Nothing)
        ConTablas(
            Sub()
                Dim dosPorCiento As String = gPARAMS02.Conceptos2pSn, factor As Double = gPARAMS02._2PorcientoSobreNomina
                gPARAMS02.Conceptos2pSn = "21,"
                gPARAMS02._2PorcientoSobreNomina = 0.02
                campo.SetValue(Nothing, tabla)
                Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .ClaveSucursal = "1", .TipoTrabajador = "A", .FechaIngreso = #3/20/2019#}
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG DVAC 45 49 EX49 EXEN PGR1 1 2%SN 21 EX21", "45 1 21", "")
                C.Item("DVIG").Total = 15
                C.Item("45").Capturado = True
                C.Item("45").Cap1 = 1000
                C.Item("1").Total = 100
                Try
                    F.p_45_ValesDespensa(T, New CLS_PERIODO, C, Nothing, Nothing, Nothing)
                    F.c_DOS_POR_CIENTO_SN_(T, New CLS_PERIODO, C)
                    F.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(T, New CLS_PERIODO With {.FechaInicial = #3/16/2024#, .FechaFinal = #3/31/2024#}, C, Nothing)
                Finally
                    gPARAMS02.Conceptos2pSn = dosPorCiento
                    gPARAMS02._2PorcientoSobreNomina = factor
                    campo.SetValue(Nothing, antes)
                End Try

                Assert.Equal(1000.0, C.Item("45").Exento)
                Assert.Equal(0.0, C.Item("45").Gravado)
                Assert.Equal(0.0, C.Item("2%SN").Total)
                Assert.Equal(1200.0, C.Item("21").Total)
            End Sub)
    End Sub

    ''' <summary>
    ''' SYVILIA: overtime given in two rows of one week is one week, so its exempt ceiling is 5 minimum wages once
    ''' (500 of 100), and the rest day only gets what double hours left of it; captured triple hours stay as captured;
    ''' vacations add their own sixth to the seventh day once; the fund loan deduction takes its own capture; the
    ''' aguinaldo provisions take the year of service in progress; and a settlement's rest day is not cut by an EX17 left
    ''' from an earlier run.
    ''' </summary>
    <Fact>
    Public Sub SyviliaSharesOneWeeksExemptCeilingAndPaysVacationsAndProvisionsOnce()
        ConTablas(
            Sub()
                gPARAMS02.SalarioMinimoDf = 100
                Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .ClaveSucursal = "1", .TipoTrabajador = "A", .FechaIngreso = #6/1/2019#}
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 BIMS 17 EX17 18 EX18 PGR1 EXEN", "10 11 17 18", "")
                C.Item("11").Cap1 = 2
                Dim H As New CLS_TIEMPoEXTRA_COLLECTION
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 9, .DescansoActuales = 1})
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 9})
                Call New CLS_SYVILIA().p_10_HORAS_EXTRAS_(T, New CLS_PERIODO, C, H)
                ' 18 hours at 400 / 8 x 2 = 1800, 500 exempt; the rest day 800, nothing left exempt; 2 triple hours 300.
                Assert.Equal(1800.0, C.Item("10").Total)
                Assert.Equal(500.0, C.Item("EX10").Total)
                Assert.Equal(0.0, C.Item("EX18").Total)
                Assert.Equal(500.0, C.Item("EXEN").Total)
                Assert.Equal(2.0, C.Item("11").Cap1)
                Assert.Equal(300.0, C.Item("11").Total)

                Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("02 DVAC SEPD 20 PGR1 62 63", "02 20", "62")
                V.Item("02").Cap1 = 2
                V.Item("02").Total = 800
                V.Item("DVAC").Total = 6
                V.Item("62").Cap1 = 250
                V.Item("63").Cap1 = 99
                Call New CLS_SYVILIA().p_20_VACACIONES_(T, New CLS_PERIODO, V)
                Call New CLS_SYVILIA().d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(T, New CLS_PERIODO, V, New CLS_SALDOS_COLLECTION)
                Assert.Equal(3.0, V.Item("02").Cap1)
                Assert.Equal(1200.0, V.Item("02").Total)
                Assert.Equal(1.0, V.Item("SEPD").Total)
                Assert.Equal(250.0, V.Item("62").Total)

                Dim tabla As New DataTable
                For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo"}
                    tabla.Columns.Add(columna)
                Next
                tabla.Rows.Add("A", "5", 15)
                tabla.Rows.Add("A", "6", 30)
                GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS").GetField("dbTIPOSINTEGRACION").SetValue(Nothing, tabla)
                Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG DVAC DPEND AGUI PROAG", "", "")
                A.Item("DVIG").Total = 15
                T.SueldoDiario = 365
                Dim P As New CLS_PERIODO With {.FechaInicial = #3/16/2024#, .FechaFinal = #3/31/2024#}
                Call New CLS_SYVILIA().c_AGUI_PROVISION_AGUINALDO_(T, P, A)
                Call New CLS_SYVILIA().c_PROAG_PROVISION_AGUINALDO_(T, P, A)
                ' Fifth year of service: 15 days x 15 / 365 x 365.
                Assert.Equal(225.0, A.Item("AGUI").Total, 2)
                Assert.Equal(225.0, A.Item("PROAG").Total, 2)

                Dim Q As CLS_COLLECTION_CONCEPTOS = Conceptos("10 11 17 EX10 EX17 18 EX18 PGR1", "10 11 17 18", "")
                For Each clave As String In {"10", "18"}
                    Q.Item(clave).Capturado = True
                Next
                Q.Item("10").Cap1 = 8
                Q.Item("18").Cap1 = 1
                Q.Item("EX17").Total = 300
                T.SueldoDiario = 400
                Call New CLS_SYVILIA_fin().p_10_HORAS_EXTRAS_FIN(T, New CLS_PERIODO, Q, New CLS_TIEMPoEXTRA_COLLECTION)
                ' 8 hours 800, 400 exempt; the rest day 800 gets the 100 left of 500.
                Assert.Equal(400.0, Q.Item("EX10").Total)
                Assert.Equal(100.0, Q.Item("18").Exento)
                Assert.Equal(100.0, Q.Item("EX18").Total)
            End Sub)
    End Sub

    ''' <summary>
    ''' TALVITIA: captured paid-leave days are paid at the daily wage, as the DIASC days are; a proportional
    ''' vacation premium of nothing exempts nothing; the company's fund refund adds its exempt part to the worker's in EX44;
    ''' and social welfare (49) takes a key only as a whole entry of its list, so 4 is not taken for the listed 14.
    ''' </summary>
    <Fact>
    Public Sub TalvitiaPaysCapturedLeaveExemptsNoEmptyPremiumAndKeepsBothRefundsExempt()
        gPARAMS02.SalarioMinimoDf = 100
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .f_pvaca = 25}
        Dim F As New CLS_TALVITIA
        Dim L As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC", "02I", "")
        L.Item("02I").Capturado = True
        L.Item("02I").Cap1 = 2
        F.p_02I_PermisoCSueldo(T, New CLS_PERIODO, L, Nothing, Nothing, Nothing)
        Assert.Equal(800.0, L.Item("02I").Total)
        Assert.Equal(2.0, L.Item("DIASC").Total)

        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 PGR1 EXEN 42 44 44A EX44 4 14 49 EX49", "20 20A 21 44 44A 4 14", "")
        F.p_21_PRIMA_VACACIONAL_PROPORCIONAL_(T, New CLS_PERIODO, C, Nothing)
        Assert.Equal(0.0, C.Item("EX21").Total)
        Assert.Equal(0.0, C.Item("21").Gravado)
        Assert.Equal(0.0, C.Item("EXEN").Total)

        C.Item("44").Capturado = True
        C.Item("44").Cap1 = 1000
        C.Item("44A").Capturado = True
        C.Item("44A").Cap1 = 500
        F.p_44_DevolucionFondoAhorroTrabajador(T, New CLS_PERIODO, C, Nothing, New CLS_SALDOS_COLLECTION, Nothing)
        F.p_44A_DevolucionFondoAhorroEmpresa(T, New CLS_PERIODO, C, Nothing, New CLS_SALDOS_COLLECTION, Nothing)
        Assert.Equal(1500.0, C.Item("EX44").Total)

        C.Item("4").Total = 100
        C.Item("14").Total = 200
        gPARAMS02.ConceptosPrevisionSocial = "10, 14,"
        Try
            F.c_49_PREVISION_SOCIAL_(T, New CLS_PERIODO, C)
            Assert.Equal(200.0, C.Item("49").Total)
        Finally
            gPARAMS02.ConceptosPrevisionSocial = ""
        End Try
    End Sub

    ''' <summary>
    ''' TALVITIA's settlement (CLS_TALVITIA_fin): run in a later year than the leave it pays the aguinaldo of the leave
    ''' year (20 October to 31 December, 73 days of 15 / 365 at 400); an aguinaldo equal to the exempt cap (30 minimum
    ''' wages of 100) is wholly exempt; F03 pays 20 days for each of 5 years; the savings box pays the balance of 64.
    ''' </summary>
    <Fact>
    Public Sub TalvitiaSettlementPaysTheLeaveYearsAguinaldoTwentyDaysAYearAndTheSavingsBox()
        ConTablas(
            Sub()
                gPARAMS02.SalarioMinimoDf = 100
                Dim Baja As New Date(Date.Today.Year - 1, 12, 31)
                Dim T As New CLS_TRABAJADORc With {.Clave = "7777", .SueldoDiario = 400, .PrestacionAguinaldo = 15, .ClaveSucursal = "1", .Antiguedad = 5,
                                                   .FechaIngreso = New Date(Baja.Year, 10, 20), .FechaBaja = Baja}
                Dim Q As New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F03", .AntiguedadDias = 20, .FechaIngreso = T.FechaIngreso, .FechaBaja = Baja}
                Dim F As New CLS_TALVITIA_fin
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 32A 49Y", "30 32A 49Y", "")
                Dim S As New CLS_SALDOS_COLLECTION
                S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
                F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, C, Conceptos("EX30", "", ""), Q)
                Assert.Equal(3.0, C.Item("30").Cap1, 6)
                Assert.Equal(1200.0, C.Item("30").Total, 6)
                C.Item("30").Capturado = True
                C.Item("30").Cap1 = 3000
                F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, C, Conceptos("EX30", "", ""), Q)
                F.p_32A_INDEMNIZACION_20_DIAS_AÑO_(T, New CLS_PERIODO, C, Q)
                F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, C, Conceptos("49Y", "", ""), S)

                Assert.Equal(3000.0, C.Item("30").Exento)
                Assert.Equal(0.0, C.Item("30").Gravado)
                Assert.Equal(100.0, C.Item("32A").Cap1, 6)
                Assert.Equal(40000.0, C.Item("32A").Total, 6)
                Assert.Equal(1500.0, C.Item("49Y").Total)
            End Sub)
    End Sub

    ''' <summary>
    ''' SOLBENO and SOLRADOR: paid-leave days, left out of the days in force, are paid by 02I at the daily wage
    ''' whether captured as days or taken from DIASC; a week of overtime marked truncated is not paid, each week judged by
    ''' its own flag, and a week given in two rows is paid once; a week's running exempt counts each kind once, so the
    ''' rest day still finds its share of the five-day cap after the doubles and the holiday.
    ''' </summary>
    <Fact>
    Public Sub SolbenoAndSolradorPayPaidLeaveAndEachOvertimeWeekOnce()
        ConTablas(
            Sub()
                gPARAMS02.UMA_Diario = 100
                gPARAMS02.SalarioMinimoDf = 100
                Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .ClaveSucursal = "1"}
                Dim P As New CLS_PERIODO With {.Categoria = "SEMANAL"}
                For Each F As Object In New Object() {New CLS_SOLBENO, New CLS_SOLRADOR}
                    For Each capturado As Boolean In {True, False}
                        Dim L As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC", "02I", "")
                        L.Item("02I").Capturado = capturado
                        L.Item("02I").Cap1 = If(capturado, 2, 0)
                        L.Item("DIASC").Total = If(capturado, 0, 2)
                        F.p_02I_PermisoCSueldo(T, P, L, Nothing, Nothing, Nothing)
                        Assert.Equal(800.0, L.Item("02I").Total)
                    Next

                    Dim Claves As String = "10 EX10 10C 11 17 EX17 18 EX18 PGR1 EXEN"
                    Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos(Claves, "10 10C 11 17 18", "")
                    Dim H As New CLS_TIEMPoEXTRA_COLLECTION
                    H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
                    H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
                    H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
                    F.p_10_HORAS_EXTRAS_(T, P, C, H)
                    ' Week 2 alone, once for its two rows: 6 hours at 400 / 8 x 2 = 600, half of it exempt (under 5 x 100).
                    Assert.Equal(6.0, C.Item("10").Cap1)
                    Assert.Equal(600.0, C.Item("10").Total)
                    Assert.Equal(300.0, C.Item("EX10").Total)

                    ' 3 hours (300, 150 exempt), a quarter holiday (200, 100 exempt) and half a rest day (400): 250 of the cap
                    ' of 500 is spent, so the rest day's half, 200, is exempt.
                    Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos(Claves, "10 10C 11 17 18", "")
                    Dim W As New CLS_TIEMPoEXTRA_COLLECTION
                    W.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3, .FestivoActual = 0.25, .DescansoActuales = 0.5})
                    F.p_10_HORAS_EXTRAS_(T, P, D, W)
                    Assert.Equal(150.0, D.Item("EX10").Total)
                    Assert.Equal(100.0, D.Item("EX17").Total)
                    Assert.Equal(200.0, D.Item("EX18").Total)
                Next
            End Sub)
    End Sub

    ''' <summary>
    ''' SOLBENO and SOLRADOR: a proportional vacation premium of 0 takes no exemption; a captured premium under the
    ''' proportional method is paid as captured and exempt up to 15 minimum wages; the aguinaldo, vacation and premium
    ''' provisions take the table row of the year of service in progress (hired in June 2019, fifth year at the end of
    ''' March 2024); and a listed key counts only as a whole entry, spaces allowed, so concept 1 is not taken for 01.
    ''' </summary>
    <Fact>
    Public Sub SolbenoAndSolradorPremiumsProvisionsAndListsFollowTheirRules()
        Dim tabla As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            tabla.Columns.Add(columna)
        Next
        tabla.Rows.Add("A", "5", 15, 12, 25)
        tabla.Rows.Add("A", "6", 30, 24, 50)
        GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS").GetField("dbTIPOSINTEGRACION").SetValue(Nothing, tabla)
        Dim Tipo As String = gPARAMS02.TipoPrimaVacacional
        ConTablas(
            Sub()
                gPARAMS02.SalarioMinimoDf = 100
                gPARAMS02.Conceptos2pSn = "10, 01,"
                gPARAMS02.ConceptosIETU = "10, 01"
                gPARAMS02.ConceptosPrevisionSocial = "10, 01,"
                gPARAMS02._2PorcientoSobreNomina = 0.02
                gPARAMS02.TipoPrimaVacacional = "P"
                Try
                    Dim Z As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 PGR1 EXEN", "20 20A 21", "")
                    Call New CLS_SOLBENO().p_21_PRIMA_VACACIONAL_PROPORCIONAL_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .f_pvaca = 25}, New CLS_PERIODO, Z, Nothing)
                    Assert.Equal(0.0, Z.Item("EX21").Total)
                    Assert.Equal(0.0, Z.Item("EXEN").Total)

                    Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 PGR1 EXEN", "20 20A 21", "")
                    V.Item("21").Capturado = True
                    V.Item("21").Cap2 = 3000
                    Call New CLS_SOLRADOR().p_21_PRIMA_VACACIONAL_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .f_pvaca = 25, .ClaveSucursal = "1"}, New CLS_PERIODO, V, Nothing)
                    Assert.Equal(3000.0, V.Item("21").Total)
                    Assert.Equal(1500.0, V.Item("21").Exento)
                    Assert.Equal(1500.0, V.Item("21").Gravado)

                    Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #6/1/2019#}
                    Dim P As New CLS_PERIODO With {.Categoria = "SEMANAL", .FechaInicial = #3/16/2024#, .FechaFinal = #3/31/2024#}
                    For Each F As Object In New Object() {New CLS_SOLBENO, New CLS_SOLRADOR}
                        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM SEPD DPEND AGUI PVAC PROPV 1 01 2%SN B2%N BIETU 49 EX49", "1 01", "")
                        C.Item("DNOM").Total = 15
                        F.c_AGUI_PROVISION_AGUINALDO_(T, P, C)
                        F.c_PVAC_PROVISION_VACACIONES_(T, P, C)
                        F.c_PROPV_PROVISION_PRIMA_VACACIONES_(T, P, C)
                        ' 15 days x 15 / 365 x 365; 12 days; 12 days x 25%.
                        Assert.Equal(225.0, C.Item("AGUI").Total, 2)
                        Assert.Equal(180.0, C.Item("PVAC").Total, 2)
                        Assert.Equal(45.0, C.Item("PROPV").Total, 2)

                        C.Item("1").Total = 1000
                        C.Item("01").Total = 500
                        F.c_DOS_POR_CIENTO_SN_(New CLS_TRABAJADORc, New CLS_PERIODO, C)
                        Assert.Equal(10.0, C.Item("2%SN").Total, 2)
                        Assert.Equal(500.0, C.Item("BIETU").Total)
                        If TypeOf F Is CLS_SOLBENO Then
                            F.c_49_PREVISION_SOCIAL_(New CLS_TRABAJADORc, New CLS_PERIODO, C)
                            Assert.Equal(500.0, C.Item("49").Total)
                        End If
                    Next
                Finally
                    ' No stored parameter resets these, so the runs in mode A must not see them.
                    gPARAMS02.Conceptos2pSn = ""
                    gPARAMS02.ConceptosIETU = ""
                    gPARAMS02.ConceptosPrevisionSocial = ""
                    gPARAMS02._2PorcientoSobreNomina = 0
                    gPARAMS02.TipoPrimaVacacional = Tipo
                End Try
            End Sub)
    End Sub

    ''' <summary>
    ''' SOLRADOR: a settlement's indemnity given in months pays 30 days a month, at the daily wage or, for F05, at
    ''' the rate in Cap3; the savings box pays the balance of its deduction 64; and the payroll's grocery vouchers keep
    ''' their exempt part on concept 45.
    ''' </summary>
    <Fact>
    Public Sub SolradorSettlementPaysIndemnityMonthsAndTheSavingsBoxAndTheVouchersKeepTheirSplit()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_SOLRADOR_fin
        Dim T As New CLS_TRABAJADORc With {.Clave = "9068", .SueldoDiario = 400, .Aplica_Uma = "SI"}
        For Each clave As String In {"F01", "F05"}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("32", "32", "")
            C.Item("32").Cap3 = 400
            F.p_32_Indemnizacion(T, New CLS_PERIODO, C, New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = clave, .IndemnizacionMeses = 3, .AntiguedadMeses = 60})
            Assert.Equal(90.0, C.Item("32").Cap1)
            Assert.Equal(36000.0, C.Item("32").Total)
        Next

        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("49Y", "49Y", "")
        F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, A, Nothing, S)
        Assert.Equal(1500.0, A.Item("49Y").Total)

        ' 900 captured, under 15.2 x 100 and under 100 x 10 days: all of it exempt.
        Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("45 49 EX49 EXEN PGR1 DVIG DVAC DIASC DAUS", "45 49", "")
        V.Item("DVIG").Total = 10
        V.Item("45").Capturado = True
        V.Item("45").Cap1 = 900
        F.p_45_ValesDespensa(T, New CLS_PERIODO, V, Nothing, Nothing, Nothing)
        Assert.Equal(900.0, V.Item("45").Exento)
        Assert.Equal(0.0, V.Item("45").Gravado)
        Assert.Equal(0.0, V.Item("49").Exento)
    End Sub

    ''' <summary>
    ''' RSA's settlement (CLS_RSA_fin): the proportional aguinaldo runs from 1 January of the leave year, whatever
    ''' today's year; an indemnity given in months pays 30 days a month; the savings box pays the balance of its deduction
    ''' 64.
    ''' </summary>
    <Fact>
    Public Sub RsaSettlementPaysTheLeaveYearsAguinaldoIndemnityMonthsAndSavingsBox()
        ConTablas(
            Sub()
                Dim Baja As New Date(Date.Today.Year - 1, 12, 31)
                Dim T As New CLS_TRABAJADORc With {.Clave = "7777", .SueldoDiario = 400, .PrestacionAguinaldo = 15, .ClaveSucursal = "1",
                                                   .FechaIngreso = New Date(Baja.Year, 10, 20), .FechaBaja = Baja}
                Dim F As New CLS_RSA_fin
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 32 49Y PGR2", "30 32 49Y", "")
                F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, C, Conceptos("EX30", "", ""))
                ' 73 days of 15 / 365 = 3 days at 400.
                Assert.Equal(1200.0, C.Item("30").Total, 6)

                F.p_32_Indemnizacion(T, New CLS_PERIODO, C, New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .IndemnizacionMeses = 3})
                Assert.Equal(90.0, C.Item("32").Cap1)
                Assert.Equal(36000.0, C.Item("32").Total)

                Dim S As New CLS_SALDOS_COLLECTION
                S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
                F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, C, Conceptos("49Y", "", ""), S)
                Assert.Equal(1500.0, C.Item("49Y").Total)
            End Sub)
    End Sub

    ''' <summary>
    ''' SELTERA's settlement (CLS_SELTERA_fin): the aguinaldo runs from 1 January of the leave year and one equal to
    ''' the exempt cap (30 minimum wages of 100) is wholly exempt; an indemnity given in months pays 30 days a month; the
    ''' savings box pays the balance of 64; a captured vacation premium under the cap of 15 minimum wages is all exempt.
    ''' </summary>
    <Fact>
    Public Sub SelteraSettlementPaysTheLeaveYearsAguinaldoIndemnityMonthsSavingsBoxAndExemptPremium()
        gPARAMS02.SalarioMinimoDf = 100
        Dim Baja As New Date(Date.Today.Year - 1, 12, 31)
        Dim T As New CLS_TRABAJADORc With {.Clave = "7777", .SueldoDiario = 400, .PrestacionAguinaldo = 15,
                                           .FechaIngreso = New Date(Baja.Year, 10, 20), .FechaBaja = Baja}
        Dim Fin As New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = T.FechaIngreso, .FechaBaja = Baja, .IndemnizacionMeses = 3}
        Dim F As New CLS_SELTERA_fin
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 30 EX30 32 49Y PGR1 EXEN", "21 30 32 49Y", "")
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, C, Conceptos("EX30", "", ""), Fin)
        Assert.Equal(1200.0, C.Item("30").Total, 6)

        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30", "30", "")
        A.Item("30").Capturado = True
        A.Item("30").Cap1 = 3000
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, A, Conceptos("EX30", "", ""), Fin)
        Assert.Equal(3000.0, A.Item("30").Exento)
        Assert.Equal(0.0, A.Item("30").Gravado)

        F.p_32_Indemnizacion(T, New CLS_PERIODO, C, Fin)
        Assert.Equal(36000.0, C.Item("32").Total)

        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
        F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, C, Conceptos("49Y", "", ""), S)
        Assert.Equal(1500.0, C.Item("49Y").Total)

        ' 2 days at 400 with a 25% premium: 200, under 15 x 100.
        C.Item("21").Capturado = True
        C.Item("21").Cap1 = 2
        C.Item("21").Cap2 = 25
        F.p_21_PRIMA_VACACIONAL_CAPTURADA_(T, New CLS_PERIODO, C, Nothing)
        Assert.Equal(200.0, C.Item("21").Exento)
        Assert.Equal(0.0, C.Item("21").Gravado)
    End Sub

    ''' <summary>
    ''' RSA and SELTERA: the payroll-tax list names whole keys, typed with spaces or not, so concept 1 does not
    ''' count where 51 is listed; overtime skips a week marked truncated and pays a week given in two rows once.
    ''' </summary>
    <Fact>
    Public Sub RsaAndSelteraMatchWholeKeysAndPayEachOvertimeWeekOnce()
        Dim dosPorCiento As String = gPARAMS02.Conceptos2pSn
        gPARAMS02.Conceptos2pSn = "110, 51,"
        gPARAMS02._2PorcientoSobreNomina = 0.02
        gPARAMS02.SalarioMinimoDf = 100
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .ClaveSucursal = "1"}
        For Each F As Object In {New CLS_RSA, New CLS_SELTERA}
            Dim L As CLS_COLLECTION_CONCEPTOS = Conceptos("1 51 2%SN B2%N", "1 51", "")
            L.Item("1").Total = 100
            L.Item("51").Total = 1000
            F.c_DOS_POR_CIENTO_SN_(T, New CLS_PERIODO, L)
            Assert.Equal(20.0, L.Item("2%SN").Total)

            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 PGR1 EXEN", "10 11 17 18", "")
            Dim H As New CLS_TIEMPoEXTRA_COLLECTION
            H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
            H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 2})
            H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 2})
            ConTablas(Sub() F.p_10_HORAS_EXTRAS_(T, New CLS_PERIODO, C, H))

            ' Week 2 alone: 4 hours at 400 / 8 x 2 = 400, half of it exempt (under 5 x 100).
            Assert.Equal(4.0, C.Item("10").Cap1)
            Assert.Equal(400.0, C.Item("10").Total)
            Assert.Equal(200.0, C.Item("10").Exento)
        Next
        gPARAMS02.Conceptos2pSn = dosPorCiento
    End Sub

    ''' <summary>
    ''' SOLTANEX's settlement (CLS_SOLTANEX_fin): run in a later year than the leave, the aguinaldo is that of the
    ''' leave year (20 October to 31 December, 73 days of 15 / 365 at 400); an aguinaldo equal to the year's exempt cap
    ''' (30 minimum wages of 100) is wholly exempt; an indemnity given in months pays those months of 30 days; the
    ''' 20-days-a-year indemnity pays 20 days for each of 5 years; the savings box pays the balance of its deduction 64;
    ''' and a proportional premium under the 15-wage cap is wholly exempt.
    ''' </summary>
    <Fact>
    Public Sub SoltanexSettlementPaysTheLeaveYearsAguinaldoIndemnityMonthsTwentyDaysAYearAndTheSavingsBox()
        ConTablas(
            Sub()
                gPARAMS02.SalarioMinimoDf = 100
                Dim Baja As New Date(Date.Today.Year - 1, 12, 31)
                Dim T As New CLS_TRABAJADORc With {.Clave = "7777", .SueldoDiario = 400, .PrestacionAguinaldo = 15, .ClaveSucursal = "1", .Antiguedad = 5,
                                                   .f_pvaca = 25, .FechaIngreso = New Date(Baja.Year, 10, 20), .FechaBaja = Baja}
                Dim Q As New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F03", .IndemnizacionMeses = 3, .AntiguedadDias = 20, .FechaIngreso = T.FechaIngreso, .FechaBaja = Baja}
                Dim F As New CLS_SOLTANEX_fin
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 30 EX30 32 32A PGR3 49Y", "20 20A 21 30 32 32A 49Y", "")
                Dim S As New CLS_SALDOS_COLLECTION
                S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})

                F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, C, Conceptos("EX30", "", ""), Q)
                Assert.Equal(3.0, C.Item("30").Cap1, 6)
                Assert.Equal(1200.0, C.Item("30").Total, 6)
                C.Item("30").Capturado = True
                C.Item("30").Cap1 = 7.5
                F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, C, Conceptos("EX30", "", ""), Q)
                F.p_32_Indemnizacion(T, New CLS_PERIODO, C, Q)
                F.p_32A_INDEMNIZACION_20_DIAS_AÑO_(T, New CLS_PERIODO, C, Q)
                F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, C, Conceptos("49Y", "", ""), S)
                C.Item("20A").Cap1 = 2
                F.p_21_PRIMA_VACACIONAL_PROPORCIONAL_FIN_(T, New CLS_PERIODO, C, Nothing)

                Assert.Equal(3000.0, C.Item("30").Exento)
                Assert.Equal(0.0, C.Item("30").Gravado)
                Assert.Equal(90.0, C.Item("32").Cap1)
                Assert.Equal(36000.0, C.Item("32").Total)
                Assert.Equal(100.0, C.Item("32A").Cap1, 6)
                Assert.Equal(40000.0, C.Item("32A").Total, 6)
                Assert.Equal(1500.0, C.Item("49Y").Total)
                ' 2 days x 400 x 25%.
                Assert.Equal(200.0, C.Item("21").Total)
                Assert.Equal(200.0, C.Item("21").Exento)
            End Sub)
    End Sub

    ''' <summary>
    ''' SOLTANEX: a week of overtime marked truncated is not paid, each week judged by its own flag, and a week
    ''' given in two rows is paid once; a premium captured as a percent alone is that percent of the vacation pay, and
    ''' a premium under the 15-wage cap is wholly exempt; the provisions take the table row of the year of service in
    ''' progress (hired June 2019, fifth year at the end of March 2024); and the 2% payroll tax and IETU lists, typed
    ''' with spaces, take concept 01 but not concept 1.
    ''' </summary>
    <Fact>
    Public Sub SoltanexPaysEachOvertimeWeekOnceThePremiumsCaptureTheYearOfServiceAndWholeListedKeys()
        Dim tabla As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            tabla.Columns.Add(columna)
        Next
        tabla.Rows.Add("A", "5", 15, 12, 25)
        tabla.Rows.Add("A", "6", 30, 24, 50)
        GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS").GetField("dbTIPOSINTEGRACION").SetValue(Nothing, tabla)
        gPARAMS02.Conceptos2pSn = "10, 01,"
        gPARAMS02.ConceptosIETU = "10, 01"
        gPARAMS02._2PorcientoSobreNomina = 0.02
        Try
            ConTablas(
                Sub()
                    gPARAMS02.UMA_Diario = 100
                    gPARAMS02.SalarioMinimoDf = 100
                    Dim F As New CLS_SOLTANEX
                    Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .ClaveSucursal = "1", .f_pvaca = 25}
                    Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 10C 11 17 EX17 18 EX18 PGR1 EXEN 20 20A 21 EX21 DPVA", "10 10C 11 17 18 20 20A 21", "")
                    Dim H As New CLS_TIEMPoEXTRA_COLLECTION
                    H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
                    H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
                    H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
                    F.p_10_HORAS_EXTRAS_(T, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)
                    ' Week 2 alone, once for its two rows: 6 hours at 400 / 8 x 2 = 600, half of it exempt.
                    Assert.Equal(6.0, C.Item("10").Cap1)
                    Assert.Equal(600.0, C.Item("10").Total)
                    Assert.Equal(300.0, C.Item("EX10").Total)

                    C.Item("20").Total = 2000
                    C.Item("21").Capturado = True
                    C.Item("21").Cap2 = 25
                    F.p_21_PRIMA_VACACIONAL_(T, New CLS_PERIODO, C, Nothing)
                    Assert.Equal(500.0, C.Item("21").Total)
                    Assert.Equal(500.0, C.Item("21").Exento)
                    C.Item("20").Cap1 = 2
                    F.p_21_PRIMA_VACACIONAL_PROPORCIONAL_(T, New CLS_PERIODO, C, Nothing)
                    Assert.Equal(200.0, C.Item("21").Total)
                    Assert.Equal(200.0, C.Item("21").Exento)
                End Sub)

            Dim A As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #6/1/2019#}
            Dim P As New CLS_PERIODO With {.Categoria = "SEMANAL", .FechaInicial = #3/16/2024#, .FechaFinal = #3/31/2024#}
            Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM SEPD DPEND AGUI PVAC PROPV 1 01 2%SN B2%N BIETU", "1 01", "")
            D.Item("DNOM").Total = 15
            Dim S As New CLS_SOLTANEX
            S.c_AGUI_PROVISION_AGUINALDO_(A, P, D)
            S.c_PVAC_PROVISION_VACACIONES_(A, P, D)
            S.c_PROPV_PROVISION_PRIMA_VACACIONES_(A, P, D)
            ' 15 days x 15 / 365 x 365; 12 days; 12 days x 25%.
            Assert.Equal(225.0, D.Item("AGUI").Total, 2)
            Assert.Equal(180.0, D.Item("PVAC").Total, 2)
            Assert.Equal(45.0, D.Item("PROPV").Total, 2)
            D.Item("1").Total = 1000
            D.Item("01").Total = 500
            S.c_DOS_POR_CIENTO_SN_(New CLS_TRABAJADORc, New CLS_PERIODO, D)
            Assert.Equal(10.0, D.Item("2%SN").Total, 2)
            Assert.Equal(500.0, D.Item("BIETU").Total)
        Finally
            gPARAMS02.Conceptos2pSn = ""
            gPARAMS02.ConceptosIETU = ""
            gPARAMS02._2PorcientoSobreNomina = 0
        End Try
    End Sub

    ''' <summary>
    ''' SOLVER: captured triple hours keep their count and are paid once; a captured seventh day is its days at the
    ''' daily wage; captured vouchers split into exempt and taxable on 45 itself; a captured social-security amount adds
    ''' no days in force; a premium under the 15-wage cap is wholly exempt; and the premium provision takes the year of
    ''' service in progress.
    ''' </summary>
    <Fact>
    Public Sub SolverKeepsCapturedTripleHoursPaysTheSeventhDaySplitsTheVouchersAndExemptsASmallPremium()
        ConTablas(
            Sub()
                gPARAMS02.SalarioMinimoDf = 100
                Dim F As New CLS_SOLVER
                Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .ClaveSucursal = "1", .DiasTrabajados = 15}
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 19 BIMS PGR1 EXEN 02 DVIG DVAC 45 49 EX49 52 20 20A 21 EX21", "10 11 17 18 19 02 45 49 20 20A 21", "52")
                Dim H As New CLS_TIEMPoEXTRA_COLLECTION
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 4})
                C.Item("11").Cap1 = 2
                F.p_10_HORAS_EXTRAS_(T, New CLS_PERIODO, C, H)
                ' 2 hours at 400 / 8 x 3.
                Assert.Equal(2.0, C.Item("11").Cap1)
                Assert.Equal(300.0, C.Item("11").Total)

                C.Item("02").Capturado = True
                C.Item("02").Cap1 = 1
                F.p_02_SeptimoDia(T, New CLS_PERIODO, C, Nothing, Nothing, Nothing)
                Assert.Equal(400.0, C.Item("02").Total)

                C.Item("DVIG").Total = 15
                C.Item("45").Capturado = True
                C.Item("45").Cap1 = 1000
                F.p_45_ValesDespensa(T, New CLS_PERIODO, C, Conceptos("DVIG DVAC", "", ""), Nothing, Nothing)
                Assert.Equal(1000.0, C.Item("45").Exento)
                Assert.Equal(0.0, C.Item("45").Gravado)
                C.Item("52").Capturado = True
                C.Item("52").Cap1 = 250
                F.d_52_Imss(T, New CLS_PERIODO, C, Nothing, Nothing, Nothing)
                Assert.Equal(250.0, C.Item("52").Total)
                Assert.Equal(15.0, C.Item("DVIG").Total)

                ' 2000 x 25% = 500, under 15 x 100.
                C.Item("20").Total = 2000
                F.p_21_PRIMA_VACACIONAL_PROPORCIONAL_(T, New CLS_PERIODO, C, Nothing)
                Assert.Equal(500.0, C.Item("21").Exento)
                Assert.Equal(0.0, C.Item("21").Gravado)
            End Sub)

        Dim tabla As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_vacaciones", "porcentaje_prima"}
            tabla.Columns.Add(columna)
        Next
        tabla.Rows.Add("A", "5", 12, 25)
        tabla.Rows.Add("A", "6", 24, 50)
        GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS").GetField("dbTIPOSINTEGRACION").SetValue(Nothing, tabla)
        Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG DVAC DPEND PROPV", "", "")
        D.Item("DVIG").Total = 15
        Call New CLS_SOLVER().c_PROPV_PROVISION_PRIMA_VACACIONES_(New CLS_TRABAJADORc With {.SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #6/1/2019#},
                                                                  New CLS_PERIODO With {.FechaFinal = #3/31/2024#}, D)
        ' 12 days / 365 x 15 x 365 x 25%.
        Assert.Equal(45.0, D.Item("PROPV").Total, 2)
    End Sub

    ''' <summary>
    ''' VALRERO: its bonuses' position lists take a code only as a whole entry, so a blank position or a code inside
    ''' a longer one ("1307" in "01307") gets no incentive, department bonus, gratification nor compensation; and the
    ''' lists of social welfare, the 2% payroll tax and IETU take whole keys (9 is not in "19, 29,"), the social welfare
    ''' exemption stopping at the minimum wage times the days.
    ''' </summary>
    <Fact>
    Public Sub ValreroListsMatchWholePositionCodesAndConceptKeys()
        gPARAMS02.SalarioMinimoDf = 100
        gPARAMS02.ConceptosPrevisionSocial = "19, 29,"
        gPARAMS02.Conceptos2pSn = "19, 29,"
        gPARAMS02.ConceptosIETU = "19, 29"
        gPARAMS02._2PorcientoSobreNomina = 0.02
        Dim F As New CLS_VALRERO
        Dim P As New CLS_PERIODO With {.Dias = 15}
        For Each puesto As String In {"", "1307", "01307"}
            Dim T As New CLS_TRABAJADORc With {.SueldoDiario = 400, .TipoFactor = "SA", .ClaveDepartamento = "045", .ClavePuesto = puesto}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("06 07B 13 16 PGR1 DVIG DVAC DPEND DIASC DIASZ SEPD DINCAP DIASF DIASJ DIASM DIAST DIASP DIASR DIASS DIASX", "06 07B 13 16", "")
            C.Item("DVIG").Total = 15
            F.p_06_IncentivoProductividad(T, P, C, Nothing, Nothing, Nothing)
            F.p_07B_PremioEficienciaSumSet(T, P, C, Nothing, Nothing, Nothing)
            F.p_13_GRATIFICACIONES_(T, P, C)
            F.p_16_COMPENSACIONES_(T, P, C)
            ' Only 01307 is listed: 10% of 15 days at 400, 148.5 and 500 a period.
            Assert.Equal(If(puesto = "01307", 600.0, 0.0), C.Item("06").Total, 6)
            Assert.Equal(0.0, C.Item("07B").Total)
            Assert.Equal(If(puesto = "01307", 148.5, 0.0), C.Item("13").Total, 6)
            Assert.Equal(If(puesto = "01307", 500.0, 0.0), C.Item("16").Total, 6)
        Next

        Dim L As CLS_COLLECTION_CONCEPTOS = Conceptos("9 29 45 49 EX49 DNOM DPEND 2%SN B2%N BIETU", "9 29", "")
        L.Item("9").Total = 100
        L.Item("29").Total = 1000
        L.Item("DNOM").Total = 7
        F.c_49_PREVISION_SOCIAL_(New CLS_TRABAJADORc, New CLS_PERIODO, L)
        F.c_DOS_POR_CIENTO_SN_(New CLS_TRABAJADORc, New CLS_PERIODO, L)
        ' 49 takes 29 alone; 7 days at 100 cap its exemption at 700.
        Assert.Equal(1000.0, L.Item("49").Total)
        Assert.Equal(700.0, L.Item("EX49").Total)
        Assert.Equal(1000.0, L.Item("B2%N").Total)
        Assert.Equal(20.0, L.Item("2%SN").Total, 6)
        Assert.Equal(1000.0, L.Item("BIETU").Total)
    End Sub

    ''' <summary>
    ''' VALRERO: a week of overtime in two rows is paid once (8 double hours, half exempt up to 5 minimum wages of
    ''' 100), a truncated week is left out and fixed hours get no exemption once the week's cap is used; a captured
    ''' vacation amount, premium percentage or premium amount is paid; a type 2 credit starting inside the period is
    ''' prorated once; and the provisions look up the year of service in progress.
    ''' </summary>
    <Fact>
    Public Sub ValreroPaysOvertimeOnceCapturedVacationsACreditsDaysAndTheYearOfService()
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_VALRERO
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 700, .f_pvaca = 25}
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 4})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 4, .HorasExtra_fijas = 1})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 10C PGR1 EXEN 20 DVAC 21 EX21 DPVA", "10 11 17 18 10C 20 21", "")
        F.p_10_HORAS_EXTRAS_(T, New CLS_PERIODO, C, H)
        ' 8 hours at 700 / 8 x 2 = 1400, 500 exempt; a fixed hour at 700 / 7 x 2 = 200, none exempt.
        Assert.Equal(8.0, C.Item("10").Cap1)
        Assert.Equal(1400.0, C.Item("10").Total, 6)
        Assert.Equal(500.0, C.Item("EX10").Total, 6)
        Assert.Equal(200.0, C.Item("10C").Total, 6)
        Assert.Equal(0.0, C.Item("10C").Exento)

        C.Item("20").Capturado = True
        C.Item("20").Cap2 = 900
        C.Item("21").Capturado = True
        C.Item("21").Cap1 = 6
        C.Item("21").Cap2 = 50
        F.p_20_VACACIONES_(T, New CLS_PERIODO, C)
        F.p_21_PRIMA_VACACIONAL_(T, New CLS_PERIODO, C, Nothing)
        ' 6 days at 700 and the captured 50%; then an amount in Cap3 and no days.
        Assert.Equal(900.0, C.Item("20").Total)
        Assert.Equal(2100.0, C.Item("21").Total, 6)
        C.Item("21").Cap1 = 0
        C.Item("21").Cap3 = 700
        F.p_21_PRIMA_VACACIONAL_(T, New CLS_PERIODO, C, Nothing)
        Assert.Equal(700.0, C.Item("21").Total)

        Dim I As CLS_COLLECTION_CONCEPTOS = Conceptos("56 DVIG DVAC DIASC DPEND SEPD DFXV DIASZ", "", "56")
        I.Item("DVIG").Total = 16
        F.d_56_CreditoInfonavit(New CLS_TRABAJADORc With {.Clave = "1001", .TipoCredito = 2, .ValorCredito = 900, .FechaIniciaCredito = New Date(2024, 1, 21)},
                                New CLS_PERIODO With {.FechaInicial = New Date(2024, 1, 16), .FechaFinal = New Date(2024, 1, 31), .Dias = 16, .Dias_Bim = 60}, I, Nothing, Nothing, Nothing)
        ' 900 x 2 / 60 for the 10 days from the 21st.
        Assert.Equal(300.0, I.Item("56").Total, 6)

        Dim tipos As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_vacaciones", "porcentaje_prima", "dias_aguinaldo"}
            tipos.Columns.Add(columna)
        Next
        tipos.Rows.Add("S", "1", "12", "25", "15")
        tipos.Rows.Add("S", "2", "14", "25", "20")
        Dim campo = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS").GetField("dbTIPOSINTEGRACION")
        Dim antes As Object = campo.GetValue(Nothing)
        campo.SetValue(Nothing, tipos)
        Try
            Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("PVAC AGUI PROPV DNOM SEPD DPEND", "", "")
            D.Item("DNOM").Total = 15
            Dim Nuevo As New CLS_TRABAJADORc With {.SueldoDiario = 400, .TipoTrabajador = "S", .FechaIngreso = New Date(2023, 12, 15)}
            Dim Enero As New CLS_PERIODO With {.FechaInicial = New Date(2024, 1, 1), .FechaFinal = New Date(2024, 1, 15)}
            F.c_AGUI_PROVISION_AGUINALDO_(Nuevo, Enero, D)
            F.c_PVAC_PROVISION_VACACIONES_(Nuevo, Enero, D)
            F.c_PROPV_PROVISION_PRIMA_VACACIONES_(Nuevo, Enero, D)
            ' Year 1: 15 and 12 days a year, by 15 days at 400, and 25% of the latter.
            Assert.Equal(246.58, D.Item("AGUI").Total, 2)
            Assert.Equal(197.26, D.Item("PVAC").Total, 2)
            Assert.Equal(49.32, D.Item("PROPV").Total, 2)
        Finally
            campo.SetValue(Nothing, antes)
        End Try
    End Sub

    ''' <summary>
    ''' VALRERO's settlement (CLS_VALRERO_fin): the aguinaldo runs from 1 January of the leave year and one equal to
    ''' the exempt cap (30 minimum wages of 100) is wholly exempt; an indemnity given in months pays 30 days a month; the
    ''' savings box pays the balance of 64; a premium captured as a percentage is paid
    ''' on the vacations; and vouchers not captured are paid at the daily wage's factor.
    ''' </summary>
    <Fact>
    Public Sub ValreroSettlementPaysTheLeaveYearsAguinaldoIndemnitiesSavingsBoxPremiumAndVouchers()
        gPARAMS02.SalarioMinimoDf = 100
        ConTablas(
            Sub()
                Dim Baja As New Date(Date.Today.Year - 1, 12, 31)
                Dim T As New CLS_TRABAJADORc With {.Clave = "7777", .SueldoDiario = 400, .PrestacionAguinaldo = 15, .TipoTrabajador = "A",
                                                   .FechaIngreso = New Date(Baja.Year, 10, 20), .FechaBaja = Baja}
                Dim Fin As New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = T.FechaIngreso, .FechaBaja = Baja,
                                                              .IndemnizacionMeses = 3}
                Dim F As New CLS_VALRERO_fin
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 30 EX30 32 32A PGR3 49Y 45 49 EX49 DVIG DFXV DPEND DIASC DINCAP DIASF DIASJ DIASM DIAST DIASP DIASR DIASS DIASX",
                                                              "20 20A 21 30 32 32A 49Y 45", "")
                F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, C, Conceptos("EX30", "", ""), Fin)
                ' 73 days of 15 / 365 = 3 days at 400.
                Assert.Equal(1200.0, C.Item("30").Total, 6)
                Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30", "30", "")
                A.Item("30").Capturado = True
                A.Item("30").Cap2 = 3000
                F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, A, Conceptos("EX30", "", ""), Fin)
                Assert.Equal(3000.0, A.Item("30").Exento)

                F.p_32_Indemnizacion(T, New CLS_PERIODO, C, Fin)
                Assert.Equal(36000.0, C.Item("32").Total)

                Dim S As New CLS_SALDOS_COLLECTION
                S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
                F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, C, Nothing, S)
                Assert.Equal(1500.0, C.Item("49Y").Total)

                C.Item("20").Total = 2000
                C.Item("20A").Total = 400
                C.Item("21").Capturado = True
                C.Item("21").Cap2 = 50
                F.p_21_PRIMA_VACACIONAL_FIN_(T, New CLS_PERIODO, C, Nothing, Fin)
                Assert.Equal(1200.0, C.Item("21").Total, 6)

                Dim factor As Double = gPARAMS02.ValesDespensaCp
                gPARAMS02.ValesDespensaCp = 0.1
                C.Item("DVIG").Total = 10
                F.p_45_ValesDespensa_FIN(T, New CLS_PERIODO, C, Nothing, Nothing, Nothing)
                gPARAMS02.ValesDespensaCp = factor
                ' 10 days at 400 x 0.1, under 30.4 minimum wages over January's 31 days x 10.
                Assert.Equal(400.0, C.Item("45").Total)
                Assert.Equal(400.0, C.Item("45").Exento)
            End Sub)
    End Sub

    ''' <summary>
    ''' TORLERA: captured paid-leave days are paid, not charged; tardiness rows in the period count as days of DIASR
    ''' (PagoVigencia NO); and a weekly tax in the month's second week projects the month from the month's pay over the
    ''' month's days, so a week paid at the same rate as the week before is taxed as that week alone.
    ''' </summary>
    <Fact>
    Public Sub TorleraPaysCapturedLeaveCountsTardinessAndProjectsTheMonthOverItsDays()
        Dim F As New CLS_TORLERA
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .ClaveTipoNomina = "2"}
        Dim L As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC DIASR", "02I", "")
        L.Item("02I").Capturado = True
        L.Item("02I").Cap1 = 2
        F.p_02I_PermisoCSueldo(T, New CLS_PERIODO, L, Nothing, Nothing, Nothing)
        Assert.Equal(800.0, L.Item("02I").Total)

        Dim Campo As Reflection.FieldInfo = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS").GetField("gdtFALTAS")
        Dim Antes As Object = Campo.GetValue(Nothing)
        Dim Faltas As New DataTable
        For Each columna As String In {"cve146", "fha194", "tipo"}
            Faltas.Columns.Add(columna)
        Next
        Faltas.Rows.Add("1001", "10/01/2024", "R")
        Faltas.Rows.Add("1001", "11/01/2024", "R")
        Faltas.Rows.Add("1001", "12/01/2024", "F")
        Dim vigencia As String = gPARAMS02.PagoVigencia
        Try
            Campo.SetValue(Nothing, Faltas)
            gPARAMS02.PagoVigencia = "NO"
            Dim Inicio As New Date(2024, 1, 1), Fin As New Date(2024, 1, 15)
            F.c_DIASR_DiasRetardo(T, New CLS_PERIODO With {.FechaInicial = Inicio, .FechaFinal = Fin, .FechaCorteInicial = Inicio, .FechaCorteFinal = Fin}, L)
        Finally
            Campo.SetValue(Nothing, Antes)
            gPARAMS02.PagoVigencia = vigencia
        End Try
        Assert.Equal(2.0, L.Item("DIASR").Total)

        Dim dias As Double = gPARAMS02.DiasProyecta
        gPARAMS02.DiasProyecta = 30.4
        Dim Impuesto As New List(Of Double)
        For Each acumulado As Double In {0, 2800}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG SEPD DPEND DVAC DIASC DAUS PGR1 PSGR IMP1 SUBS CRED 51 51A PERC", "", "")
            Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG SEPD DPEND DVAC DIASC DAUS PGR1 PSGR IMP1 CRED", "", "")
            C.Item("DVIG").Total = 7
            C.Item("PGR1").Total = 2800
            A.Item("DVIG").AcumuladoMensual = If(acumulado = 0, 0, 7)
            A.Item("PGR1").AcumuladoMensual = acumulado
            F.d_51_ISPT_(T, New CLS_PERIODO, C, A)
            Impuesto.Add(C.Item("IMP1").Total)
        Next
        gPARAMS02.DiasProyecta = dias
        Assert.NotEqual(0.0, Impuesto(0))
        Assert.Equal(Impuesto(0), Impuesto(1), 6)
    End Sub

    ''' <summary>
    ''' TORLERA: overtime skips a week marked truncated and pays a week given in two rows once (6 hours at 400 / 8
    ''' x 2, half exempt under 5 minimum wages of 100); fixed overtime exempts only what the week's budget leaves after
    ''' 10, 17 and 18, and nothing below zero once they have used it up.
    ''' </summary>
    <Fact>
    Public Sub TorleraOvertimePaysEachWeekOnceAndKeepsFixedHoursWithinTheExemptBudget()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_TORLERA
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 10C PGR1 EXEN", "10 11 17 18 10C", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
        F.p_10_HORAS_EXTRAS_(T, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)
        Assert.Equal(6.0, C.Item("10").Cap1)
        Assert.Equal(600.0, C.Item("10").Total)
        Assert.Equal(300.0, C.Item("10").Exento)

        ' 7 fixed hours at 400 / 7 x 2 = 800, half exempt, but only 500 - 300 is left; then 18 takes the rest.
        C.Item("10C").Capturado = True
        C.Item("10C").Cap1 = 7
        F.p_10C_HORAS_EXTRAS_FIJAS_(T, New CLS_PERIODO, C, H)
        Assert.Equal(200.0, C.Item("10C").Exento, 6)
        Assert.Equal(600.0, C.Item("10C").Gravado, 6)
        C.Item("18").Exento = 300
        F.p_10C_HORAS_EXTRAS_FIJAS_(T, New CLS_PERIODO, C, H)
        Assert.Equal(0.0, C.Item("10C").Exento)
        Assert.Equal(800.0, C.Item("10C").Gravado, 6)
    End Sub

    ''' <summary>
    ''' TORLERA: the provisions of a worker hired in December take year 1 the next January; the 2% payroll tax and
    ''' IETU lists, typed with spaces, take concept 01 but not concept 1; and a settlement's savings fund, cleared on a
    ''' settlement payroll, leaves no taxable part in PSGR.
    ''' </summary>
    <Fact>
    Public Sub TorleraProvisionsTakeTheYearOfServiceListsMatchWholeKeysAndASettlementsFundLeavesNothingTaxable()
        Dim Campo As Reflection.FieldInfo = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS").GetField("dbTIPOSINTEGRACION")
        Dim Antes As Object = Campo.GetValue(Nothing)
        Dim Tipos As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            Tipos.Columns.Add(columna)
        Next
        Tipos.Rows.Add("S", "1", 15, 12, 25)
        Tipos.Rows.Add("S", "2", 20, 14, 50)
        Dim listas As String() = {gPARAMS02.Conceptos2pSn, gPARAMS02.ConceptosIETU}
        Dim F As New CLS_TORLERA
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 365, .TipoTrabajador = "S", .FechaIngreso = New Date(2023, 12, 15)}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM SEPD DPEND AGUI PVAC PROPV 1 01 2%SN B2%N BIETU", "1 01", "")
        C.Item("DNOM").Total = 15
        C.Item("1").Total = 1000
        C.Item("01").Total = 500
        Try
            Campo.SetValue(Nothing, Tipos)
            gPARAMS02.Conceptos2pSn = "10, 01,"
            gPARAMS02.ConceptosIETU = "10, 01"
            gPARAMS02._2PorcientoSobreNomina = 0.02
            Dim P As New CLS_PERIODO With {.FechaInicial = New Date(2024, 1, 1), .FechaFinal = New Date(2024, 1, 15), .Categoria = "QUINCENAL"}
            F.c_AGUI_PROVISION_AGUINALDO_(T, P, C)
            F.c_PVAC_PROVISION_VACACIONES_(T, P, C)
            F.c_PROPV_PROVISION_PRIMA_VACACIONES_(T, P, C)
            F.c_DOS_POR_CIENTO_SN_(T, P, C)
        Finally
            Campo.SetValue(Nothing, Antes)
            gPARAMS02.Conceptos2pSn = listas(0)
            gPARAMS02.ConceptosIETU = listas(1)
            gPARAMS02._2PorcientoSobreNomina = 0
        End Try
        ' 15 and 12 days a year by 15 days at 365; 25% of the vacation days.
        Assert.Equal(225.0, C.Item("AGUI").Total, 2)
        Assert.Equal(180.0, C.Item("PVAC").Total, 2)
        Assert.Equal(45.0, C.Item("PROPV").Total, 2)
        Assert.Equal(500.0, C.Item("B2%N").Total)
        Assert.Equal(10.0, C.Item("2%SN").Total, 6)
        Assert.Equal(500.0, C.Item("BIETU").Total)

        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("42 EX42 PSGR DVAC DNOM SEPD DPEND DIASO", "42", "")
        D.Item("42").Capturado = True
        D.Item("42").IsFiniquito = True
        D.Item("42").Cap1 = 5000
        F.p_42_FondoAhorro(T, New CLS_PERIODO With {.TipoNomina = enuTipoNomina.Finiquitos}, D, Conceptos("EX42", "", ""), Nothing, Nothing, "F")
        ' 5000 over the 3900 exempt cap, then cleared: nothing of it stays taxable.
        Assert.Equal(0.0, D.Item("42").Total)
        Assert.Equal(0.0, D.Item("PSGR").Total)
    End Sub

    ''' <summary>
    ''' TORVAVEX: overtime skips a week marked truncated, each week judged by its own flag, and pays a week given
    ''' in two rows once; fixed hours get no exemption once the week's budget (5 UMA of 100) is spent, though their own
    ''' cap (5 minimum wages of 200) has room; a premium captured as a percent alone is that percent of the vacation
    ''' pay; a fixed-quota INFONAVIT credit starting inside the period charges its days from the start once.
    ''' </summary>
    <Fact>
    Public Sub TorvavexPaysEachOvertimeWeekOnceKeepsTheWeeksBudgetAndChargesAStartingCreditOnce()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_TORVAVEX
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .f_pvaca = 25}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 10C 11 17 EX17 18 EX18 PGR1 EXEN 20 20A 21 EX21 DPVA", "10 10C 11 17 18 20 20A 21", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 2})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 2})
        F.p_10_HORAS_EXTRAS_(T, New CLS_PERIODO, C, H)
        ' Week 2 alone: 4 hours at 400 / 8 x 2 = 400, half of it exempt.
        Assert.Equal(4.0, C.Item("10").Cap1)
        Assert.Equal(400.0, C.Item("10").Total)
        Assert.Equal(200.0, C.Item("10").Exento)

        C.Item("20").Total = 2000
        C.Item("21").Capturado = True
        C.Item("21").Cap2 = 25
        F.p_21_PRIMA_VACACIONAL_(T, New CLS_PERIODO, C, Nothing)
        Assert.Equal(500.0, C.Item("21").Total)

        gPARAMS02.SalarioMinimoDf = 200
        Dim K As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 10C 11 17 EX17 18 EX18 PGR1 EXEN", "10 10C 11 17 18", "")
        K.Item("10").Exento_UMA = True
        Dim W As New CLS_TIEMPoEXTRA_COLLECTION
        W.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 9, .HorasExtra_fijas = 7})
        F.p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 1000}, New CLS_PERIODO, K, W)
        gPARAMS02.SalarioMinimoDf = 100
        ' The 9 double hours take the whole budget of 500; the 7 fixed hours (1000 / 7 x 2 x 7) are all taxable.
        Assert.Equal(500.0, K.Item("EX10").Total)
        Assert.Equal(2000.0, K.Item("10C").Total)
        Assert.Equal(0.0, K.Item("10C").Exento)
        Assert.Equal(2000.0, K.Item("10C").Gravado)

        Dim P As New CLS_PERIODO With {.FechaInicial = New Date(2024, 1, 1), .FechaFinal = New Date(2024, 1, 15), .Dias = 15, .Dias_Bim = 60}
        Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("56 DVIG DVAC DIASC DPEND SEPD DFXV DIASZ", "", "56")
        D.Item("DVIG").Total = 15
        F.d_56_CreditoInfonavit(New CLS_TRABAJADORc With {.Clave = "1001", .TipoCredito = 2, .ValorCredito = 900, .FechaIniciaCredito = New Date(2024, 1, 5)}, P, D, Nothing, Nothing, Nothing)
        ' 900 x 2 / 60 x 10 days from the 5th to the 15th.
        Assert.Equal(300.0, D.Item("56").Total, 2)
    End Sub

    ''' <summary>
    ''' TORVAVEX: the social-welfare, 2% payroll tax and IETU lists, typed with spaces, name whole keys (10 is not
    ''' in "110,", 1 not in "51,"), and the exempt social welfare stops at the UMA of the payroll days (10 x 100); the
    ''' provisions take the table row of the year of service in progress (hired June 2019, fifth year at the end of
    ''' March 2024).
    ''' </summary>
    <Fact>
    Public Sub TorvavexMatchesWholeKeysCapsSocialWelfareAndTakesTheYearOfService()
        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Antes As Object = Tablas.GetField("dbTIPOSINTEGRACION").GetValue(Nothing)
        Dim tabla As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            tabla.Columns.Add(columna)
        Next
        tabla.Rows.Add("A", "5", 15, 12, 25)
        tabla.Rows.Add("A", "6", 30, 24, 50)
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.ConceptosPrevisionSocial = "110, 45A,"
        gPARAMS02.Conceptos2pSn = "110, 51,"
        gPARAMS02.ConceptosIETU = "10, 01"
        gPARAMS02._2PorcientoSobreNomina = 0.02
        Try
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, tabla)
            Dim F As New CLS_TORVAVEX
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("1 01 10 51 110 45A 45 49 EX49 DNOM DPEND SEPD 2%SN B2%N BIETU AGUI PROPV", "1 01 10 51 110 45A", "")
            C.Item("49").AplicaUma = "SI"
            C.Item("DNOM").Total = 10
            For Each Par As String() In {({"1", "100"}), ({"01", "500"}), ({"10", "500"}), ({"51", "1000"}), ({"110", "700"}), ({"45A", "600"})}
                C.Item(Par(0)).Total = CDbl(Par(1))
            Next
            F.c_49_PREVISION_SOCIAL_(New CLS_TRABAJADORc, New CLS_PERIODO, C)
            Assert.Equal(1300.0, C.Item("49").Total)
            Assert.Equal(1000.0, C.Item("EX49").Total)
            F.c_DOS_POR_CIENTO_SN_(New CLS_TRABAJADORc, New CLS_PERIODO, C)
            ' 110 and 51 at 2%; 10 and 01 for the IETU.
            Assert.Equal(34.0, C.Item("2%SN").Total, 6)
            Assert.Equal(1000.0, C.Item("BIETU").Total)

            C.Item("DNOM").Total = 15
            Dim A As New CLS_TRABAJADORc With {.SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #6/1/2019#}
            Dim P As New CLS_PERIODO With {.FechaFinal = #3/31/2024#}
            F.c_AGUI_PROVISION_AGUINALDO_(A, P, C)
            F.c_PROPV_PROVISION_PRIMA_VACACIONES_(A, P, C)
            ' 15 days x 15 / 365 x 365; 12 days x 15 / 365 x 365 x 25%.
            Assert.Equal(225.0, C.Item("AGUI").Total, 2)
            Assert.Equal(45.0, C.Item("PROPV").Total, 2)
        Finally
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Antes)
            gPARAMS02.ConceptosPrevisionSocial = ""
            gPARAMS02.Conceptos2pSn = ""
            gPARAMS02.ConceptosIETU = ""
            gPARAMS02._2PorcientoSobreNomina = 0
        End Try
    End Sub

    ''' <summary>
    ''' TORVAVEX's settlement (CLS_TORVAVEX_fin): run in a later year than the leave, the aguinaldo is that of the
    ''' leave year (20 October to 31 December, 73 days of 15 / 365 at 400); an indemnity given in months pays those
    ''' months of 30 days; the savings box pays the balance
    '''  of its deduction 64; vouchers not captured are computed (400 x 10 days x 10%); a premium under the
    ''' 15-wage cap is wholly exempt, and one captured as a percent alone is that percent of the vacation pay.
    ''' </summary>
    <Fact>
    Public Sub TorvavexSettlementPaysTheLeaveYearsAguinaldoIndemnityMonthsSavingsBoxVouchersAndPremium()
        ConTablas(
            Sub()
                gPARAMS02.SalarioMinimoDf = 100
                Dim Vales As Double = gPARAMS02.ValesDespensaCp
                gPARAMS02.ValesDespensaCp = 0.1
                Dim Baja As New Date(Date.Today.Year - 1, 12, 31)
                Dim T As New CLS_TRABAJADORc With {.Clave = "7777", .SueldoDiario = 400, .PrestacionAguinaldo = 15, .ClaveSucursal = "1",
                                                   .f_pvaca = 25, .TipoTrabajador = "A", .FechaIngreso = New Date(Baja.Year, 10, 20), .FechaBaja = Baja}
                Dim Q As New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .IndemnizacionMeses = 3, .AntiguedadMeses = 60,
                                                            .FechaIngreso = T.FechaIngreso, .FechaBaja = Baja}
                Dim F As New CLS_TORVAVEX_fin
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 30 EX30 32 32A PGR1 PGR3 EXEN 49Y 45 49 EX49 DVIG DFXV DPEND DIASC DINCAP DIASF DIASJ DIASM DIAST DIASP DIASR DIASS DIASX",
                                                              "20 20A 21 30 32 32A 49Y 45 49", "")
                Dim S As New CLS_SALDOS_COLLECTION
                S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
                Try
                    F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, C, Conceptos("EX30", "", ""), Q)
                    F.p_32_Indemnizacion(T, New CLS_PERIODO, C, Q)
                    F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, C, Conceptos("49Y", "", ""), S)
                    C.Item("DVIG").Total = 10
                    F.p_45_ValesDespensa_FIN(T, New CLS_PERIODO, C, Nothing, S, Nothing)
                    C.Item("20A").Cap1 = 2
                    F.p_21_PRIMA_VACACIONAL_PROPORCIONAL_FIN_(T, New CLS_PERIODO, C, Nothing)
                    Assert.Equal(1200.0, C.Item("30").Total, 6)
                    Assert.Equal(36000.0, C.Item("32").Total)
                    Assert.Equal(1500.0, C.Item("49Y").Total)
                    Assert.Equal(400.0, C.Item("45").Total)
                    ' 2 days x 400 x 25%.
                    Assert.Equal(200.0, C.Item("21").Exento)
                    Assert.Equal(0.0, C.Item("21").Gravado)

                    C.Item("20A").Total = 2000
                    C.Item("21").Capturado = True
                    C.Item("21").Cap1 = 0
                    C.Item("21").Cap2 = 25
                    F.p_21_PRIMA_VACACIONAL_FIN_(T, New CLS_PERIODO, C, Nothing, Q)
                    Assert.Equal(500.0, C.Item("21").Total)
                Finally
                    gPARAMS02.ValesDespensaCp = Vales
                End Try
            End Sub)
    End Sub

    ''' <summary>
    ''' VELNENEX and VELNENEX_CV: triple hours captured in 11 are paid (2 at 800 / 8 x 3), and a single week of
    ''' overtime keeps one week's exempt cap (9 double hours pay 1800, half of it over 5 minimum wages of 100: 500 exempt).
    ''' </summary>
    <Fact>
    Public Sub VelnenexAndVelnenexCvPayCapturedTripleHoursAndGiveOneOvertimeWeekOneExemptCap()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        For Each F As Object In New Object() {New CLS_VELNENEX, New CLS_VELNENEX_CV}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 BIMS PGR1 EXEN", "10 11 17 18", "")
            C.Item("11").Capturado = True
            C.Item("11").Cap1 = 2
            Dim H As New CLS_TIEMPoEXTRA_COLLECTION
            H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 9})

            F.p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.SueldoDiario = 800}, New CLS_PERIODO, C, H)

            Assert.Equal(1800.0, C.Item("10").Total)
            Assert.Equal(500.0, C.Item("10").Exento)
            Assert.Equal(1300.0, C.Item("10").Gravado)
            Assert.Equal(600.0, C.Item("11").Total)
        Next
    End Sub

    ''' <summary>
    ''' VELNENEX and VELNENEX_CV: a January 2024 run takes the IMSS rates in force at the period's end, not today's;
    ''' with a salary change on the 11th the quota charges the two absences once (1% of 400 for 10 + 2 days, of 500 for
    ''' 5 days); a worker hired in December 2023 takes the aguinaldo provision of his first year (15 days of 15 at 365
    ''' over 365); and the 2% payroll tax list, typed with spaces, takes 11 and not 1.
    ''' </summary>
    <Fact>
    Public Sub VelnenexAndVelnenexCvTakeThePeriodsImssRatesChargeAbsencesOnceAndTheYearOfService()
        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Campos As Reflection.FieldInfo() = {Tablas.GetField("dbPORCIMSS"), Tablas.GetField("dbTIPOSINTEGRACION")}
        Dim Antes As Object() = Campos.Select(Function(c) c.GetValue(Nothing)).ToArray()
        Dim Lista As String = gPARAMS02.Conceptos2pSn
        Dim Tasas As New DataTable
        Tasas.Columns.Add("FECHA", GetType(Date))
        For Each columna As String In "cpt pdt crpt ivt cvt cvst ivst".Split(" "c)
            Tasas.Columns.Add(columna, GetType(Double))
        Next
        Tasas.Rows.Add(#1/1/2024#, 0, 1, 0, 0, 0, 0, 0)
        Tasas.Rows.Add(#6/1/2025#, 0, 3, 0, 0, 0, 0, 0)
        Dim Tipos As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo"}
            Tipos.Columns.Add(columna)
        Next
        Tipos.Rows.Add("A", "1", "15")
        Tipos.Rows.Add("A", "2", "30")
        Dim Kardex As New DataTable
        Kardex.Columns.Add("fecha_movimiento", GetType(Date))
        For Each columna As String In {"tipo_movimiento", "salario_diario", "salario_integrado", "salario_variable"}
            Kardex.Columns.Add(columna)
        Next
        Kardex.Rows.Add(#1/1/2023#, "A", 300, 400, 0)
        Kardex.Rows.Add(#1/11/2024#, "M", 365, 500, 0)
        gPARAMS02.SalarioMinimoDf = 100
        gPARAMS02.Conceptos2pSn = "5, 11,"
        gPARAMS02._2PorcientoSobreNomina = 0.02
        Campos(0).SetValue(Nothing, Tasas)
        Campos(1).SetValue(Nothing, Tipos)
        Try
            Dim P As New CLS_PERIODO With {.FechaInicial = #1/1/2024#, .FechaFinal = #1/15/2024#}
            For Each F As Object In New Object() {New CLS_VELNENEX, New CLS_VELNENEX_CV}
                Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 365, .SueldoIntegrado = 500, .DiasTrabajados = 15, .TipoTrabajador = "A", .FechaIngreso = #12/15/2023#}
                GetType(CLS_TRABAJADOR).GetField("_kardex", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(T, Kardex)
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("52 52A 50 DVIG DVAC DPXP DPEND DAUS DINCAP 10 17 18 19 21 30 45 AGUI 1 11 2%SN", "1 11", "52 52A")
                C.Item("DVIG").Total = 15
                C.Item("DAUS").Total = 2
                C.Item("1").Total = 1000
                C.Item("11").Total = 500

                F.d_52_IMSS_(T, P, C)
                F.c_AGUI_PROVISION_AGUINALDO_(T, P, C)
                F.c_DOS_POR_CIENTO_SN_(T, P, C)

                Assert.Equal(73.0, C.Item("52").Total, 2)
                Assert.Equal(225.0, C.Item("AGUI").Total, 2)
                Assert.Equal(10.0, C.Item("2%SN").Total, 6)
            Next
        Finally
            gPARAMS02.Conceptos2pSn = Lista
            For i As Integer = 0 To 1
                Campos(i).SetValue(Nothing, Antes(i))
            Next
        End Try
    End Sub

    ''' <summary>
    ''' VELNENEX and VELNENEX_CV: a worker of type S paid the punctuality premium at 10% of his pay keeps it whole
    ''' (400 of 4000, not prorated by 12 of 15 days) though the other type's fixed amount is set; a projection with no
    ''' taxable pay leaves no earlier tax balance in 51A; and with the last movement on the 18th, before the cutoff's
    ''' start on the 20th, absences are counted from the 20th, so the 19th's, of the previous cutoff, is not counted again.
    ''' </summary>
    <Fact>
    Public Sub VelnenexAndVelnenexCvKeepARatePremiumClearAZeroTaxAndCountAbsencesFromTheCutoff()
        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Campo As Reflection.FieldInfo = Tablas.GetField("gdtFALTAS")
        Dim Antes As Object = Campo.GetValue(Nothing)
        Dim Premios As Double() = {gPARAMS02.PremioPuntualidadSc, gPARAMS02.PremioPuntualidadSp, gPARAMS02.PremioPuntualidadCc, gPARAMS02.PremioPuntualidadCp}
        Dim Faltas As New DataTable
        For Each columna As String In {"cve146", "fha194", "tipo"}
            Faltas.Columns.Add(columna)
        Next
        Faltas.Rows.Add("1001", "19/01/2024", "F")
        Faltas.Rows.Add("1001", "22/01/2024", "F")
        Campo.SetValue(Nothing, Faltas)
        gPARAMS02.PremioPuntualidadSc = 0
        gPARAMS02.PremioPuntualidadSp = 0.1
        gPARAMS02.PremioPuntualidadCc = 300
        gPARAMS02.PremioPuntualidadCp = 0
        Try
            Dim P As New CLS_PERIODO With {.FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#, .FechaCorteInicial = #1/20/2024#, .FechaCorteFinal = #1/31/2024#, .Dias = 15}
            For Each F As Object In New Object() {New CLS_VELNENEX, New CLS_VELNENEX_CV}
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("40 01 02P 05 20 DVIG DVAC DPXP DAUS PGR1 PERC IMP1 CRED SUBS 51 51A", "40 01", "51")
                C.Item("01").Total = 4000
                C.Item("DVIG").Total = 12
                C.Item("51A").Total = -50

                F.d_51_ISPT_Proyecta(New CLS_TRABAJADORc With {.Clave = "1002"}, P, C, Conceptos("PGR1 IMP1 CRED", "", ""))
                F.p_40_PREMIO_PUNTUALIDAD_(New CLS_TRABAJADORc With {.Clave = "1002", .TipoTrabajador = "S"}, P, C)
                F.c_DAUS_DIAS_AUSENTISMO_(New CLS_TRABAJADORc With {.Clave = "1001", .FechaUltimoMov = #1/18/2024#}, P, C)

                Assert.Equal(400.0, C.Item("40").Total, 6)
                Assert.Equal(0.0, C.Item("51A").Total)
                Assert.Equal(1.0, C.Item("DAUS").Total)
            Next
        Finally
            Campo.SetValue(Nothing, Antes)
            gPARAMS02.PremioPuntualidadSc = Premios(0)
            gPARAMS02.PremioPuntualidadSp = Premios(1)
            gPARAMS02.PremioPuntualidadCc = Premios(2)
            gPARAMS02.PremioPuntualidadCp = Premios(3)
        End Try
    End Sub

    ''' <summary>
    ''' TORMEVIO: a week of overtime marked truncated is not paid, each week judged by its own flag, and a week
    ''' given in two rows is paid once, its holidays exempt only up to what the doubles left of the week's cap; paid-leave
    ''' days are paid, captured or taken from DIASC; and the voucher top-up is 0, not negative, once 31 passes 16 wages.
    ''' </summary>
    <Fact>
    Public Sub TormevioPaysEachOvertimeWeekOnceWithinItsCapPaysLeaveAndTopsUpNothingNegative()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_TORMEVIO
        Dim T As New CLS_TRABAJADORc With {.Clave = "9070", .SueldoDiario = 400, .Activo = True, .CategoriaFactor = "S"}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 10C 11 17 EX17 18 EX18 PGR1 EXEN", "10 10C 11 17 18", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3, .FestivoActual = 2})
        F.p_10_HORAS_EXTRAS_(T, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)
        ' Week 2 alone: 6 hours at 400 / 8 x 2 = 600, half of it exempt; 2 holidays at 400 x 2 = 1600, exempt only the
        ' 200 left of the week's 5 x 100.
        Assert.Equal(6.0, C.Item("10").Cap1)
        Assert.Equal(600.0, C.Item("10").Total)
        Assert.Equal(300.0, C.Item("EX10").Total)
        Assert.Equal(1600.0, C.Item("17").Total)
        Assert.Equal(200.0, C.Item("17").Exento)

        For Each capturado As Boolean In {True, False}
            Dim L As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC", "02I", "")
            L.Item("02I").Capturado = capturado
            L.Item("02I").Cap1 = If(capturado, 2, 0)
            L.Item("DIASC").Total = If(capturado, 0, 2)
            F.p_02I_PermisoCSueldo(T, New CLS_PERIODO, L, Nothing, Nothing, Nothing)
            Assert.Equal(800.0, L.Item("02I").Total)
        Next

        Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("08A 31 PGR2", "08A 31", "")
        V.Item("31").Total = 2000
        F.p_08A_CompensacionCCT(T, New CLS_PERIODO, V, Nothing, Nothing, Nothing)
        Assert.Equal(0.0, V.Item("08A").Total)
        Assert.Equal(0.0, V.Item("PGR2").Total)
    End Sub

    ''' <summary>
    ''' TORMEVIO: the weekly payroll's proportional vacation takes the table row of the year of service in progress
    ''' (hired June 2019, fifth year at the end of March 2024) and its premium is the premium percent of those days, as
    ''' do the aguinaldo, vacation and premium provisions; a proportional premium of 0 takes no exemption; and an
    ''' anniversary premium under the 15-wage cap is wholly exempt.
    ''' </summary>
    <Fact>
    Public Sub TormevioPremiumsAndProvisionsTakeTheYearOfServiceAndExemptNoMoreThanThePremium()
        Dim tabla As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            tabla.Columns.Add(columna)
        Next
        tabla.Rows.Add("A", "5", 15, 12, 25)
        tabla.Rows.Add("A", "6", 30, 24, 50)
        Dim campo = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS").GetField("dbTIPOSINTEGRACION")
        Dim antes As Object = campo.GetValue(Nothing), frecuencia As String = gPARAMS02.Frecuencia_PrimaVac
        campo.SetValue(Nothing, tabla)
        gPARAMS02.SalarioMinimoDf = 100
        gPARAMS02.Frecuencia_PrimaVac = "PA"
        Try
            Dim F As New CLS_TORMEVIO
            Dim T As New CLS_TRABAJADORc With {.SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #6/1/2019#, .f_pvaca = 25}
            Dim P As New CLS_PERIODO With {.Categoria = "SEMANAL", .FechaInicial = #3/16/2024#, .FechaFinal = #3/31/2024#}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM DPEND 20A 21 EX21 PGR1 EXEN AGUI PVAC PROPV", "20A 21", "")
            C.Item("DNOM").Total = 15
            F.p_20A_VacacionesProporcionNom(T, P, C)
            F.p_21_PRIMA_VACACIONAL_(T, P, C, Nothing)
            F.c_AGUI_PROVISION_AGUINALDO_(T, P, C)
            F.c_PVAC_PROVISION_VACACIONES_(T, P, C)
            F.c_PROPV_PROVISION_PRIMA_VACACIONES_(T, P, C)
            ' 12 days / 365 x 15 days x 365, and 25% of those 0.49 days (kept to two decimals) at 365; 15 days x 15 / 365 x
            ' 365; 12 days; 12 days x 25%.
            Assert.Equal(180.0, C.Item("20A").Total, 2)
            Assert.Equal(44.71, C.Item("21").Total, 2)
            Assert.Equal(225.0, C.Item("AGUI").Total, 2)
            Assert.Equal(180.0, C.Item("PVAC").Total, 2)
            Assert.Equal(45.0, C.Item("PROPV").Total, 2)

            Dim Z As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 PGR1 EXEN", "20 20A 21", "")
            F.p_21_PRIMA_VACACIONAL_PROPORCIONAL_(T, P, Z, Nothing)
            Assert.Equal(0.0, Z.Item("21").Exento)
            Assert.Equal(0.0, Z.Item("21").Gravado)

            ' Hired 3 March 2019: 12 days at 400 and 25% in the anniversary's period, under 15 x 100.
            Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
            F.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(New CLS_TRABAJADORc With {.ClaveCompania = "01", .SueldoDiario = 400, .FechaIngreso = #3/3/2019#, .f_vaca = 12, .f_pvaca = 25},
                                                 New CLS_PERIODO With {.Ejercicio = 2024, .FechaInicial = #3/1/2024#, .FechaFinal = #3/15/2024#}, A, Nothing)
            Assert.Equal(1200.0, A.Item("21").Total)
            Assert.Equal(1200.0, A.Item("21").Exento)
            Assert.Equal(0.0, A.Item("21").Gravado)
        Finally
            campo.SetValue(Nothing, antes)
            gPARAMS02.Frecuencia_PrimaVac = frecuencia
        End Try
    End Sub

    ''' <summary>
    ''' TORMEVIO's settlement: the proportional aguinaldo runs over the leave year (all of 2023 gives the 15 days,
    ''' 3000 of them exempt) and one just at the allowance is wholly exempt; an indemnity given in months pays 30 days a
    ''' month, at the daily wage or, for F05, at the rate in Cap3; the savings box pays balance 64.
    ''' </summary>
    <Fact>
    Public Sub TormevioSettlementPaysTheLeaveYearsAguinaldoIndemnityMonthsAndTheSavingsBox()
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_TORMEVIO_fin
        Dim T As New CLS_TRABAJADORc With {.Clave = "9066", .SueldoDiario = 365, .PrestacionAguinaldo = 15}
        Dim Baja As New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = #1/1/2020#, .FechaBaja = #12/31/2023#}
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30", "30", "")
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, A, Conceptos("EX30", "", ""), Baja)
        Assert.Equal(15.0, A.Item("30").Cap1, 6)
        Assert.Equal(5475.0, A.Item("30").Total, 6)
        Assert.Equal(3000.0, A.Item("30").Exento)
        Dim B As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30", "30", "")
        B.Item("30").Capturado = True
        B.Item("30").Cap1 = 3000
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, B, Conceptos("EX30", "", ""), Baja)
        Assert.Equal(3000.0, B.Item("30").Exento)

        For Each clave As String In {"F01", "F05"}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("32", "32", "")
            C.Item("32").Cap3 = 400
            F.p_32_Indemnizacion(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO, C,
                                 New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = clave, .IndemnizacionMeses = 3, .AntiguedadMeses = 40})
            Assert.Equal(90.0, C.Item("32").Cap1)
            Assert.Equal(36000.0, C.Item("32").Total)
        Next
        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
        Dim Y As CLS_COLLECTION_CONCEPTOS = Conceptos("49Y", "49Y", "")
        F.p_49Y_LiquidacionCajaAhorro(New CLS_TRABAJADORc, New CLS_PERIODO, Y, Nothing, S)
        Assert.Equal(1500.0, Y.Item("49Y").Total)
    End Sub

    ''' <summary>
    ''' VALVOVIA: a premium under the 15 minimum wages (1500 of 100) is exempt only for what it pays, the 21R
    ''' anniversary premium is paid in a period of an earlier year than today's (12 days at 400 and 25%), the IMSS
    ''' provision takes the rates in force at the period's end (pdp 2% of 500 for 15 days), and a December hire is in his
    ''' first year of service in January for the aguinaldo and premium provisions (15 and 12 days at 25% over 365).
    ''' </summary>
    <Fact>
    Public Sub ValvoviaPremiumsAndProvisionsTakeThePeriodsYearAndRatesAndExemptNoMoreThanTheyPay()
        gPARAMS02.SalarioMinimoDf = 100
        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Campos As Reflection.FieldInfo() = {Tablas.GetField("dbPORCIMSS"), Tablas.GetField("gdtREgPATRONALES"), Tablas.GetField("dbTIPOSINTEGRACION")}
        Dim Antes As Object() = Campos.Select(Function(c) c.GetValue(Nothing)).ToArray()
        Dim Tasas As New DataTable
        Tasas.Columns.Add("FECHA", GetType(Date))
        For Each columna As String In "cfp cpp pdp crpp ivp guard ivst retiro cvp APINF".Split(" "c)
            Tasas.Columns.Add(columna, GetType(Double))
        Next
        Tasas.Rows.Add(#1/1/2024#, 0, 0, 2, 0, 0, 0, 0, 0, 0, 0)
        Tasas.Rows.Add(#6/1/2025#, 0, 0, 4, 0, 0, 0, 0, 0, 0, 0)
        Dim Registros As New DataTable
        Registros.Columns.Add("CLAVE_TRABAJADOR")
        Dim Tipos As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            Tipos.Columns.Add(columna)
        Next
        Tipos.Rows.Add("A", "1", "15", "12", "25")
        Tipos.Rows.Add("A", "2", "30", "24", "50")
        ConTablas(
            Sub()
                Campos(0).SetValue(Nothing, Tasas)
                Campos(1).SetValue(Nothing, Registros)
                Campos(2).SetValue(Nothing, Tipos)
                Try
                    Dim F As New CLS_VALVOVIA
                    Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .SueldoIntegrado = 500, .ClaveSucursal = "1", .TipoTrabajador = "A",
                                                       .f_vaca = 12, .f_pvaca = 25, .FechaIngreso = #3/20/2019#}
                    Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 EXEN PGR1 21R DNOM DPEND DAUS DINCAP PROIV PROCV PIMSP AGUI PROPV", "20 20A 21 21R", "")
                    C.Item("20").Total = 4000
                    F.p_21_PRIMA_VACACIONAL_PROPORCIONAL_(T, New CLS_PERIODO, C, Nothing)
                    F.p_21_R_PRIMA_VACACIONAL_ANIVERSARIO_(T, New CLS_PERIODO With {.Ejercicio = 2024, .FechaInicial = #3/16/2024#, .FechaFinal = #3/31/2024#}, C, Nothing)
                    Assert.Equal(1000.0, C.Item("21").Exento)
                    Assert.Equal(0.0, C.Item("21").Gravado)
                    Assert.Equal(1200.0, C.Item("21R").Total)
                    Assert.Equal(1200.0, C.Item("21R").Exento)

                    T.SueldoDiario = 365
                    T.FechaIngreso = #12/15/2023#
                    C.Item("DNOM").Total = 15
                    Dim P As New CLS_PERIODO With {.FechaInicial = #1/1/2024#, .FechaFinal = #1/15/2024#, .Dias = 15}
                    F.c_PIMSP_PROVISION_IMSS_(T, P, C)
                    F.c_AGUI_PROVISION_AGUINALDO_(T, P, C)
                    F.c_PROPV_PROVISION_PRIMA_VACACIONES_(T, P, C)
                    Assert.Equal(150.0, C.Item("PIMSP").Total, 2)
                    Assert.Equal(225.0, C.Item("AGUI").Total, 2)
                    Assert.Equal(45.0, C.Item("PROPV").Total, 2)
                Finally
                    For i As Integer = 0 To 2
                        Campos(i).SetValue(Nothing, Antes(i))
                    Next
                End Try
            End Sub)
    End Sub

    ''' <summary>
    ''' VALVOVIA: key 1 is not in the social-welfare, 2% payroll tax and IETU lists "101"; paid leave captured as
    ''' 3 days is paid (1200 at 400); captured vouchers keep their exempt split on 45; other deductions (65) never go
    ''' below zero when deductions leave less than the remainder; and food aid over the gross limit is at least 250.
    ''' </summary>
    <Fact>
    Public Sub ValvoviaMatchesWholeKeysPaysCapturedLeaveSplitsTheVouchersAndChargesNoNegativeDeduction()
        Dim Antes As Object() = {gPARAMS02.ConceptosPrevisionSocial, gPARAMS02.Conceptos2pSn, gPARAMS02.ConceptosIETU, gPARAMS02._2PorcientoSobreNomina}
        gPARAMS02.ConceptosPrevisionSocial = "101,"
        gPARAMS02.Conceptos2pSn = "101,"
        gPARAMS02.ConceptosIETU = "101"
        gPARAMS02._2PorcientoSobreNomina = 0.02
        gPARAMS02.SalarioMinimoDf = 100
        gPARAMS02.SalarioMinimoZona = 100
        Dim F As New CLS_VALVOVIA
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("1 101 49 EX49 2%SN B2%N BIETU DVIG DVAC DIASC DAUS 02I 45 EXEN PGR1 PERC DEDU REMA 65 39", "1 101 02I 45 39", "65")
        C.Item("1").Total = 100
        C.Item("101").Total = 200
        C.Item("DVIG").Total = 15
        C.Item("02I").Capturado = True
        C.Item("02I").Cap1 = 3
        C.Item("45").Capturado = True
        C.Item("45").Cap1 = 1000
        C.Item("REMA").Capturado = True
        C.Item("REMA").Cap1 = 300
        C.Item("PERC").Total = 5000
        C.Item("DEDU").Total = 4900
        Try
            F.c_49_PREVISION_SOCIAL_(T, New CLS_PERIODO, C)
            F.c_DOS_POR_CIENTO_SN_(T, New CLS_PERIODO, C)
            F.p_02I_PermisoCSueldo(T, New CLS_PERIODO, C, Nothing, Nothing, Nothing)
            F.p_45_ValesDespensa(T, New CLS_PERIODO, C, Nothing, Nothing, Nothing)
            F.d_65_OTRAS_DEDUCCIONES_(T, New CLS_PERIODO, C)
        Finally
            gPARAMS02.ConceptosPrevisionSocial = Antes(0)
            gPARAMS02.Conceptos2pSn = Antes(1)
            gPARAMS02.ConceptosIETU = Antes(2)
            gPARAMS02._2PorcientoSobreNomina = Antes(3)
        End Try

        Assert.Equal(200.0, C.Item("49").Total)
        Assert.Equal(4.0, C.Item("2%SN").Total, 6)
        Assert.Equal(200.0, C.Item("BIETU").Total)
        Assert.Equal(1200.0, C.Item("02I").Total)
        Assert.Equal(1000.0, C.Item("45").Exento)
        Assert.Equal(0.0, C.Item("45").Gravado)
        Assert.Equal(0.0, C.Item("65").Total)

        C.Item("REMA").Cap1 = 7000
        C.Item("PERC").Total = 7000
        C.Item("DEDU").Total = 0
        F.p_39_AYUDA_ALIMENTOS_(T, New CLS_PERIODO, C)
        Assert.Equal(250.0, C.Item("39").Total)
    End Sub

    ''' <summary>
    ''' VALVOVIA's settlement (CLS_VALVOVIA_fin): the aguinaldo of a 2023 leave runs from 1 January 2023 (15 days at
    ''' 365, 3000 of them exempt); an indemnity given in months pays 30 days a month, for F05 at the rate in Cap3; the savings
    ''' box pays the balance of its deduction 64.
    ''' </summary>
    <Fact>
    Public Sub ValvoviaSettlementPaysTheLeaveYearsAguinaldoIndemnityMonthsAndTheSavingsBox()
        Dim Fin As New CLS_VALVOVIA_fin
        ConTablas(
            Sub()
                Dim T As New CLS_TRABAJADORc With {.Clave = "9070", .SueldoDiario = 365, .ClaveSucursal = "1", .PrestacionAguinaldo = 15,
                                                   .FechaIngreso = #1/1/2020#, .FechaBaja = #12/31/2023#}
                Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 PGR2 32A PGR3", "30 32A", "")
                Fin.p_30_AguinaldoProporcion(T, New CLS_PERIODO, A, Conceptos("EX30", "", ""), New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01"})
                Assert.Equal(15.0, A.Item("30").Cap1, 6)
                Assert.Equal(5475.0, A.Item("30").Total, 6)
                Assert.Equal(3000.0, A.Item("30").Exento)
            End Sub)

        For Each clave As String In {"F01", "F05"}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("32", "32", "")
            C.Item("32").Cap3 = 400
            Fin.p_32_Indemnizacion(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO, C,
                                   New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = clave, .IndemnizacionMeses = 3, .AntiguedadMeses = 40})
            Assert.Equal(90.0, C.Item("32").Cap1)
            Assert.Equal(36000.0, C.Item("32").Total)
        Next
        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
        Dim Y As CLS_COLLECTION_CONCEPTOS = Conceptos("49Y", "49Y", "")
        Fin.p_49Y_LiquidacionCajaAhorro(New CLS_TRABAJADORc, New CLS_PERIODO, Y, Nothing, S)
        Assert.Equal(1500.0, Y.Item("49Y").Total)
    End Sub

    ''' <summary>
    ''' TELVEDEX: a week given in two rows is paid once (9 double hours at 800 / 8 x 2, 500 of them exempt, the
    ''' week's cap of 5 minimum wages of 100), a truncated week is not paid, and fixed double hours get no exemption once
    ''' the week's cap is used up.
    ''' </summary>
    <Fact>
    Public Sub TelvedexOvertimePaysAWeekInTwoRowsOnceSkipsTheTruncatedWeekAndExemptsNoFixedHoursPastTheCap()
        gPARAMS02.SalarioMinimoDf = 100
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 10C PGR1 EXEN", "10 11 17 18 10C", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 5, .HorasExtra_fijas = 7})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 4})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 2, .IsSemanaTrunca = True})
        Call New CLS_TELVEDEX().p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 800}, New CLS_PERIODO, C, H)

        Assert.Equal(9.0, C.Item("10").Cap1)
        Assert.Equal(1800.0, C.Item("10").Total, 6)
        Assert.Equal(500.0, C.Item("10").Exento, 6)
        Assert.Equal(500.0, C.Item("EX10").Total, 6)
        ' 7 fixed hours at 800 / 7 x 2, all taxable.
        Assert.Equal(1600.0, C.Item("10C").Total, 6)
        Assert.Equal(0.0, C.Item("10C").Exento)
        Assert.Equal(1600.0, C.Item("10C").Gravado, 6)
    End Sub

    ''' <summary>
    ''' TELVEDEX: a January 2024 run takes the IMSS rates in force at the period's end, not today's (worker's pdt 1%
    ''' of 500 for 15 days, employer's pdp 2%), and a worker hired in December 2023 is in his first year of service for the
    ''' aguinaldo, vacation and premium provisions (15 days of 15, 12 and 12 at 25% over 365, at 365).
    ''' </summary>
    <Fact>
    Public Sub TelvedexTakesTheImssRatesOfThePeriodAndTheYearOfService()
        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Campos As Reflection.FieldInfo() = {Tablas.GetField("dbPORCIMSS"), Tablas.GetField("gdtREgPATRONALES"), Tablas.GetField("dbTIPOSINTEGRACION")}
        Dim Antes As Object() = Campos.Select(Function(c) c.GetValue(Nothing)).ToArray()
        Dim Tasas As New DataTable
        Tasas.Columns.Add("FECHA", GetType(Date))
        For Each columna As String In "cpt pdt crpt ivt cvt cvst ivst cfp cpp pdp crpp ivp guard retiro cvp APINF".Split(" "c)
            Tasas.Columns.Add(columna, GetType(Double))
        Next
        Tasas.Rows.Add(#1/1/2024#, 0, 1, 0, 0, 0, 0, 0, 0, 0, 2, 0, 0, 0, 0, 0, 0)
        Tasas.Rows.Add(#6/1/2025#, 0, 3, 0, 0, 0, 0, 0, 0, 0, 4, 0, 0, 0, 0, 0, 0)
        Dim Registros As New DataTable
        Registros.Columns.Add("CLAVE_TRABAJADOR")
        Dim Tipos As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            Tipos.Columns.Add(columna)
        Next
        Tipos.Rows.Add("A", "1", "15", "12", "25")
        Tipos.Rows.Add("A", "2", "30", "24", "50")
        gPARAMS02.SalarioMinimoDf = 100
        Campos(0).SetValue(Nothing, Tasas)
        Campos(1).SetValue(Nothing, Registros)
        Campos(2).SetValue(Nothing, Tipos)
        Try
            Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 365, .SueldoIntegrado = 500, .TipoTrabajador = "A", .FechaIngreso = #12/15/2023#}
            Dim P As New CLS_PERIODO With {.FechaInicial = #1/1/2024#, .FechaFinal = #1/15/2024#}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("52 52A PCOSM DNOM DVAC DPEND DIASC SEPD DFXV DPXP DIASZ DINCAP DIASM DIAST DAUS PIMSP PROIV PROCV AGUI PVAC PROPV", "", "52 52A")
            C.Item("DNOM").Total = 15
            Dim F As New CLS_TELVEDEX
            F.d_52_Imss(T, P, C, Conceptos("DAUS DIASP DIASM DIAST", "", ""), Nothing, Nothing)
            F.c_PIMSP_PROVISION_IMSS_(T, P, C)
            F.c_AGUI_PROVISION_AGUINALDO_(T, P, C)
            F.c_PVAC_PROVISION_VACACIONES_(T, P, C)
            F.c_PROPV_PROVISION_PRIMA_VACACIONES_(T, P, C)

            Assert.Equal(75.0, C.Item("52").Total, 2)
            Assert.Equal(150.0, C.Item("PIMSP").Total, 2)
            Assert.Equal(225.0, C.Item("AGUI").Total, 2)
            Assert.Equal(180.0, C.Item("PVAC").Total, 2)
            Assert.Equal(45.0, C.Item("PROPV").Total, 2)
        Finally
            For i As Integer = 0 To 2
                Campos(i).SetValue(Nothing, Antes(i))
            Next
        End Try
    End Sub

    ''' <summary>
    ''' TELVEDEX: the position gratuity counts pending days once (148.5 / 15 x (10 + 2)); 02302 takes the 750
    ''' compensation and 06302 the 500 one over the same 12 days, a blank position key neither; key 1 is not in the
    ''' social welfare, 2% payroll tax or IETU list "21,"; and a fixed-amount credit starting on the 10th is charged
    ''' for its 5 days (1000 x 2 / 61 x 5), prorated once.
    ''' </summary>
    <Fact>
    Public Sub TelvedexMatchesWholeKeysPaysTheGratuityOnPendingDaysOnceAndChargesALateCreditOnce()
        Dim F As New CLS_TELVEDEX
        Dim P As New CLS_PERIODO With {.FechaInicial = #1/1/2024#, .FechaFinal = #1/15/2024#, .Dias = 15, .Dias_Bim = 61}
        Dim Pagos As New List(Of Double)
        For Each puesto As String In {"02302", "", "06302"}
            Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .ClavePuesto = puesto}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG DVAC DPEND DIASC DIASZ SEPD DIASF DIASS 13 16 PGR1", "13 16", "")
            C.Item("DVIG").Total = 10
            C.Item("DPEND").Total = 2
            F.p_13_GRATIFICACIONES_(T, P, C)
            F.p_16_COMPENSACIONES_(T, P, C)
            Pagos.AddRange({C.Item("13").Total, C.Item("16").Total})
        Next
        Assert.Equal({118.8, 600.0, 0.0, 0.0, 118.8, 400.0}, Pagos.Select(Function(x) Math.Round(x, 2)).ToArray())

        Dim prevision As String = gPARAMS02.ConceptosPrevisionSocial, dosPorCiento As String = gPARAMS02.Conceptos2pSn, ietu As String = gPARAMS02.ConceptosIETU
        gPARAMS02.ConceptosPrevisionSocial = "21,"
        gPARAMS02.Conceptos2pSn = "21,"
        gPARAMS02.ConceptosIETU = "21,"
        Try
            Dim L As CLS_COLLECTION_CONCEPTOS = Conceptos("1 DNOM DPEND 45 49 EX49 2%SN B2%N BIETU", "1", "")
            L.Item("1").Total = 100
            F.c_49_PREVISION_SOCIAL_(New CLS_TRABAJADORc, P, L)
            F.c_DOS_POR_CIENTO_SN_(New CLS_TRABAJADORc, P, L)
            Assert.Equal(0.0, L.Item("49").Total)
            Assert.Equal(0.0, L.Item("B2%N").Total)
            Assert.Equal(0.0, L.Item("BIETU").Total)
        Finally
            gPARAMS02.ConceptosPrevisionSocial = prevision
            gPARAMS02.Conceptos2pSn = dosPorCiento
            gPARAMS02.ConceptosIETU = ietu
        End Try

        Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("56 DVIG DVAC DIASC DPEND SEPD DFXV DIASZ", "", "56")
        D.Item("DVIG").Total = 15
        F.d_56_CreditoInfonavit(New CLS_TRABAJADORc With {.Clave = "1001", .TipoCredito = 2, .ValorCredito = 1000, .FechaIniciaCredito = #1/10/2024#}, P, D, Nothing, Nothing, Nothing)
        Assert.Equal(163.93, D.Item("56").Total, 2)
    End Sub

    ''' <summary>
    ''' TELVEDEX's settlement: the proportional aguinaldo runs over the leave year (all of 2023 gives the 15 days at
    ''' 200, 3000, exactly the cap of 30 minimum wages, so all exempt); an indemnity given in months pays 30 days a month,
    ''' at the daily wage or, for F05, at the rate in Cap3; a premium
    ''' captured as 25% alone takes it of the vacation pay (2000); and the savings box pays the balance of deduction 64.
    ''' </summary>
    <Fact>
    Public Sub TelvedexSettlementPaysTheLeaveYearsAguinaldoIndemnityMonthsThePremiumAndTheSavingsBox()
        Dim F As New CLS_TELVEDEX_fin
        ConTablas(
            Sub()
                gPARAMS02.SalarioMinimoDf = 100
                Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30", "30", "")
                F.p_30_AguinaldoProporcion(New CLS_TRABAJADORc With {.Clave = "9066", .SueldoDiario = 200, .ClaveSucursal = "1", .PrestacionAguinaldo = 15}, New CLS_PERIODO, A,
                                           Conceptos("EX30", "", ""), New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = #1/1/2020#, .FechaBaja = #12/31/2023#})
                Assert.Equal(15.0, A.Item("30").Cap1, 6)
                Assert.Equal(3000.0, A.Item("30").Total, 6)
                Assert.Equal(3000.0, A.Item("30").Exento, 6)
            End Sub)

        Dim T As New CLS_TRABAJADORc With {.SueldoDiario = 400}
        For Each clave As String In {"F01", "F05"}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("32 32A PGR3", "32 32A", "")
            C.Item("32").Cap3 = 400
            Dim Q As New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = clave, .IndemnizacionMeses = 3, .AntiguedadMeses = 40}
            F.p_32_Indemnizacion(T, New CLS_PERIODO, C, Q)
            Assert.Equal(90.0, C.Item("32").Cap1)
            Assert.Equal(36000.0, C.Item("32").Total)
        Next

        Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 PGR1 49Y", "20 20A 21 49Y", "")
        V.Item("20A").Total = 2000
        V.Item("21").Capturado = True
        V.Item("21").Cap2 = 25
        F.p_21_PRIMA_VACACIONAL_FIN_(T, New CLS_PERIODO, V, Nothing, New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01"})
        Assert.Equal(500.0, V.Item("21").Total)
        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
        F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, V, Nothing, S)
        Assert.Equal(1500.0, V.Item("49Y").Total)
    End Sub

    ''' <summary>
    ''' TELBEREN: overtime of one week has one week's exempt ceiling (5 minimum wages of 100, not 10), the rest
    ''' day gets only what the double hours left of it, and captured triple hours stay as captured.
    ''' </summary>
    <Fact>
    Public Sub TelberenOvertimeTakesOneWeeksCeilingSharesItWithTheRestDayAndKeepsCapturedTripleHours()
        ConTablas(
            Sub()
                Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .ClaveSucursal = "1"}
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 BIMS 17 EX17 18 EX18 PGR1 EXEN", "10 11 17 18", "")
                C.Item("11").Cap1 = 3
                Dim H As New CLS_TIEMPoEXTRA_COLLECTION
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 5, .HorasExtraActuales = 20, .DescansoActuales = 1})
                Call New CLS_TELBEREN().p_10_HORAS_EXTRAS_(T, New CLS_PERIODO, C, H)
                ' 18 double hours 1800, 500 exempt; the rest day 800, nothing left exempt; 3 triple hours 450.
                Assert.Equal(500.0, C.Item("EX10").Total)
                Assert.Equal(0.0, C.Item("EX18").Total)
                Assert.Equal(800.0, C.Item("18").Gravado)
                Assert.Equal(3.0, C.Item("11").Cap1)
                Assert.Equal(450.0, C.Item("11").Total)
            End Sub)
    End Sub

    ''' <summary>
    ''' TELBEREN's and VALMEVEL's provisions: a worker hired in December is in his first year of service in the
    ''' next January, so the aguinaldo, vacation and premium provisions read the factor row of year 1.
    ''' </summary>
    <Fact>
    Public Sub TelberenAndValmevelProvisionsTakeTheYearOfServiceInProgress()
        Dim tabla As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            tabla.Columns.Add(columna)
        Next
        tabla.Rows.Add("A", "1", 15, 12, 25)
        tabla.Rows.Add("A", "2", 30, 14, 50)
        Dim campo = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS").GetField("dbTIPOSINTEGRACION")
        Dim antes As Object = campo.GetValue(Nothing)
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #12/1/2023#}
        Dim P As New CLS_PERIODO With {.FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#}
        Try
            campo.SetValue(Nothing, tabla)
            For Each F As Object In New Object() {New CLS_TELBEREN, New CLS_VALMEVEL}
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG DVAC DPEND DNOM AGUI PVAC PROPV", "", "")
                C.Item("DVIG").Total = 15
                C.Item("DNOM").Total = 15
                F.c_AGUI_PROVISION_AGUINALDO_(T, P, C)
                F.c_PVAC_PROVISION_VACACIONES_(T, P, C)
                F.c_PROPV_PROVISION_PRIMA_VACACIONES_(T, P, C)
                ' 15, 12 and 12 x 25% days a year over 15 days at 365.
                Assert.Equal(225.0, C.Item("AGUI").Total, 2)
                Assert.Equal(180.0, C.Item("PVAC").Total, 2)
                Assert.Equal(45.0, C.Item("PROPV").Total, 2)
            Next
        Finally
            campo.SetValue(Nothing, antes)
        End Try
    End Sub

    ''' <summary>
    ''' VALMEVEL: overtime of a week given in two rows is priced once, a truncated week is not priced, and the
    ''' exempt ceiling (5 minimum wages of 100) is shared once: 200 and 100 to the double hours of two weeks leave 200 to
    ''' the rest day.
    ''' </summary>
    <Fact>
    Public Sub ValmevelOvertimePaysAWeekOnceSkipsATruncatedWeekAndSharesTheCeilingOnce()
        ConTablas(
            Sub()
                Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .ClaveSucursal = "1"}
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 PGR1 EXEN", "10 11 17 18", "")
                Dim H As New CLS_TIEMPoEXTRA_COLLECTION
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 2})
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 2})
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 2, .DescansoActuales = 1})
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 3, .HorasExtraActuales = 4, .IsSemanaTrunca = True})
                Call New CLS_VALMEVEL().p_10_HORAS_EXTRAS_(T, New CLS_PERIODO, C, H)
                ' 6 double hours at 100 an hour, half exempt; the rest day 800.
                Assert.Equal(6.0, C.Item("10").Cap1)
                Assert.Equal(600.0, C.Item("10").Total)
                Assert.Equal(300.0, C.Item("EX10").Total)
                Assert.Equal(800.0, C.Item("18").Total)
                Assert.Equal(200.0, C.Item("EX18").Total)
            End Sub)
    End Sub

    ''' <summary>
    ''' VALMEVEL: captured paid leave is paid; a weekly worker absent 6 days works none; the anniversary premium is
    ''' paid when the anniversary of the period's year falls in it (12 days at 400 and 25%); the vouchers' split sits on
    ''' 45; the 2% and IETU lists take whole keys (1 is not in "21,"); and a zero projected tax clears 51 and 51A.
    ''' </summary>
    <Fact>
    Public Sub ValmevelPaysLeaveAndTheAnniversaryPremiumChargesAnAbsentWeekMatchesWholeKeysAndClearsAZeroTax()
        ConTablas(
            Sub()
                Dim vigencia As String = gPARAMS02.PagoVigencia, dosPorCiento As String = gPARAMS02.Conceptos2pSn
                Dim ietu As String = gPARAMS02.ConceptosIETU, factor As Double = gPARAMS02._2PorcientoSobreNomina
                Dim F As New CLS_VALMEVEL
                Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .ClaveSucursal = "1", .ClaveTipoNomina = "1",
                                                   .DiasTrabajados = 7, .FechaIngreso = #3/20/2019#, .f_vaca = 12, .f_pvaca = 25}
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC DVAC DDESC DIASF DINCAP DIASM DIAST DIASO DIASP DIASR DIASS DVIG 21 EX21 45 49 EX49 PGR1 EXEN 1 2%SN B2%N BIETU IMP1 CRED SUBS 51 51A",
                                                              "02I 21 45 49 1", "51")
                C.Item("02I").Capturado = True
                C.Item("02I").Cap1 = 2
                C.Item("DIASF").Total = 6
                C.Item("45").Capturado = True
                C.Item("45").Cap1 = 500
                C.Item("1").Total = 100
                C.Item("51").Total = 100
                C.Item("51A").Total = -50
                Try
                    gPARAMS02.PagoVigencia = "NO"
                    gPARAMS02.Conceptos2pSn = "21,"
                    gPARAMS02.ConceptosIETU = "21"
                    gPARAMS02._2PorcientoSobreNomina = 0.02
                    F.p_02I_PermisoCSueldo(T, New CLS_PERIODO, C, Nothing, Nothing, Nothing)
                    F.c_DVIG_DiasTrabajados(T, New CLS_PERIODO, C)
                    F.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(T, New CLS_PERIODO With {.FechaInicial = #3/16/2024#, .FechaFinal = #3/31/2024#}, C, Nothing)
                    F.p_45_ValesDespensa(T, New CLS_PERIODO, C, Nothing, Nothing, Nothing)
                    F.c_DOS_POR_CIENTO_SN_(T, New CLS_PERIODO, C)
                    C.Item("PGR1").Total = 0
                    F.d_51_ISPT_Proyecta(T, New CLS_PERIODO, C, Conceptos("PGR1", "", ""))
                Finally
                    gPARAMS02.PagoVigencia = vigencia
                    gPARAMS02.Conceptos2pSn = dosPorCiento
                    gPARAMS02.ConceptosIETU = ietu
                    gPARAMS02._2PorcientoSobreNomina = factor
                End Try

                Assert.Equal(800.0, C.Item("02I").Total)
                Assert.Equal(0.0, C.Item("DVIG").Total)
                Assert.Equal(1200.0, C.Item("21").Total)
                Assert.Equal(500.0, C.Item("45").Exento)
                Assert.Equal(0.0, C.Item("45").Gravado)
                Assert.Equal(24.0, C.Item("2%SN").Total, 6)
                Assert.Equal(1200.0, C.Item("BIETU").Total)
                Assert.Equal(0.0, C.Item("51").Total)
                Assert.Equal(0.0, C.Item("51A").Total)
            End Sub)
    End Sub

    ''' <summary>
    ''' VALMEVEL's settlement: the proportional aguinaldo runs over the leave year (all of 2023 gives the 15 days,
    ''' 3000 of them exempt); an indemnity given in months pays 30 days a month, at the daily wage or, for F05, at the
    ''' rate in Cap3; the vouchers' split sits on 45; and the savings box pays the balance of deduction 64.
    ''' </summary>
    <Fact>
    Public Sub ValmevelSettlementPaysTheLeaveYearsAguinaldoIndemnityMonthsAndTheSavingsBox()
        ConTablas(
            Sub()
                Dim F As New CLS_VALMEVEL_fin
                Dim T As New CLS_TRABAJADORc With {.Clave = "9066", .SueldoDiario = 365, .ClaveSucursal = "1", .PrestacionAguinaldo = 15,
                                                   .FechaIngreso = #1/1/2020#, .FechaBaja = #12/31/2023#}
                Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 PGR2", "30", "")
                F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, A, Conceptos("EX30", "", ""))
                Assert.Equal(15.0, A.Item("30").Cap1, 6)
                Assert.Equal(5475.0, A.Item("30").Total, 6)
                Assert.Equal(3000.0, A.Item("30").Exento)

                T.SueldoDiario = 400
                For Each clave As String In {"F01", "F05"}
                    Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("32", "32", "")
                    C.Item("32").Cap3 = 400
                    F.p_32_Indemnizacion(T, New CLS_PERIODO, C, New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = clave, .IndemnizacionMeses = 3, .AntiguedadMeses = 40})
                    Assert.Equal(90.0, C.Item("32").Cap1)
                    Assert.Equal(36000.0, C.Item("32").Total)
                Next
                Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("32A PGR3 DVIG DVAC 45 49 EX49 EXEN PGR1 49Y", "32A 45 49 49Y", "")
                D.Item("DVIG").Total = 15
                D.Item("45").Capturado = True
                D.Item("45").Cap1 = 500
                F.p_45_ValesDespensa_FIN(T, New CLS_PERIODO, D, Nothing, Nothing, Nothing)
                Assert.Equal(500.0, D.Item("45").Exento)
                Assert.Equal(0.0, D.Item("45").Gravado)
                Dim S As New CLS_SALDOS_COLLECTION
                S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
                F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, D, Nothing, S)
                Assert.Equal(1500.0, D.Item("49Y").Total)
            End Sub)
    End Sub
    ''' <summary>
    ''' ZENRANOR: overtime of a week given in two rows is priced once, a truncated week is not priced, and the
    ''' exempt ceiling (5 minimum wages of 100) is shared once: 150 and 150 to the double hours of two weeks leave 200
    ''' to the rest day.
    ''' </summary>
    <Fact>
    Public Sub ZenranorOvertimePaysAWeekOnceSkipsATruncatedWeekAndSharesTheCeilingOnce()
        ConTablas(
            Sub()
                Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .ClaveSucursal = "1"}
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 PGR1 EXEN", "10 11 17 18", "")
                Dim H As New CLS_TIEMPoEXTRA_COLLECTION
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 1.5})
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 1.5})
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 1})
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 3, .HorasExtraActuales = 3})
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 4, .DescansoActuales = 1})
                Call New CLS_ZENRANOR().p_10_HORAS_EXTRAS_(T, New CLS_PERIODO, C, H)
                ' Weeks 1 and 3: 6 double hours at 100 an hour, half exempt; the rest day 800 gets the 200 left.
                Assert.Equal(6.0, C.Item("10").Cap1)
                Assert.Equal(600.0, C.Item("10").Total)
                Assert.Equal(300.0, C.Item("10").Exento)
                Assert.Equal(800.0, C.Item("18").Total)
                Assert.Equal(200.0, C.Item("EX18").Total)
            End Sub)
    End Sub

    ''' <summary>
    ''' ZENRANOR: paid leave is paid whether captured or taken from DIASC; a worker hired in December is in his
    ''' first year of service in the next January, so the provisions read the factor row of year 1; the 2% and IETU
    ''' lists take whole keys (1 is not in "21,"); and the savings fund keeps a captured amount and pays a worker whose
    ''' department (1) is only part of an excluded one (10).
    ''' </summary>
    <Fact>
    Public Sub ZenranorPaysLeaveTakesTheYearOfServiceMatchesWholeKeysAndKeepsACapturedFund()
        ConTablas(
            Sub()
                Dim F As New CLS_ZENRANOR
                Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 365, .ClaveSucursal = "1", .TipoTrabajador = "A",
                                                   .FechaIngreso = #12/1/2023#, .ClaveDepartamento = "1", .ClavePuesto = "7", .CategoriaFactor = "S"}
                Dim P As New CLS_PERIODO With {.FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#}
                For Each capturado As Boolean In {True, False}
                    Dim L As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC", "02I", "")
                    L.Item("02I").Capturado = capturado
                    L.Item("02I").Cap1 = If(capturado, 2, 0)
                    L.Item("DIASC").Total = If(capturado, 0, 2)
                    F.p_02I_PermisoCSueldo(T, P, L, Nothing, Nothing, Nothing)
                    Assert.Equal(730.0, L.Item("02I").Total)
                Next

                Dim tabla As New DataTable
                For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
                    tabla.Columns.Add(columna)
                Next
                tabla.Rows.Add("A", "1", 15, 12, 25)
                tabla.Rows.Add("A", "2", 30, 14, 50)
                Dim campo = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS").GetField("dbTIPOSINTEGRACION")
                Dim antes As Object = campo.GetValue(Nothing)
                Dim dosPorCiento As String = gPARAMS02.Conceptos2pSn, ietu As String = gPARAMS02.ConceptosIETU
                Dim factor As Double = gPARAMS02._2PorcientoSobreNomina, depto As String = gPARAMS02.NoPagaFondoDepto
                Dim fondo As Double = gPARAMS02.FondoAhorroSp
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG DVAC DPEND DNOM AGUI PVAC PROPV 1 21 2%SN B2%N BIETU", "1 21", "")
                C.Item("DNOM").Total = 15
                C.Item("1").Total = 100
                C.Item("21").Total = 1200
                Dim N As CLS_COLLECTION_CONCEPTOS = Conceptos("42 EX42 EXEN DVIG DVAC SEPD DIASC DPEND DAUS DNOM 14", "42", "")
                N.Item("42").Capturado = True
                N.Item("42").Cap1 = 500
                Dim G As CLS_COLLECTION_CONCEPTOS = Conceptos("42 EX42 EXEN DVIG DVAC SEPD DIASC DPEND DAUS DNOM 14", "42", "")
                G.Item("DNOM").Total = 10
                Try
                    campo.SetValue(Nothing, tabla)
                    gPARAMS02.Conceptos2pSn = "21,"
                    gPARAMS02.ConceptosIETU = "21"
                    gPARAMS02._2PorcientoSobreNomina = 0.02
                    gPARAMS02.NoPagaFondoDepto = "10,"
                    gPARAMS02.FondoAhorroSp = 0.1
                    F.c_AGUI_PROVISION_AGUINALDO_(T, P, C)
                    F.c_PVAC_PROVISION_VACACIONES_(T, P, C)
                    F.c_PROPV_PROVISION_PRIMA_VACACIONES_(T, P, C)
                    F.c_DOS_POR_CIENTO_SN_(T, P, C)
                    F.p_42_FondoAhorro(T, P, N, Nothing, Nothing, Nothing, "N")
                    F.p_42_FondoAhorro(T, P, G, Nothing, Nothing, Nothing, "N")
                Finally
                    campo.SetValue(Nothing, antes)
                    gPARAMS02.Conceptos2pSn = dosPorCiento
                    gPARAMS02.ConceptosIETU = ietu
                    gPARAMS02._2PorcientoSobreNomina = factor
                    gPARAMS02.NoPagaFondoDepto = depto
                    gPARAMS02.FondoAhorroSp = fondo
                End Try
                ' 15, 12 and 12 x 25% days a year over 15 days at 365.
                Assert.Equal(225.0, C.Item("AGUI").Total, 2)
                Assert.Equal(180.0, C.Item("PVAC").Total, 2)
                Assert.Equal(45.0, C.Item("PROPV").Total, 2)
                Assert.Equal(24.0, C.Item("2%SN").Total, 6)
                Assert.Equal(1200.0, C.Item("BIETU").Total)
                Assert.Equal(500.0, N.Item("42").Total)
                ' 10 days at 365, at 10%.
                Assert.Equal(365.0, G.Item("42").Total, 6)
            End Sub)
    End Sub

    ''' <summary>
    ''' ZENRANOR's and BAHIA's settlements: the proportional aguinaldo runs over the leave year (all of 2023 gives
    ''' the 15 days, 3000 of them exempt), and after a bonus already paid this year Cap1 keeps the days still due; an
    ''' indemnity given in months pays 30 days a month, at the daily wage or, for F05, at the rate in Cap3; and the
    ''' savings box pays the balance of deduction 64.
    ''' </summary>
    <Fact>
    Public Sub ZenranorAndBahiaSettlementsPayTheLeaveYearsAguinaldoIndemnityMonthsAndTheSavingsBox()
        ConTablas(
            Sub()
                gPARAMS02.SalarioMinimoDf = 100
                Dim Z As New CLS_ZENRANOR_fin, B As New CLS_BAHIA_fin
                Dim T As New CLS_TRABAJADORc With {.Clave = "9066", .SueldoDiario = 365, .ClaveSucursal = "1", .PrestacionAguinaldo = 15,
                                                   .FechaIngreso = #1/1/2020#, .FechaBaja = #12/31/2023#}
                Dim Q As New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = #1/1/2020#, .FechaBaja = #12/31/2023#}
                For Each pagado As Double In {0, 1825}
                    Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 PGR2", "30", "")
                    Dim U As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30", "", "")
                    U.Item("30").AcumuladoAnual = pagado
                    Z.p_30_AguinaldoProporcion(T, New CLS_PERIODO, A, U, Q)
                    Assert.Equal((5475.0 - pagado) / 365, A.Item("30").Cap1, 6)
                    Assert.Equal(5475.0 - pagado, A.Item("30").Total, 6)
                    Assert.Equal(3000.0, A.Item("30").Exento, 6)
                Next
                Dim BA As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 PGR2", "30", "")
                B.p_30_AguinaldoProporcion(T, New CLS_PERIODO, BA, Conceptos("EX30", "", ""))
                Assert.Equal(5475.0, BA.Item("30").Total, 6)

                T.SueldoDiario = 400
                For Each clave As String In {"F01", "F05"}
                    For Each F As Object In New Object() {Z, B}
                        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("32", "32", "")
                        C.Item("32").Cap3 = 400
                        F.p_32_Indemnizacion(T, New CLS_PERIODO, C, New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = clave, .IndemnizacionMeses = 3, .AntiguedadMeses = 40})
                        Assert.Equal(90.0, C.Item("32").Cap1)
                        Assert.Equal(36000.0, C.Item("32").Total)
                    Next
                Next
                Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("49Y", "49Y", "")
                Dim S As New CLS_SALDOS_COLLECTION
                S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
                Z.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, D, Nothing, S)
                Assert.Equal(1500.0, D.Item("49Y").Total)
            End Sub)
    End Sub

    ''' <summary>
    ''' WELREVO's settlement (CLS_WELREVO_fin): a dismissal whose type gives 3 indemnity months and 20 days a year
    ''' of seniority pays 32A the 20 days a year (3 years at 400); a settlement run in a later year pays the aguinaldo of
    ''' the leave year (20 October to 31 December, 73 days of 15 / 365 at 400); captured vacation days keep their
    ''' fraction; and the vouchers exempt only what this month's earlier 2500 left of the cap (30 minimum wages of 100).
    ''' </summary>
    <Fact>
    Public Sub WelrevoSettlementPaysTheSeniorityIndemnityTheLeaveYearsAguinaldoVacationDaysAndTheVouchersCap()
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_WELREVO_fin
        Dim T As New CLS_TRABAJADORc With {.Clave = "7777", .SueldoDiario = 400, .Antiguedad = 3, .PrestacionAguinaldo = 15, .ClaveSucursal = "1"}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("32A 30 EX30 20B 45 EX49 EXEN PGR1 DVIG DIAS DPEND", "32A 30 20B 45", "")
        F.p_32A_INDEMNIZACION_(T, New CLS_PERIODO, C, New FINIQUITOS.CLS_FINIQUITO With {.IndemnizacionMeses = 3, .AntiguedadDias = 20})
        Assert.Equal(20.0, C.Item("32A").Cap1)
        Assert.Equal(24000.0, C.Item("32A").Total)
        ConTablas(
            Sub()
                Dim Baja As New Date(Date.Today.Year - 1, 12, 31)
                F.p_30_AGUINALDO_(T, New CLS_PERIODO, C, Conceptos("EX30", "", ""), New FINIQUITOS.CLS_FINIQUITO With {.FechaIngreso = New Date(Baja.Year, 10, 20), .FechaBaja = Baja})
            End Sub)
        Assert.Equal(1200.0, C.Item("30").Total, 6)

        C.Item("20B").Capturado = True
        C.Item("20B").Cap1 = 2.5
        F.p_20B_LiqSaldoVacaciones(T, New CLS_PERIODO, C, New FINIQUITOS.CLS_FINIQUITO)
        Assert.Equal(1000.0, C.Item("20B").Total)

        C.Item("45").Capturado = True
        C.Item("45").Cap1 = 1000
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("45", "", "")
        A.Item("45").AcumuladoMensual = 2500
        F.p_45_VALES_DESPENSA_fin_(T, New CLS_PERIODO, C, A)
        Assert.Equal(500.0, C.Item("45").Exento)
        Assert.Equal(500.0, C.Item("45").Gravado)
    End Sub

    ''' <summary>
    ''' WELREVO: triple hours captured on 11 are paid as captured (2 hours at 400 / 8 x 3); an attendance premium
    ''' captured in its second field alone is paid; and key 1 is not in the 2% payroll tax list "21,".
    ''' </summary>
    <Fact>
    Public Sub WelrevoPaysCapturedTripleHoursAndAttendancePremiumAndMatchesWholeKeys()
        Dim F As New CLS_WELREVO
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .ClaveDepartamento = "0100"}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 BIMS 17 EX17 18 EX18 PGR1 EXEN 41 PERC 1 21 2%SN", "10 11 17 18 41 1 21", "")
        C.Item("11").Capturado = True
        C.Item("11").Cap1 = 2
        F.p_10_HORAS_EXTRAS_(T, New CLS_PERIODO, C, New CLS_TIEMPoEXTRA_COLLECTION)
        Assert.Equal(2.0, C.Item("11").Cap1)
        Assert.Equal(300.0, C.Item("11").Total)

        C.Item("41").Cap2 = 250
        F.p_41_PREMIO_ASISTENCIA_(T, New CLS_PERIODO, C)
        Assert.Equal(250.0, C.Item("41").Total)

        Dim Antes As Object() = {gPARAMS02.Conceptos2pSn, gPARAMS02._2PorcientoSobreNomina}
        C.Item("1").Total = 100
        C.Item("21").Total = 50
        Try
            gPARAMS02.Conceptos2pSn = "21,"
            gPARAMS02._2PorcientoSobreNomina = 0.02
            F.c_DOS_POR_CIENTO_SN_(T, New CLS_PERIODO, C)
        Finally
            gPARAMS02.Conceptos2pSn = Antes(0)
            gPARAMS02._2PorcientoSobreNomina = Antes(1)
        End Try
        Assert.Equal(1.0, C.Item("2%SN").Total, 6)
    End Sub

    ''' <summary>
    ''' CRYSTAL_SFO_504: paid-leave days, left out of the days in force, are paid by 02I at the daily wage, counted
    ''' (3 days) or captured (2 days), as 02P pays the paternity leave.
    ''' </summary>
    <Fact>
    Public Sub CrystalSfo504PaysPaidLeaveDaysCountedOrCaptured()
        Dim F As New CLS_CRYSTAL_SFO_504
        Dim T As New CLS_TRABAJADORc With {.SueldoDiario = 400}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC", "02I", "")
        C.Item("DIASC").Total = 3
        F.p_02I_PermisoCSueldo(T, New CLS_PERIODO, C, Nothing, Nothing, Nothing)
        Assert.Equal(1200.0, C.Item("02I").Total)
        C.Item("02I").Capturado = True
        C.Item("02I").Cap1 = 2
        F.p_02I_PermisoCSueldo(T, New CLS_PERIODO, C, Nothing, Nothing, Nothing)
        Assert.Equal(800.0, C.Item("02I").Total)
    End Sub

    ''' <summary>
    ''' WELDETEC_CV: a captured vacation premium of 1000 with more than the year's 15 UMA of 100 already exempt is
    ''' all taxable, not exempt below zero; in its settlement, vouchers of 500 with 2800 paid this month exempt only the 200
    ''' left of the month's 30 minimum wages, and the proportional aguinaldo of a leave on 31 December 2023 runs over 2023
    ''' (15 days at 200, 3000, exactly the cap of 30 minimum wages, so all exempt).
    ''' </summary>
    <Fact>
    Public Sub WeldetecCvExemptsNoMoreThanTheCapsLeaveAndPaysTheLeaveYearsAguinaldo()
        ConTablas(
            Sub()
                gPARAMS02.UMA_Diario = 100
                gPARAMS02.SalarioMinimoDf = 100
                Dim F As New CLS_WELDETEC_CV_fin
                Dim T As New CLS_TRABAJADORc With {.Clave = "9072", .SueldoDiario = 200, .ClaveSucursal = "1", .PrestacionAguinaldo = 15}
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 45 EX49 EXEN PGR1 DVIG DVAC DPEND 30 EX30", "21 45 30", "")
                C.Item("21").Capturado = True
                C.Item("21").Cap2 = 1000
                C.Item("21").Exento_UMA = True
                Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("EX21 45 EX30", "", "")
                A.Item("EX21").AcumuladoAnual = 2000
                A.Item("45").AcumuladoMensual = 2800
                F.p_21_PRIMA_VACACIONAL_(T, New CLS_PERIODO, C, A)
                Assert.Equal(0.0, C.Item("EX21").Total)
                Assert.Equal(1000.0, C.Item("21").Gravado)

                C.Item("45").Capturado = True
                C.Item("45").Cap1 = 499
                F.p_45_VALES_DESPENSA_(T, New CLS_PERIODO, C, A)
                Assert.Equal(500.0, C.Item("45").Total)
                Assert.Equal(200.0, C.Item("45").Exento)

                F.p_30_AGUINALDO_(T, New CLS_PERIODO, C, A, New FINIQUITOS.CLS_FINIQUITO With {.FechaIngreso = #1/1/2020#, .FechaBaja = #12/31/2023#})
                Assert.Equal(3000.0, C.Item("30").Total)
                Assert.Equal(3000.0, C.Item("30").Exento)
            End Sub)
    End Sub

    ''' <summary>
    ''' WELDETEC_CV: a worker hired in December is in his first year of service in the next January, so the
    ''' aguinaldo, vacation and premium provisions read the factor row of year 1; and the 2% payroll tax list, typed with
    ''' spaces, takes 11 and not 1.
    ''' </summary>
    <Fact>
    Public Sub WeldetecCvProvisionsTakeTheYearOfServiceInProgressAndTheTwoPercentListWholeKeys()
        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Campos As Reflection.FieldInfo() = {Tablas.GetField("dbTIPOSINTEGRACION"), Tablas.GetField("gdtFALTAS")}
        Dim Antes As Object() = Campos.Select(Function(c) c.GetValue(Nothing)).ToArray()
        Dim Lista As String = gPARAMS02.Conceptos2pSn, factor As Double = gPARAMS02._2PorcientoSobreNomina
        Dim Tipos As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            Tipos.Columns.Add(columna)
        Next
        Tipos.Rows.Add("A", "1", 15, 12, 25)
        Tipos.Rows.Add("A", "2", 30, 14, 50)
        Dim Faltas As New DataTable
        For Each columna As String In {"cve146", "fha194", "tipo"}
            Faltas.Columns.Add(columna)
        Next
        Campos(0).SetValue(Nothing, Tipos)
        Campos(1).SetValue(Nothing, Faltas)
        gPARAMS02.Conceptos2pSn = "5, 11,"
        gPARAMS02._2PorcientoSobreNomina = 0.02
        Try
            Dim F As New CLS_WELDETEC_CV
            Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #12/1/2023#}
            Dim P As New CLS_PERIODO With {.FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG DVAC DPEND PROAG AGUI PVAC PROPV 1 11 2%SN", "1 11", "")
            C.Item("DVIG").Total = 15
            C.Item("1").Total = 1000
            C.Item("11").Total = 500
            F.c_PROAG_PROVISION_AGUINALDO_(T, P, C)
            F.c_AGUI_PROVISION_AGUINALDO_(T, P, C)
            F.c_PVAC_PROVISION_VACACIONES_(T, P, C)
            F.c_PROPV_PROVISION_PRIMA_VACACIONES_(T, P, C)
            F.c_DOS_POR_CIENTO_SN_(T, P, C)
            ' 15, 12 and 12 x 25% days a year over 15 days at 365; 2% of 500.
            Assert.Equal(225.0, C.Item("PROAG").Total, 2)
            Assert.Equal(225.0, C.Item("AGUI").Total, 2)
            Assert.Equal(180.0, C.Item("PVAC").Total, 2)
            Assert.Equal(45.0, C.Item("PROPV").Total, 2)
            Assert.Equal(10.0, C.Item("2%SN").Total, 6)
        Finally
            gPARAMS02.Conceptos2pSn = Lista
            gPARAMS02._2PorcientoSobreNomina = factor
            For i As Integer = 0 To 1
                Campos(i).SetValue(Nothing, Antes(i))
            Next
        End Try
    End Sub

    ''' <summary>
    ''' RENVOTIX: at the end of January a trust worker (category C) of a fortnightly payroll, with the trust payment
    ''' on, is charged his fixed Infonavit credit for the month's 31st day too (3000 / 30 x 16), and life insurance 58A
    ''' charges nothing at month end once the month's 69 is reached; PM_PELRIRIO pays paid-leave days positive,
    ''' captured or counted in DIASC (2 days at 400).
    ''' </summary>
    <Fact>
    Public Sub RenvotixChargesTheTrustDayAndNoInsurancePastTheMonthAndPmPelririoPaysLeaveCapturedOrNot()
        Dim confianza As Boolean = gPARAMS02.PagoConfianza
        gPARAMS02.PagoConfianza = True
        Try
            Dim F As New CLS_RENVOTIX
            Dim T As New CLS_TRABAJADORc With {.Clave = "9072", .CategoriaFactor = "C", .TipoCredito = 2, .ValorCredito = 3000, .ClaveCompania = "009"}
            Dim P As New CLS_PERIODO With {.FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#, .Categoria = "QUINCENAL", .MesFin = True}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("56 DNOM DVAC DIASC DPEND SEPD 58A", "", "56 58A")
            C.Item("DNOM").Total = 15
            F.d_56_CreditoInfonavit(T, P, C, Nothing, Nothing, Nothing)
            Assert.Equal(1600.0, C.Item("56").Total, 6)

            Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("58A", "", "")
            A.Item("58A").AcumuladoMensual = 69
            T.CategoriaFactor = "S"
            F.d_58A_SEGURO_VIDA_CROC_(T, P, C, A)
            Assert.Equal(0.0, C.Item("58A").Total)
        Finally
            gPARAMS02.PagoConfianza = confianza
        End Try

        For Each capturado As Boolean In {True, False}
            Dim L As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC", "02I", "")
            L.Item("02I").Capturado = capturado
            L.Item("02I").Cap1 = If(capturado, 2, 0)
            L.Item("DIASC").Total = If(capturado, 0, 2)
            Call New CLS_PM_PELRIRIO().p_02I_PermisoCSueldo(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO, L, Nothing, Nothing, Nothing)
            Assert.Equal(800.0, L.Item("02I").Total)
        Next
    End Sub

    ''' <summary>
    ''' VELNOTRO: on a fortnight (5 minimum wages of 100 a week, 10 a fortnight) overtime skips a week marked
    ''' truncated and pays a week given in two rows once (4 hours at 400 / 8 x 2, half exempt); the holiday's exemption
    ''' (300 of its 500 cap, after the hours' 200) counts once in the week's budget, so the rest day keeps 400 exempt.
    ''' </summary>
    <Fact>
    Public Sub VelnotroOvertimePaysAWeekInTwoRowsOnceSkipsATruncatedWeekAndCountsTheHolidaysExemptionOnce()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400}
        Dim P As New CLS_PERIODO With {.Categoria = "Q"}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 10C 17 EX17 18 EX18 PGR1 EXEN", "10 11 10C 17 18", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 4, .IsSemanaTrunca = True})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 4, .FestivoActual = 1, .DescansoActuales = 1})
        Call New CLS_VELNOTRO().p_10_HORAS_EXTRAS_(T, P, C, H)
        Assert.Equal(4.0, C.Item("10").Cap1)
        Assert.Equal(400.0, C.Item("10").Total)
        Assert.Equal(200.0, C.Item("EX10").Total)
        Assert.Equal(300.0, C.Item("EX17").Total)
        Assert.Equal(800.0, C.Item("18").Total)
        Assert.Equal(400.0, C.Item("EX18").Total)

        Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 10C 17 EX17 18 EX18 PGR1 EXEN", "10 11 10C 17 18", "")
        Dim W As New CLS_TIEMPoEXTRA_COLLECTION
        W.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 2})
        W.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 2})
        Call New CLS_VELNOTRO().p_10_HORAS_EXTRAS_(T, P, D, W)
        Assert.Equal(4.0, D.Item("10").Cap1)
        Assert.Equal(400.0, D.Item("10").Total)
    End Sub

    ''' <summary>
    ''' VELNOTRO: lateness rows of the period are counted (2 R rows); a subsidy complement captured in its second
    ''' field is paid; fixed hours exempt only what 10, 17 and 18 leave of the week's 500 (100 after 400, none after
    ''' 600); and a week paid at the rate of the week before is taxed as that week alone (the month over its days).
    ''' </summary>
    <Fact>
    Public Sub VelnotroCountsLatenessPaysACapturedSubsidyCapsFixedHoursAndProjectsTheMonthOverItsDays()
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_VELNOTRO
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 700, .ClaveTipoNomina = "2"}
        Dim Campo As Reflection.FieldInfo = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS").GetField("gdtFALTAS")
        Dim Antes As Object = Campo.GetValue(Nothing)
        Dim Faltas As New DataTable
        For Each columna As String In {"cve146", "fha194", "tipo"}
            Faltas.Columns.Add(columna)
        Next
        Faltas.Rows.Add("1001", "10/01/2024", "R")
        Faltas.Rows.Add("1001", "11/01/2024", "R")
        Faltas.Rows.Add("1001", "12/01/2024", "F")
        Dim vigencia As String = gPARAMS02.PagoVigencia
        Dim L As CLS_COLLECTION_CONCEPTOS = Conceptos("DIASR 51E 56C", "", "51E")
        Try
            Campo.SetValue(Nothing, Faltas)
            gPARAMS02.PagoVigencia = "NO"
            Dim Inicio As New Date(2024, 1, 1), Fin As New Date(2024, 1, 15)
            F.c_DIASR_DiasRetardo(T, New CLS_PERIODO With {.FechaInicial = Inicio, .FechaFinal = Fin, .FechaCorteInicial = Inicio, .FechaCorteFinal = Fin}, L)
        Finally
            Campo.SetValue(Nothing, Antes)
            gPARAMS02.PagoVigencia = vigencia
        End Try
        Assert.Equal(2.0, L.Item("DIASR").Total)
        L.Item("51E").Cap2 = 50
        F.d_51E_ComplementoSubsidioEmpleo(T, New CLS_PERIODO, L, Nothing, Nothing, Nothing)
        Assert.Equal(50.0, L.Item("51E").Total)

        For Each usado As Double In {400, 600}
            Dim X As CLS_COLLECTION_CONCEPTOS = Conceptos("10 17 18 10C EX10 EXEN", "10 17 18 10C", "")
            X.Item("10").Exento = usado
            X.Item("10C").Capturado = True
            X.Item("10C").Cap1 = 3
            F.p_10C_HORAS_EXTRAS_FIJAS_(T, New CLS_PERIODO, X, Nothing)
            ' 3 hours at 700 / 7 x 2 = 600, half of it exempt before the week's budget.
            Assert.Equal(600.0, X.Item("10C").Total)
            Assert.Equal(If(usado = 400, 100.0, 0.0), X.Item("10C").Exento)
            Assert.Equal(If(usado = 400, 500.0, 600.0), X.Item("10C").Gravado)
        Next

        Dim dias As Double = gPARAMS02.DiasProyecta
        gPARAMS02.DiasProyecta = 30.4
        Dim Impuesto As New List(Of Double)
        For Each acumulado As Double In {0, 2800}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG SEPD DPEND DVAC DIASC DAUS DINCAP PGR1 PSGR IMP1 SUBS CRED 51 51A PERC 800", "", "")
            Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG SEPD DPEND DVAC DIASC DAUS DINCAP PGR1 PSGR IMP1 CRED", "", "")
            C.Item("DVIG").Total = 7
            C.Item("PGR1").Total = 2800
            A.Item("DVIG").AcumuladoMensual = If(acumulado = 0, 0, 7)
            A.Item("PGR1").AcumuladoMensual = acumulado
            F.d_51_ISPT_(T, New CLS_PERIODO, C, A)
            Impuesto.Add(C.Item("IMP1").Total)
        Next
        gPARAMS02.DiasProyecta = dias
        Assert.NotEqual(0.0, Impuesto(0))
        Assert.Equal(Impuesto(0), Impuesto(1), 6)
    End Sub

    ''' <summary>
    ''' VELNENEX_CV's settlement: a settlement run in a later year pays the aguinaldo of the leave year (all of 2023
    ''' gives the 15 days, 3000 of them exempt); an aguinaldo equal to the year's cap (30 minimum wages of 100) is wholly
    ''' exempt; a captured balance of four and a half vacation days pays them all; and a captured taxable income is taxed
    ''' as the same income worked out, over the month's days.
    ''' </summary>
    <Fact>
    Public Sub VelnenexCvSettlementPaysTheLeaveYearsAguinaldoExemptsItUpToTheCapAndPaysHalfDaysOfVacation()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_VELNENEX_CV_fin
        Dim T As New CLS_TRABAJADORc With {.Clave = "9066", .SueldoDiario = 365, .PrestacionAguinaldo = 15}
        Dim Q As New FINIQUITOS.CLS_FINIQUITO With {.FechaIngreso = #1/1/2020#, .FechaBaja = #12/31/2023#}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 20B PGR1", "30 20B", "")
        ConTablas(Sub() F.p_30_AGUINALDO_(T, New CLS_PERIODO, C, Conceptos("EX30", "", ""), Q))
        Assert.Equal(15.0, C.Item("30").Cap1, 6)
        Assert.Equal(5475.0, C.Item("30").Total, 6)
        Assert.Equal(3000.0, C.Item("30").Exento)

        Dim E As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30", "30", "")
        E.Item("30").Capturado = True
        E.Item("30").Cap1 = 3000
        F.p_30_AGUINALDO_(T, New CLS_PERIODO, E, Conceptos("EX30", "", ""), Q)
        Assert.Equal(3000.0, E.Item("EX30").Total)
        Assert.Equal(3000.0, E.Item("30").Exento)
        Assert.Equal(0.0, E.Item("30").Gravado)

        T.SueldoDiario = 400
        C.Item("20B").Capturado = True
        C.Item("20B").Cap1 = 4.5
        F.p_20B_LiqSaldoVacaciones(T, New CLS_PERIODO, C, Q)
        Assert.Equal(1800.0, C.Item("20B").Total)

        Dim Impuesto As New List(Of Double)
        For Each capturado As Boolean In {False, True}
            Dim I As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG DVAC DPEND PGR1 IMP1 CRED 51 51A", "", "51")
            Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG DVAC DPEND PGR1 IMP1 CRED", "", "")
            I.Item("DVIG").Total = 15
            A.Item("DVIG").AcumuladoMensual = 15
            A.Item("PGR1").AcumuladoMensual = 3000
            If capturado Then I.Item("PGR1").Cap1 = 6000 Else I.Item("PGR1").Total = 6000
            F.d_51_ISPT_(T, New CLS_PERIODO, I, A)
            Impuesto.Add(I.Item("IMP1").Total)
        Next
        Assert.NotEqual(0.0, Impuesto(0))
        Assert.Equal(Impuesto(0), Impuesto(1), 6)
    End Sub

    ''' <summary>
    ''' WELMEDEX: a week of overtime given in two rows is paid once (6 hours at 400 / 8 x 2, half exempt under 5
    ''' minimum wages of 100), and a week with a row marked truncated is not paid, whichever of its rows comes last.
    ''' </summary>
    <Fact>
    Public Sub WelmedexOvertimePaysAWeekInTwoRowsOnceAndSkipsATruncatedWeek()
        ConTablas(
            Sub()
                Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .ClaveSucursal = "1"}
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 PGR1 EXEN", "10 11 17 18", "")
                Dim H As New CLS_TIEMPoEXTRA_COLLECTION
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3})
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3})
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 2, .IsSemanaTrunca = True})
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 2})

                Call New CLS_WELMEDEX().p_10_HORAS_EXTRAS_(T, New CLS_PERIODO, C, H)

                Assert.Equal(6.0, C.Item("10").Cap1)
                Assert.Equal(600.0, C.Item("10").Total)
                Assert.Equal(300.0, C.Item("EX10").Total)
                Assert.Equal(300.0, C.Item("10").Exento)
            End Sub)
    End Sub

    ''' <summary>
    ''' WELMEDEX: paid leave captured as days is paid positive (2 x 400); the vouchers' exempt split sits on 45,
    ''' not on 49; a second period whose month already holds the same pay over the same days projects the same month,
    ''' so it withholds the same tax; and the 2% payroll tax and IETU lists, typed with spaces, take 01 and 10 but not
    ''' concept 1. SOLTANEX: the social welfare exemption EX49 stops at the minimum wage by the days (7 x 100).
    ''' </summary>
    <Fact>
    Public Sub WelmedexAndSoltanexPayLeavePositiveSplitTheVouchersProjectTheMonthMatchWholeKeysAndCapSocialWelfare()
        ConTablas(
            Sub()
                gPARAMS02.SalarioMinimoDf = 100
                Dim F As New CLS_WELMEDEX
                Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .ClaveSucursal = "1"}
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC DVIG DVAC DAUS 45 49 EX49 EXEN PGR1", "02I 45 49", "")
                C.Item("02I").Capturado = True
                C.Item("02I").Cap1 = 2
                F.p_02I_PermisoCSueldo(T, New CLS_PERIODO, C, Nothing, Nothing, Nothing)
                Assert.Equal(800.0, C.Item("02I").Total)

                C.Item("DIASC").Total = 0
                C.Item("DVIG").Total = 15
                C.Item("45").Capturado = True
                C.Item("45").Cap1 = 500
                F.p_45_ValesDespensa(T, New CLS_PERIODO, C, Nothing, Nothing, Nothing)
                Assert.Equal(500.0, C.Item("45").Exento)
                Assert.Equal(0.0, C.Item("45").Gravado)
                Assert.Equal(0.0, C.Item("49").Gravado)

                Dim dias As Double = gPARAMS02.DiasProyecta
                Dim dosPorCiento As String = gPARAMS02.Conceptos2pSn
                Dim ietu As String = gPARAMS02.ConceptosIETU
                Dim factor As Double = gPARAMS02._2PorcientoSobreNomina
                Dim prevision As String = gPARAMS02.ConceptosPrevisionSocial
                Dim Impuesto As New List(Of Double)
                Dim K As CLS_COLLECTION_CONCEPTOS = Conceptos("01 1 10 2%SN B2%N BIETU", "01 1 10", "")
                Dim S As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM DPEND 40 45 49 EX49", "40 45 49", "")
                Try
                    gPARAMS02.DiasProyecta = 30.4
                    For Each acumulado As Double In {0, 2800}
                        Dim M As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG SEPD DPEND DVAC DIASC DAUS PGR1 IMP1 SUBS CRED 51 51A 800", "", "")
                        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG DPEND DVAC PGR1 IMP1 CRED", "", "")
                        M.Item("DVIG").Total = 7
                        M.Item("PGR1").Total = 2800
                        A.Item("DVIG").AcumuladoMensual = If(acumulado = 0, 0, 7)
                        A.Item("PGR1").AcumuladoMensual = acumulado
                        F.d_51_ISPT_(T, New CLS_PERIODO, M, A)
                        Impuesto.Add(M.Item("IMP1").Total)
                    Next

                    gPARAMS02.Conceptos2pSn = "01, 10,"
                    gPARAMS02.ConceptosIETU = "01, 10"
                    gPARAMS02._2PorcientoSobreNomina = 0.02
                    K.Item("01").Total = 1000
                    K.Item("1").Total = 50
                    K.Item("10").Total = 200
                    F.c_DOS_POR_CIENTO_SN_(T, New CLS_PERIODO, K)

                    gPARAMS02.ConceptosPrevisionSocial = "40,"
                    S.Item("DNOM").Total = 7
                    S.Item("40").Total = 1000
                    Call New CLS_SOLTANEX().c_49_PREVISION_SOCIAL_(T, New CLS_PERIODO, S)
                Finally
                    gPARAMS02.DiasProyecta = dias
                    gPARAMS02.Conceptos2pSn = dosPorCiento
                    gPARAMS02.ConceptosIETU = ietu
                    gPARAMS02._2PorcientoSobreNomina = factor
                    gPARAMS02.ConceptosPrevisionSocial = prevision
                End Try

                Assert.NotEqual(0.0, Impuesto(0))
                Assert.Equal(Impuesto(0), Impuesto(1), 6)
                Assert.Equal(24.0, K.Item("2%SN").Total, 6)
                Assert.Equal(1200.0, K.Item("B2%N").Total)
                Assert.Equal(1200.0, K.Item("BIETU").Total)
                Assert.Equal(1000.0, S.Item("49").Total)
                Assert.Equal(700.0, S.Item("EX49").Total)
            End Sub)
    End Sub

    ''' <summary>
    ''' WELMEDEX's settlement and RALMEDOR's: run in a later year than the leave, the proportional aguinaldo is that
    ''' of the leave year (20 October to 31 December, 73 days of 15 / 365 at 400); an indemnity given in months pays 30
    ''' days a month, at the daily wage or, for F05, at the rate in Cap3; and the savings box pays the balance of 64.
    ''' </summary>
    <Fact>
    Public Sub WelmedexAndRalmedorSettlementsPayTheLeaveYearsAguinaldoIndemnityMonthsAndTheSavingsBox()
        ConTablas(
            Sub()
                Dim Baja As New Date(Date.Today.Year - 1, 12, 31)
                Dim T As New CLS_TRABAJADORc With {.Clave = "7777", .SueldoDiario = 400, .PrestacionAguinaldo = 15, .ClaveSucursal = "1",
                                                   .FechaIngreso = New Date(Baja.Year, 10, 20), .FechaBaja = Baja}
                Dim F As New CLS_WELMEDEX_fin
                For Each Aguinaldo As Action(Of CLS_COLLECTION_CONCEPTOS) In New Action(Of CLS_COLLECTION_CONCEPTOS)() {
                        Sub(X) F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, X, Conceptos("EX30", "", "")),
                        Sub(X) Call New CLS_RALMEDOR().p_30_AguinaldoProporcion(T, New CLS_PERIODO, X, Conceptos("EX30", "", ""))}
                    Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 PGR2", "30", "")
                    Aguinaldo(A)
                    Assert.Equal(3.0, A.Item("30").Cap1, 6)
                    Assert.Equal(1200.0, A.Item("30").Total, 6)
                Next

                For Each clave As String In {"F01", "F05"}
                    Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("32", "32", "")
                    C.Item("32").Cap3 = 400
                    F.p_32_Indemnizacion(T, New CLS_PERIODO, C, New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = clave, .IndemnizacionMeses = 3, .AntiguedadMeses = 40})
                    Assert.Equal(90.0, C.Item("32").Cap1)
                    Assert.Equal(36000.0, C.Item("32").Total)
                Next

                Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("49Y", "49Y", "")
                Dim S As New CLS_SALDOS_COLLECTION
                S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
                F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, D, Nothing, S)
                Assert.Equal(1500.0, D.Item("49Y").Total)
            End Sub)
    End Sub

    ''' <summary>
    ''' VELNOTRO's settlement: the proportional aguinaldo runs over the leave year (all of 2023 gives the 15 days,
    ''' 3000 of them exempt); an indemnity given in months pays 30 days a month, at the daily wage or, for F05, at the
    ''' rate in Cap3; and the savings box pays the balance of deduction 64.
    ''' </summary>
    <Fact>
    Public Sub VelnotroSettlementPaysTheLeaveYearsAguinaldoIndemnityMonthsAndTheSavingsBox()
        ConTablas(
            Sub()
                gPARAMS02.SalarioMinimoDf = 100
                Dim F As New CLS_VELNOTRO_fin
                Dim T As New CLS_TRABAJADORc With {.Clave = "9066", .SueldoDiario = 365, .ClaveSucursal = "1", .PrestacionAguinaldo = 15}
                Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30", "30", "")
                F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, A, Conceptos("EX30", "", ""),
                                           New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = #1/1/2020#, .FechaBaja = #12/31/2023#})
                Assert.Equal(15.0, A.Item("30").Cap1, 6)
                Assert.Equal(5475.0, A.Item("30").Total, 6)
                Assert.Equal(3000.0, A.Item("30").Exento)

                T.SueldoDiario = 400
                For Each clave As String In {"F01", "F05"}
                    Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("32", "32", "")
                    C.Item("32").Cap3 = 400
                    F.p_32_Indemnizacion(T, New CLS_PERIODO, C, New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = clave, .IndemnizacionMeses = 3, .AntiguedadMeses = 40})
                    Assert.Equal(90.0, C.Item("32").Cap1)
                    Assert.Equal(36000.0, C.Item("32").Total)
                Next

                Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("49Y", "49Y", "")
                Dim S As New CLS_SALDOS_COLLECTION
                S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
                F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, D, Nothing, S)
                Assert.Equal(1500.0, D.Item("49Y").Total)
            End Sub)
    End Sub

    ''' <summary>
    ''' WELDETEC: triple hours captured as 3 are paid once (3 x 150) over two weekly rows; a holiday captured as an
    ''' amount (1000) keeps its taxable part at the amount less the exempt part of its one worked day (400); and a credit
    ''' in times the minimum wage (type 3) with no subsidy factor charges the base by the credit (100 x 3 x 2 / 60 x 15).
    ''' </summary>
    <Fact>
    Public Sub WeldetecPaysCapturedTripleHoursOnceSplitsACapturedHolidayAndChargesATypeThreeCredit()
        gPARAMS02.SalarioMinimoDf = 100
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.FactorSubcidio = 0
        Dim F As New CLS_WELDETEC
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .TipoCredito = 3, .ValorCredito = 3}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 BIMS", "10 11 17 18", "")
        C.Item("11").Capturado = True
        C.Item("11").Cap1 = 3
        C.Item("17").Cap2 = 1000
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 2, .FestivoActual = 1})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 2})
        F.p_10_HORAS_EXTRAS_(T, New CLS_PERIODO, C, H)
        Assert.Equal(400.0, C.Item("10").Total)
        Assert.Equal(200.0, C.Item("10").Exento)
        Assert.Equal(3.0, C.Item("11").Cap1)
        Assert.Equal(450.0, C.Item("11").Total)
        Assert.Equal(1000.0, C.Item("17").Total)
        Assert.Equal(400.0, C.Item("17").Exento)
        Assert.Equal(600.0, C.Item("17").Gravado)

        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Antes As Object() = {Tablas.GetField("gdtFALTAS").GetValue(Nothing), Tablas.GetField("gdtINCAPACIDADES").GetValue(Nothing)}
        Dim Faltas As New DataTable
        For Each columna As String In {"cve146", "fha194", "tipo"}
            Faltas.Columns.Add(columna)
        Next
        Dim Incapacidades As New DataTable
        Incapacidades.Columns.Add("CLAVE_TRABAJADOR")
        Incapacidades.Columns.Add("fecha")
        Try
            Tablas.GetField("gdtFALTAS").SetValue(Nothing, Faltas)
            Tablas.GetField("gdtINCAPACIDADES").SetValue(Nothing, Incapacidades)
            Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("56 DVIG DPEND DVAC DPXP", "", "56")
            D.Item("56").AplicaUma = "SI"
            D.Item("DVIG").Total = 15
            F.d_56_CREDITO_INFONAVIT_(T, New CLS_PERIODO With {.FechaInicial = #1/1/2024#, .FechaFinal = #1/15/2024#, .Dias = 15, .Dias_Bim = 60}, D)
            Assert.Equal(150.0, D.Item("56").Total, 6)
        Finally
            Tablas.GetField("gdtFALTAS").SetValue(Nothing, Antes(0))
            Tablas.GetField("gdtINCAPACIDADES").SetValue(Nothing, Antes(1))
        End Try
    End Sub

    ''' <summary>
    ''' VELNOTRO and WELDETEC: a worker hired in December is in his first year of service in the next January, so
    ''' both classes' aguinaldo, vacation and premium provisions read the factor row of year 1; VELNOTRO pays paid leave
    ''' positive whether its days are captured or counted (2 days at 400), and its 2% payroll tax and IETU lists take a
    ''' key only as a whole entry (1 is not in "21,").
    ''' </summary>
    <Fact>
    Public Sub VelnotroAndWeldetecProvisionsTakeTheYearOfServiceAndVelnotroPaysLeaveAndMatchesWholeKeys()
        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Campos As String() = {"gdtFALTAS", "dbTIPOSINTEGRACION"}
        Dim Antes As Object() = Array.ConvertAll(Campos, Function(c) Tablas.GetField(c).GetValue(Nothing))
        Dim Faltas As New DataTable
        For Each columna As String In {"cve146", "fha194", "tipo"}
            Faltas.Columns.Add(columna)
        Next
        Dim Tipos As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            Tipos.Columns.Add(columna)
        Next
        Tipos.Rows.Add("A", "1", 15, 12, 25)
        Tipos.Rows.Add("A", "2", 30, 14, 50)
        Dim dosPorCiento As String = gPARAMS02.Conceptos2pSn, ietu As String = gPARAMS02.ConceptosIETU
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #12/1/2023#}
        Dim P As New CLS_PERIODO With {.FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#, .Categoria = "Q"}
        Try
            Tablas.GetField("gdtFALTAS").SetValue(Nothing, Faltas)
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Tipos)
            For Each F As Object In New Object() {New CLS_VELNOTRO, New CLS_WELDETEC}
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG DVAC DPEND DNOM SEPD AGUI PVAC PROPV", "", "")
                C.Item("DVIG").Total = 15
                C.Item("DNOM").Total = 15
                F.c_AGUI_PROVISION_AGUINALDO_(T, P, C)
                F.c_PVAC_PROVISION_VACACIONES_(T, P, C)
                F.c_PROPV_PROVISION_PRIMA_VACACIONES_(T, P, C)
                ' 15, 12 and 12 x 25% days a year over 15 days at 365.
                Assert.Equal(225.0, C.Item("AGUI").Total, 2)
                Assert.Equal(180.0, C.Item("PVAC").Total, 2)
                Assert.Equal(45.0, C.Item("PROPV").Total, 2)
            Next

            Dim V As New CLS_VELNOTRO
            T.SueldoDiario = 400
            Dim Capturado As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC", "02I", "")
            Capturado.Item("02I").Capturado = True
            Capturado.Item("02I").Cap1 = 2
            V.p_02I_PermisoCSueldo(T, P, Capturado, Nothing, Nothing, Nothing)
            Dim Contado As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC", "02I", "")
            Contado.Item("DIASC").Total = 2
            V.p_02I_PermisoCSueldo(T, P, Contado, Nothing, Nothing, Nothing)
            Assert.Equal(800.0, Capturado.Item("02I").Total)
            Assert.Equal(800.0, Contado.Item("02I").Total)

            gPARAMS02.Conceptos2pSn = "21,"
            gPARAMS02.ConceptosIETU = "21,"
            Dim L As CLS_COLLECTION_CONCEPTOS = Conceptos("1 2%SN B2%N BIETU", "1", "")
            L.Item("1").Total = 100
            V.c_DOS_POR_CIENTO_SN_(T, P, L)
            Assert.Equal(0.0, L.Item("B2%N").Total)
            Assert.Equal(0.0, L.Item("BIETU").Total)
        Finally
            gPARAMS02.Conceptos2pSn = dosPorCiento
            gPARAMS02.ConceptosIETU = ietu
            For i As Integer = 0 To Campos.Length - 1
                Tablas.GetField(Campos(i)).SetValue(Nothing, Antes(i))
            Next
        End Try
    End Sub

    ''' <summary>
    ''' ZENROZO's settlement (CLS_ZENROZO_fin): run in a later year than the leave, the aguinaldo is that of the
    ''' leave year with no day added (all of it: 15 days at 200, 3000, exactly the cap of 30 minimum wages, so all
    ''' exempt); vouchers over the cap of their days (400 x 10 days x 50% against 100 x 10) pay the cap; and an
    ''' indemnity given in months pays those months of 30 days, at the daily wage or, for F05, at the rate in Cap3.
    ''' </summary>
    <Fact>
    Public Sub ZenrozoSettlementPaysTheLeaveYearsAguinaldoTheVouchersCapAndIndemnityMonths()
        Dim F As New CLS_ZENROZO_fin
        ConTablas(
            Sub()
                gPARAMS02.SalarioMinimoDf = 100
                Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30", "30", "")
                Dim Baja As New Date(Date.Today.Year - 1, 12, 31)
                F.p_30_AguinaldoProporcion(New CLS_TRABAJADORc With {.Clave = "9072", .SueldoDiario = 200, .ClaveSucursal = "1", .PrestacionAguinaldo = 15}, New CLS_PERIODO, A,
                                           Conceptos("EX30", "", ""), New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = #1/1/2020#, .FechaBaja = Baja})
                Assert.Equal(15.0, A.Item("30").Cap1, 6)
                Assert.Equal(3000.0, A.Item("30").Total, 6)
                Assert.Equal(3000.0, A.Item("30").Exento, 6)

                Dim Vales As Double = gPARAMS02.ValesDespensaCp
                gPARAMS02.ValesDespensaCp = 0.5
                Try
                    Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("45 49 EX49 EXEN PGR1 DVIG DNOM SEPD DPEND", "45 49", "")
                    V.Item("DVIG").Total = 10
                    F.p_45_ValesDespensa_FIN(New CLS_TRABAJADORc With {.Clave = "9072", .SueldoDiario = 400, .TipoTrabajador = "A"}, New CLS_PERIODO, V, Conceptos("45", "", ""), Nothing, Nothing)
                    Assert.Equal(1000.0, V.Item("45").Total)
                Finally
                    gPARAMS02.ValesDespensaCp = Vales
                End Try
            End Sub)

        Dim T As New CLS_TRABAJADORc With {.SueldoDiario = 400}
        For Each clave As String In {"F01", "F05"}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("32 32A", "32 32A", "")
            C.Item("32").Cap3 = 400
            F.p_32_Indemnizacion(T, New CLS_PERIODO, C, New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = clave, .IndemnizacionMeses = 3, .AntiguedadMeses = 40})
            Assert.Equal(90.0, C.Item("32").Cap1)
            Assert.Equal(36000.0, C.Item("32").Total)
        Next
    End Sub

    ''' <summary>
    ''' ZENROZO: the social welfare, 2% payroll tax and IETU lists, typed with spaces, name whole keys (9 is not in
    ''' "19,"); paid leave is paid, captured or not (2 days at 400); a fixed attendance bonus in a 14-day period is
    ''' prorated over its own days (280 / 14 x 14); and the premium provision of a worker hired in December reads the
    ''' row of his first year in January (12 days x 15 / 365 x 365 x 25%).
    ''' </summary>
    <Fact>
    Public Sub ZenrozoMatchesWholeKeysPaysPaidLeaveProratesAFixedBonusAndTakesTheYearOfService()
        Dim F As New CLS_ZENROZO
        Dim prevision As String = gPARAMS02.ConceptosPrevisionSocial, dosPorCiento As String = gPARAMS02.Conceptos2pSn, ietu As String = gPARAMS02.ConceptosIETU
        Dim asistencia As Double = gPARAMS02.PremioAsistenciaCc
        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Antes As Object = Tablas.GetField("dbTIPOSINTEGRACION").GetValue(Nothing)
        gPARAMS02.ConceptosPrevisionSocial = "19, 45A,"
        gPARAMS02.Conceptos2pSn = "19, 45A,"
        gPARAMS02.ConceptosIETU = "19, 45A"
        gPARAMS02._2PorcientoSobreNomina = 0.02
        Try
            Dim L As CLS_COLLECTION_CONCEPTOS = Conceptos("9 19 45A 49 EX49 2%SN B2%N BIETU", "9 19 45A", "")
            L.Item("9").Total = 100
            L.Item("19").Total = 200
            L.Item("45A").Total = 300
            F.c_49_PREVISION_SOCIAL_(New CLS_TRABAJADORc, New CLS_PERIODO, L)
            F.c_DOS_POR_CIENTO_SN_(New CLS_TRABAJADORc, New CLS_PERIODO, L)
            Assert.Equal(500.0, L.Item("49").Total)
            Assert.Equal(500.0, L.Item("B2%N").Total)
            Assert.Equal(500.0, L.Item("BIETU").Total)

            For Each capturado As Boolean In {False, True}
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC", "02I", "")
                C.Item("DIASC").Total = 2
                C.Item("02I").Capturado = capturado
                C.Item("02I").Cap1 = 2
                F.p_02I_PermisoCSueldo(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO, C, Nothing, Nothing, Nothing)
                Assert.Equal(800.0, C.Item("02I").Total)
            Next

            gPARAMS02.UMA_Diario = 100
            gPARAMS02.PremioAsistenciaCc = 280
            Dim B As CLS_COLLECTION_CONCEPTOS = Conceptos("41 DNOM DVIG SEPD DPEND DAUS DVAC DINCAP DIASM DIAST", "41", "")
            B.Item("41").AplicaUma = "SI"
            B.Item("DNOM").Total = 14
            B.Item("DVIG").Total = 14
            F.p_41_PremioAsistencia(New CLS_TRABAJADORc With {.Clave = "9072", .CategoriaFactor = "C"}, New CLS_PERIODO With {.Categoria = "CATORCENAL", .Dias = 14}, B, Nothing, Nothing, Nothing)
            Assert.Equal(280.0, B.Item("41").Total, 6)

            Dim tabla As New DataTable
            For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
                tabla.Columns.Add(columna)
            Next
            tabla.Rows.Add("A", "1", 15, 12, 25)
            tabla.Rows.Add("A", "2", 30, 24, 50)
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, tabla)
            Dim P As CLS_COLLECTION_CONCEPTOS = Conceptos("PROPV DNOM SEPD DPEND", "", "")
            P.Item("DNOM").Total = 15
            F.c_PROPV_PROVISION_PRIMA_VACACIONES_(New CLS_TRABAJADORc With {.SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #12/15/2023#},
                                                  New CLS_PERIODO With {.Categoria = "QUINCENAL", .FechaFinal = #1/31/2024#}, P)
            Assert.Equal(45.0, P.Item("PROPV").Total, 6)
        Finally
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Antes)
            gPARAMS02.ConceptosPrevisionSocial = prevision
            gPARAMS02.Conceptos2pSn = dosPorCiento
            gPARAMS02.ConceptosIETU = ietu
            gPARAMS02._2PorcientoSobreNomina = 0
            gPARAMS02.PremioAsistenciaCc = asistencia
        End Try
    End Sub

    ''' <summary>
    ''' ZENROZO and CBMAESTROS, the exempt parts of the vacation premium and the aguinaldo: ZENROZO's anniversary
    ''' premium over the 15-wage cap (20 days x 400 x 25%, 2000) is exempt up to the cap, and a proportional premium of
    ''' zero books no exempt; CBMAESTROS exempts a premium under the cap wholly (500) and an aguinaldo up to the 30
    ''' wages left (6000, 3000 exempt, kept in EX30).
    ''' </summary>
    <Fact>
    Public Sub ZenrozoAndCbmaestrosExemptThePremiumAndTheAguinaldoUpToTheirCaps()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim Frecuencia As String = gPARAMS02.Frecuencia_PrimaVac
        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Antes As Object = Tablas.GetField("dbTIPOSINTEGRACION").GetValue(Nothing)
        Dim tabla As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_vacaciones", "porcentaje_prima"}
            tabla.Columns.Add(columna)
        Next
        tabla.Rows.Add("A", "9", 20, 25)
        gPARAMS02.Frecuencia_PrimaVac = "PA"
        Try
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, tabla)
            Dim Z As New CLS_ZENROZO
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 PGR1 EXEN", "20 20A 21", "")
            Z.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .TipoTrabajador = "A", .ClaveCompania = "001", .FechaIngreso = #5/5/2015#},
                                                 New CLS_PERIODO With {.FechaInicial = #5/1/2024#, .FechaFinal = #5/15/2024#, .Ejercicio = 2024}, C, Nothing)
            Assert.Equal(2000.0, C.Item("21").Total)
            Assert.Equal(1500.0, C.Item("21").Exento)
            Assert.Equal(500.0, C.Item("21").Gravado)
            Dim Cero As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 PGR1 EXEN", "20 20A 21", "")
            Z.p_21_PRIMA_VACACIONAL_PROPORCIONAL_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .f_pvaca = 25}, New CLS_PERIODO, Cero, Nothing)
            Assert.Equal(0.0, Cero.Item("EX21").Total)
            Assert.Equal(0.0, Cero.Item("21").Gravado)
        Finally
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Antes)
            gPARAMS02.Frecuencia_PrimaVac = Frecuencia
        End Try

        Dim M As New CLS_CBMAESTROS
        Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 EXEN 30 EX30", "20 20A 21 30", "")
        V.Item("20").Total = 2000
        M.p_21_PRIMA_VACACIONAL_PROPORCIONAL_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .f_pvaca = 25}, New CLS_PERIODO, V, Conceptos("EX21", "", ""))
        Assert.Equal(500.0, V.Item("21").Exento)
        Assert.Equal(0.0, V.Item("21").Gravado)
        Assert.Equal(500.0, V.Item("EX21").Total)
        V.Item("30").Cap1 = 15
        M.p_30_AGUINALDO_(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO, V, Conceptos("EX30", "", ""))
        Assert.Equal(6000.0, V.Item("30").Total)
        Assert.Equal(3000.0, V.Item("30").Exento)
        Assert.Equal(3000.0, V.Item("30").Gravado)
        Assert.Equal(3000.0, V.Item("EX30").Total)
    End Sub
    ''' <summary>
    ''' ZENROZO: a week of overtime given in two rows is paid once (6 hours at 400 / 8 x 2), and a week with a
    ''' row marked truncated is not paid, whichever of its rows comes last.
    ''' </summary>
    <Fact>
    Public Sub ZenrozoOvertimePaysAWeekInTwoRowsOnceAndSkipsATruncatedWeek()
        ConTablas(
            Sub()
                Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .ClaveSucursal = "1"}
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 PGR1 EXEN", "10 11 17 18", "")
                Dim H As New CLS_TIEMPoEXTRA_COLLECTION
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3})
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3})
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 2, .IsSemanaTrunca = True})
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 2})

                Call New CLS_ZENROZO().p_10_HORAS_EXTRAS_(T, New CLS_PERIODO, C, H)

                Assert.Equal(6.0, C.Item("10").Cap1)
                Assert.Equal(600.0, C.Item("10").Total)
            End Sub)
    End Sub

    ''' <summary>
    ''' WELNOMEX: overtime of a week given in two rows is priced once (4 double hours at 100 an hour, half exempt),
    ''' and the 2% payroll tax takes the whole keys of its list, written with spaces (1 is not in "21, 45,").
    ''' </summary>
    <Fact>
    Public Sub WelnomexPaysAWeekInTwoRowsOnceAndTheTwoPercentTakesWholeListedKeys()
        ConTablas(
            Sub()
                Dim dosPorCiento As String = gPARAMS02.Conceptos2pSn, factor As Double = gPARAMS02._2PorcientoSobreNomina
                Dim F As New CLS_WELNOMEX
                Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .ClaveSucursal = "1"}
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 PGR1 EXEN 1 21 45 2%SN", "10 11 17 18 1 21 45", "")
                Dim H As New CLS_TIEMPoEXTRA_COLLECTION
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 2})
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 2})
                F.p_10_HORAS_EXTRAS_(T, New CLS_PERIODO, C, H)
                Assert.Equal(4.0, C.Item("10").Cap1)
                Assert.Equal(400.0, C.Item("10").Total)
                Assert.Equal(200.0, C.Item("EX10").Total)

                C.Item("1").Total = 100
                C.Item("21").Total = 1000
                C.Item("45").Total = 500
                Try
                    gPARAMS02.Conceptos2pSn = "21, 45,"
                    gPARAMS02._2PorcientoSobreNomina = 0.02
                    F.c_DOS_POR_CIENTO_SN_(T, New CLS_PERIODO, C)
                Finally
                    gPARAMS02.Conceptos2pSn = dosPorCiento
                    gPARAMS02._2PorcientoSobreNomina = factor
                End Try
                ' 2% of 21 and 45.
                Assert.Equal(30.0, C.Item("2%SN").Total, 6)
            End Sub)
    End Sub

    ''' <summary>
    ''' WELNOMEX's settlement: the proportional aguinaldo runs over the leave year with each day counted once (all of
    ''' 2023 gives the 15 days, 3000 of them exempt); an indemnity given in months pays 30 days a month; and a captured
    ''' IMSS amount leaves the days in force as they are.
    ''' </summary>
    <Fact>
    Public Sub WelnomexSettlementPaysTheLeaveYearsAguinaldoOnceTheIndemnityMonthsAndKeepsACapturedImssOutOfTheDays()
        ConTablas(
            Sub()
                Dim F As New CLS_WELNOMEX_fin
                Dim T As New CLS_TRABAJADORc With {.Clave = "9066", .SueldoDiario = 365, .ClaveSucursal = "1", .PrestacionAguinaldo = 15}
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 PGR2 32 52 52A DVIG", "30 32", "52")
                F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, C, Conceptos("EX30", "", ""),
                                           New FINIQUITOS.CLS_FINIQUITO With {.FechaIngreso = #1/1/2020#, .FechaBaja = #12/31/2023#})
                Assert.Equal(15.0, C.Item("30").Cap1, 6)
                Assert.Equal(5475.0, C.Item("30").Total, 6)
                Assert.Equal(3000.0, C.Item("30").Exento)

                T.SueldoDiario = 400
                F.p_32_Indemnizacion(T, New CLS_PERIODO, C, New FINIQUITOS.CLS_FINIQUITO With {.IndemnizacionMeses = 3, .AntiguedadMeses = 40})
                Assert.Equal(90.0, C.Item("32").Cap1)
                Assert.Equal(36000.0, C.Item("32").Total)

                C.Item("DVIG").Total = 15
                C.Item("52").Capturado = True
                C.Item("52").Cap1 = 250
                F.d_52_Imss(T, New CLS_PERIODO, C, Nothing, Nothing, Nothing)
                Assert.Equal(250.0, C.Item("52").Total)
                Assert.Equal(15.0, C.Item("DVIG").Total)
            End Sub)
    End Sub

    ''' <summary>
    ''' CRYSTAL_INS's settlement (CLS_CRYSTAL_INS_fin): an indemnity given in months pays 30 days a month, at the
    ''' daily wage or, for F05, at the rate in Cap3; the aguinaldo runs from 1 January of the leave year; a bonus equal to
    ''' the exempt left is wholly exempt; the savings box pays the balance of its deduction 64, and the fund refund is paid
    ''' when the worker has no company balance 54A.
    ''' </summary>
    <Fact>
    Public Sub CrystalInsSettlementPaysIndemnityMonthsTheLeaveYearsAguinaldoAndTheFunds()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_INS_fin
        For Each clave As String In {"F01", "F05"}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("32", "32", "")
            C.Item("32").Cap3 = 400
            F.p_32_Indemnizacion(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO, C, New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = clave, .IndemnizacionMeses = 3})
            Assert.Equal(90.0, C.Item("32").Cap1)
            Assert.Equal(36000.0, C.Item("32").Total)
        Next

        Dim Baja As New Date(Date.Today.Year - 1, 12, 31)
        Dim T As New CLS_TRABAJADORc With {.Clave = "9074", .SueldoDiario = 400, .PrestacionAguinaldo = 15}
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 49Y 54B 42", "30 49Y 54B", "")
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, A, Conceptos("EX30", "", ""),
                                   New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = #1/1/2020#, .FechaBaja = Baja})
        ' The whole leave year: 15 days at 400, 3000 of it exempt.
        Assert.Equal(6000.0, A.Item("30").Total, 6)
        Assert.Equal(3000.0, A.Item("30").Exento)
        Dim B As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30", "30", "")
        B.Item("30").Capturado = True
        B.Item("30").Cap1 = 3000
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, B, Conceptos("EX30", "", ""), New FINIQUITOS.CLS_FINIQUITO)
        Assert.Equal(3000.0, B.Item("30").Exento)
        Assert.Equal(0.0, B.Item("30").Gravado)

        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "54", .Saldo = 2000})
        F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, A, Nothing, S)
        F.d_54B_DevFondoAhorroTrabajador(T, New CLS_PERIODO, A, Conceptos("54B", "", ""), S)
        Assert.Equal(1500.0, A.Item("49Y").Total)
        Assert.Equal(2000.0, A.Item("54B").Total)
    End Sub

    ''' <summary>
    ''' CRYSTAL_CUN_CV: two rows of the same week are paid once, as one week, and a week marked truncated is not paid.
    ''' </summary>
    <Fact>
    Public Sub CrystalCunCvOvertimePaysAWeekInTwoRowsOnceAndSkipsTheTruncatedWeek()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 10C 11 17 EX17 18 EX18 PGR1 EXEN", "10 10C 11 17 18", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})

        Call New CLS_CRYSTAL_CUN_CV().p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)

        ' Week 2 alone, once for its two rows: 6 hours at 400 / 8 x 2 = 600, half of it exempt (under 5 x 100).
        Assert.Equal(6.0, C.Item("10").Cap1)
        Assert.Equal(600.0, C.Item("10").Total)
        Assert.Equal(300.0, C.Item("EX10").Total)
    End Sub

    ''' <summary>
    ''' CRYSTAL_B2B_513 and CRYSTAL_COL: fixed overtime takes no negative exemption when concepts 10, 17 and 18
    ''' already spent the five-day cap; COL's proportional vacations look up the completed years plus one (a December
    ''' hire is in year 1 the next January: 6 days, not 8).
    ''' </summary>
    <Fact>
    Public Sub CrystalB2b513FixedOvertimeNeverExemptsBelowZeroAndColCountsCompletedYears()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 17 18 10C EX10 EXEN", "10 17 18 10C", "")
        C.Item("10").Exento = 600
        C.Item("10C").Capturado = True
        C.Item("10C").Cap1 = 7
        Call New CLS_CRYSTAL_B2B_513().p_10C_HORAS_EXTRAS_FIJAS_(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO, C, Nothing)
        ' 7 units of 400 / 7 x 2, all taxable.
        Assert.Equal(800.0, C.Item("10C").Total, 6)
        Assert.Equal(0.0, C.Item("10C").Exento)
        Assert.Equal(800.0, C.Item("10C").Gravado, 6)
        Assert.Equal(0.0, C.Item("EX10").Total)

        Dim tabla As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_vacaciones", "porcentaje_prima"}
            tabla.Columns.Add(columna)
        Next
        tabla.Rows.Add("A", "1", 6, 25)
        tabla.Rows.Add("A", "2", 8, 25)
        GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS").GetField("dbTIPOSINTEGRACION").SetValue(Nothing, tabla)
        Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM DPEND 20A 21", "20A 21", "")
        V.Item("DNOM").Total = 15
        Call New CLS_CRYSTAL_COL().p_20A_VacacionesProporcionNom(New CLS_TRABAJADORc With {.SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #12/1/2020#},
                                                                  New CLS_PERIODO With {.Categoria = "SEMANAL", .FechaInicial = #1/1/2021#, .FechaFinal = #1/15/2021#}, V)
        ' 6 / 365 x 15 days x 365.
        Assert.Equal(90.0, V.Item("20A").Total, 6)
    End Sub

    ''' <summary>
    ''' CRYSTAL_CUN2_029: the union life insurance (58A) and other union charges (58B) of companies 009 and 012 are
    ''' charged to union workers (category S) alone.
    ''' </summary>
    <Fact>
    Public Sub CrystalCun2029ChargesTheUnionLifeInsuranceToUnionWorkersAlone()
        Dim F As New CLS_CRYSTAL_CUN2_029
        For Each categoria As String In {"C", "S"}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("58A 58B", "", "58A 58B")
            Dim T As New CLS_TRABAJADORc With {.ClaveCompania = "009", .CategoriaFactor = categoria}
            F.d_58A_SEGURO_VIDA_CROC_(T, New CLS_PERIODO, C, Conceptos("58A 58B", "", ""))
            F.d_58B_OTROS_DESCUENTOS_SINDICAL_(T, New CLS_PERIODO, C, Conceptos("58A 58B", "", ""))
            Assert.Equal(If(categoria = "S", 34.5, 0.0), C.Item("58A").Total)
            Assert.Equal(If(categoria = "S", 2.5, 0.0), C.Item("58B").Total)
        Next
    End Sub

    ''' <summary>
    ''' CYVEVIK and IXRALIO: a worker hired in December, in a period ending the next January, is in his first year
    ''' of service, so the aguinaldo, vacation and premium provisions take the first row of his factor.
    ''' </summary>
    <Fact>
    Public Sub CyvevikAndIxralioProvisionsTakeTheYearOfService()
        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Antes As Object = Tablas.GetField("dbTIPOSINTEGRACION").GetValue(Nothing)
        Dim Tipos As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            Tipos.Columns.Add(columna)
        Next
        Tipos.Rows.Add("A", "1", 15, 12, 25)
        Tipos.Rows.Add("A", "2", 30, 14, 50)
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #12/1/2023#}
        Dim P As New CLS_PERIODO With {.FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#, .Categoria = "Q"}
        Try
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Tipos)
            For Each F As Object In New Object() {New CLS_CYVEVIK, New CLS_IXRALIO}
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM SEPD DPEND AGUI PVAC PROPV", "", "")
                C.Item("DNOM").Total = 15
                F.c_AGUI_PROVISION_AGUINALDO_(T, P, C)
                F.c_PVAC_PROVISION_VACACIONES_(T, P, C)
                F.c_PROPV_PROVISION_PRIMA_VACACIONES_(T, P, C)
                ' 15, 12 and 12 x 25% days a year over 15 days at 365.
                Assert.Equal(225.0, C.Item("AGUI").Total, 2)
                Assert.Equal(180.0, C.Item("PVAC").Total, 2)
                Assert.Equal(45.0, C.Item("PROPV").Total, 2)
            Next
        Finally
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Antes)
        End Try
    End Sub

    ''' <summary>
    ''' DRATAVO and ELLAVO: fixed overtime whose exempt room 10, 17 and 18 already used up is all taxed, never a
    ''' negative exempt; the savings fund leaves out only a department or position that is a whole entry of its list
    ''' ("100, 200" holds 200 but not 10), and a worker left out pays no fund.
    ''' </summary>
    <Fact>
    Public Sub DratavoTaxesOvertimePastTheExemptCapAndEllavoLeavesOutWholeListedKeysOnly()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim H As CLS_COLLECTION_CONCEPTOS = Conceptos("10 17 18 10C EX10 EXEN", "10 17 18 10C", "")
        H.Item("10").Exento = 300
        H.Item("17").Exento = 200
        H.Item("18").Exento = 100
        H.Item("10C").Capturado = True
        H.Item("10C").Cap1 = 7
        Call New CLS_DRATAVO().p_10C_HORAS_EXTRAS_FIJAS_(New CLS_TRABAJADORc With {.SueldoDiario = 350}, New CLS_PERIODO, H, New CLS_TIEMPoEXTRA_COLLECTION)
        ' 7 hours at 350 / 7 x 2 = 700; 600 already exempt against a cap of 5 x 100.
        Assert.Equal(700.0, H.Item("10C").Total)
        Assert.Equal(0.0, H.Item("10C").Exento)
        Assert.Equal(700.0, H.Item("10C").Gravado)
        Assert.Equal(0.0, H.Item("EX10").Total)

        ConTablas(
            Sub()
                Dim depto As String = gPARAMS02.NoPagaFondoDepto
                gPARAMS02.NoPagaFondoDepto = "100, 200"
                gPARAMS02.FondoAhorroSp = 0.13
                Try
                    For Each clave As String In {"10", "200"}
                        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 100, .ClaveSucursal = "1", .TipoTrabajador = "S",
                                                           .ClaveDepartamento = clave, .ClavePuesto = "7"}
                        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("42 EX42 EXEN DVIG DVAC SEPD DIASC DPEND DDESC DAUS DNOM 14", "42 14", "")
                        C.Item("DNOM").Total = 15
                        C.Item("42").Total = 500
                        Call New CLS_ELLAVO().p_42_FondoAhorro(T, New CLS_PERIODO, C, Nothing, Nothing, Nothing, "N")
                        ' 15 days at 100 by 13%; department 200 is left out.
                        Assert.Equal(If(clave = "10", 195.0, 0.0), C.Item("42").Total, 6)
                        Assert.Equal(If(clave = "10", 195.0, 0.0), C.Item("42").Exento, 6)
                    Next
                Finally
                    gPARAMS02.NoPagaFondoDepto = depto
                End Try
            End Sub)
    End Sub

    ''' <summary>
    ''' Deductions: at month end DRATEREL, DRATAVO and DRATAVO_518 charge the union's 58A and 58B only up to their
    ''' monthly 69 and 5, nothing once the month holds them; DRYCLEAN's cafeteria charge is 5% (category C) or 1% of
    ''' the minimum wage; and DRATAVO_518's fixed monthly Infonavit credit takes the 31st day of a confidence worker's
    ''' month.
    ''' </summary>
    <Fact>
    Public Sub DeductionsStopAtTheMonthlyDuesChargeTheCafeteriaOnTheMinimumWageAndTheThirtyFirstDay()
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .ClaveCompania = "009", .CategoriaFactor = "S", .SueldoDiario = 300}
        Dim P As New CLS_PERIODO With {.FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#, .Categoria = "Q", .MesFin = True}
        For Each F As Object In New Object() {New CLS_DRATEREL, New CLS_DRATAVO, New CLS_DRATAVO_518}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("58A 58B", "", "58A 58B")
            Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("58A 58B", "", "")
            A.Item("58A").AcumuladoMensual = 69
            A.Item("58B").AcumuladoMensual = 5
            F.d_58A_SEGURO_VIDA_CROC_(T, P, C, A)
            F.d_58B_OTROS_DESCUENTOS_SINDICAL_(T, P, C, A)
            Assert.Equal(0.0, C.Item("58A").Total)
            Assert.Equal(0.0, C.Item("58B").Total)
        Next

        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Antes As Object = Tablas.GetField("gdtDATOsEXTRAS").GetValue(Nothing)
        Dim Extras As New DataTable
        Extras.Columns.Add("CLAVE_TRABAJADOR")
        Extras.Columns.Add("uso_comedor")
        Dim comedor As Boolean = gPARAMS02.DescuentoComedor
        gPARAMS02.DescuentoComedor = True
        gPARAMS02.SalarioMinimoDf = 100
        Try
            Tablas.GetField("gdtDATOsEXTRAS").SetValue(Nothing, Extras)
            For Each categoria As String In {"C", "S"}
                T.CategoriaFactor = categoria
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("59 46A 46B 46C 46D", "", "59")
                Call New CLS_DRYCLEAN().d_59_COMEDOREMPLEADOS_(T, P, C)
                Assert.Equal(If(categoria = "C", 5.0, 1.0), C.Item("59").Total, 6)
            Next
        Finally
            gPARAMS02.DescuentoComedor = comedor
            Tablas.GetField("gdtDATOsEXTRAS").SetValue(Nothing, Antes)
        End Try

        Dim confianza As Boolean = gPARAMS02.PagoConfianza
        gPARAMS02.PagoConfianza = True
        Try
            Dim K As New CLS_TRABAJADORc With {.Clave = "1001", .CategoriaFactor = "C", .TipoCredito = 2, .ValorCredito = 3000}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("56 DNOM DVAC DIASC DPEND SEPD", "", "56")
            C.Item("DNOM").Total = 15
            Call New CLS_DRATAVO_518().d_56_CreditoInfonavit(K, P, C, Nothing, Nothing, Nothing)
            ' 3000 a month of 30 days, for 15 days and the 31st.
            Assert.Equal(1600.0, C.Item("56").Total, 6)
        Finally
            gPARAMS02.PagoConfianza = confianza
        End Try
    End Sub

    ''' <summary>
    ''' LORROREN's settlement (CLS_LORROREN_fin): a settlement run in a later year than the leave pays the aguinaldo
    ''' of the leave year (20 October to 31 December, 73 days of 15 / 365 at 400); an indemnity given in months pays 30
    ''' days a month, at the daily wage or, for F05, at the rate in Cap3; the savings box pays the balance of its
    ''' deduction 64; and executive pay tops a 5% fund of 15 days at 400 (300) up to 1.3 minimum wages of 100 a day (1950).
    ''' </summary>
    <Fact>
    Public Sub LorrorenSettlementPaysTheLeaveYearsAguinaldoTheIndemnityMonthsAndTheSavingsBox()
        gPARAMS02.SalarioMinimoDf = 100
        Dim Baja As New Date(Date.Today.Year - 1, 12, 31)
        Dim T As New CLS_TRABAJADORc With {.Clave = "7777", .SueldoDiario = 400, .PrestacionAguinaldo = 15, .FechaIngreso = New Date(Baja.Year, 10, 20)}
        Dim F As New CLS_LORROREN_fin
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 49Y", "30 49Y", "")
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, C, Conceptos("EX30", "", ""),
                                   New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = T.FechaIngreso, .FechaBaja = Baja})
        Assert.Equal(1200.0, C.Item("30").Total, 6)

        For Each clave As String In {"F01", "F05"}
            Dim C32 As CLS_COLLECTION_CONCEPTOS = Conceptos("32", "32", "")
            C32.Item("32").Cap3 = 400
            F.p_32_Indemnizacion(T, New CLS_PERIODO, C32, New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = clave, .IndemnizacionMeses = 3, .AntiguedadMeses = 40})
            Assert.Equal(90.0, C32.Item("32").Cap1)
            Assert.Equal(36000.0, C32.Item("32").Total)
        Next

        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
        F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, C, Nothing, S)
        Assert.Equal(1500.0, C.Item("49Y").Total)

        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Extras As Object = Tablas.GetField("gdtDATOsEXTRAS").GetValue(Nothing)
        Dim Fondo As Double = gPARAMS02.FondoAhorroCp
        Try
            Dim extra As New DataTable
            extra.Columns.Add("CLAVE_TRABAJADOR")
            extra.Columns.Add("COMP_EJECUTIVA", GetType(Boolean))
            extra.Rows.Add("7777", True)
            Tablas.GetField("gdtDATOsEXTRAS").SetValue(Nothing, extra)
            gPARAMS02.FondoAhorroCp = 0.05
            Dim E As CLS_COLLECTION_CONCEPTOS = Conceptos("13 DVIG DVAC SEPD DIASC DPEND DAUS DIASO", "13", "")
            E.Item("DVIG").Total = 15
            F.p_13_COMPENSACION_EJECUTIVA_(New CLS_TRABAJADORc With {.Clave = "7777", .SueldoDiario = 400, .TipoTrabajador = "A", .ClaveDepartamento = "", .ClavePuesto = ""},
                                           New CLS_PERIODO, E, Nothing, Nothing, Nothing)
            Assert.Equal(1650.0, E.Item("13").Total, 6)
        Finally
            Tablas.GetField("gdtDATOsEXTRAS").SetValue(Nothing, Extras)
            gPARAMS02.FondoAhorroCp = Fondo
        End Try
    End Sub

    ''' <summary>
    ''' PM_NF: with no annual totals, an anniversary premium under its exempt cap (15 minimum wages) is wholly exempt,
    ''' one above it exempts the cap only, and a premium of zero exempts nothing; the settlement's vouchers above the
    ''' month's cap exempt only what the month left of it (1500 less 600 already paid).
    ''' </summary>
    <Fact>
    Public Sub PmNfExemptsTheAnniversaryPremiumUpToItsCapAndTheSettlementsVouchersUpToWhatIsLeft()
        Dim frecuencia As String = gPARAMS02.Frecuencia_PrimaVac
        gPARAMS02.Frecuencia_PrimaVac = "PA"
        Dim factores As New DataTable
        factores.Columns.Add("CLAVE_FACTOR")
        For Each columna As String In {"antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            factores.Columns.Add(columna, GetType(Integer))
        Next
        factores.Rows.Add("SA", 4, 15, 12, 25)
        GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS").GetField("dbTIPOSINTEGRACION").SetValue(Nothing, factores)
        Dim P As New CLS_PERIODO With {.FechaInicial = #1/1/2024#, .FechaFinal = #1/15/2024#, .Ejercicio = 2024}
        ' 12 days at 400 and 25% is 1200, against caps of 15 minimum wages of 100 and of 50; type SX has no row, so no premium.
        For Each caso As Object() In {New Object() {100.0, "SA", 1200.0, 0.0}, New Object() {50.0, "SA", 750.0, 450.0}, New Object() {100.0, "SX", 0.0, 0.0}}
            gPARAMS02.SalarioMinimoDf = caso(0)
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
            Dim T As New CLS_TRABAJADORc With {.SueldoDiario = 400, .TipoTrabajador = caso(1), .FechaIngreso = #1/1/2020#}
            Call New CLS_PM_NF().p_21_PRIMA_VACACIONAL_ANIVERSARIO_(T, P, C, Nothing)
            Assert.Equal(CDbl(caso(2)), C.Item("EX21").Total)
            Assert.Equal(CDbl(caso(2)), C.Item("21").Exento)
            Assert.Equal(CDbl(caso(3)), C.Item("21").Gravado)
        Next
        gPARAMS02.Frecuencia_PrimaVac = frecuencia

        gPARAMS02.SalarioMinimoDf = 100
        Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG DNOM SEPD DPEND 45 49 EX49 EXEN PGR1", "45 49", "")
        V.Item("DVIG").Total = 15
        V.Item("45").Capturado = True
        V.Item("45").Cap1 = 1200
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("45", "", "")
        A.Item("45").AcumuladoMensual = 600
        Call New CLS_PM_NF_fin().p_45_ValesDespensa_FIN(New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400}, New CLS_PERIODO, V, A, Nothing, Nothing)
        Assert.Equal(900.0, V.Item("EX49").Total)
        Assert.Equal(900.0, V.Item("49").Exento)
    End Sub

    ''' <summary>
    ''' JALDETRO: a payroll of type 6 with no days in the period refunds its negative net tax whole, not a
    ''' non-finite amount (income 1000: tax 30.57 less a credit of 407.02); and an ISR captured in Cap2 stays as the
    ''' period's ISR.
    ''' </summary>
    <Fact>
    Public Sub JaldetroRefundsANegativeTaxWithNoDaysAndKeepsAnIsrCapturedInCap2()
        Dim F As New CLS_JALDETRO
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("PGR1 IMP1 CRED SUBS 51 51A DVIG SEPD DVAC DAUS", "", "51")
        C.Item("PGR1").Total = 1000
        F.d_51_ISPT_Proyecta(New CLS_TRABAJADORc With {.Clave = "1001"}, New CLS_PERIODO With {.TipoNomina = 6}, C, Conceptos("PGR1 IMP1 CRED 51A DVIG SEPD DVAC", "", ""))
        Assert.Equal(-376.45, C.Item("51A").Total, 2)

        Dim I As CLS_COLLECTION_CONCEPTOS = Conceptos("PGR1 IMP1 CRED SUBS 51 51A DVIG SEPD DVAC", "", "51")
        I.Item("PGR1").Total = 1000
        I.Item("DVIG").Total = 7
        I.Item("IMP1").Capturado = True
        I.Item("IMP1").Cap2 = 250
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("PGR1 IMP1 CRED 51 51A DVIG SEPD DVAC", "", "")
        A.Item("DVIG").AcumuladoMensual = 7
        F.d_51_ISPT_ProporcionInversa(New CLS_TRABAJADORc With {.Clave = "1001"}, New CLS_PERIODO With {.Categoria = "SEMANAL"}, I, A)
        Assert.Equal(250.0, I.Item("IMP1").Total)
    End Sub

    ''' <summary>
    ''' NOMINA_BASE and PELBENEX: NOMINA_BASE's aguinaldo provision takes the seniority row of the completed years (a
    ''' worker hired in December is in his first year in the next January), and a concept 01 is in neither the 2% payroll
    ''' tax nor the IETU base when only 101 is listed; PELBENEX's compensation pays a position 1308 nothing from lists
    ''' that hold 01308.
    ''' </summary>
    <Fact>
    Public Sub NominaBaseAndPelbenexTakeTheYearOfServiceAndMatchWholeKeysAndCodes()
        Dim factores As New DataTable
        factores.Columns.Add("CLAVE_FACTOR")
        For Each columna As String In {"antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            factores.Columns.Add(columna, GetType(Integer))
        Next
        factores.Rows.Add("SA", 1, 15, 12, 25)
        factores.Rows.Add("SA", 2, 30, 14, 25)
        GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS").GetField("dbTIPOSINTEGRACION").SetValue(Nothing, factores)
        Dim F As New CLS_NOMINA_BASE
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("AGUI DNOM SEPD DPEND 01 2%SN B2%N BIETU", "01", "")
        C.Item("DNOM").Total = 365
        C.Item("01").Total = 100
        F.c_AGUI_PROVISION_AGUINALDO_(New CLS_TRABAJADORc With {.SueldoDiario = 1, .TipoTrabajador = "SA", .FechaIngreso = #12/15/2023#},
                                      New CLS_PERIODO With {.FechaInicial = #1/1/2024#, .FechaFinal = #1/15/2024#}, C)
        Assert.Equal(15.0, C.Item("AGUI").Total, 6)

        ' Both lists have no row in the sample's parameters, so they are put back for the runs that load them.
        Dim dosPorCiento As String = gPARAMS02.Conceptos2pSn, ietu As String = gPARAMS02.ConceptosIETU
        gPARAMS02.Conceptos2pSn = "101,"
        gPARAMS02.ConceptosIETU = "101"
        F.c_DOS_POR_CIENTO_SN_(New CLS_TRABAJADORc, New CLS_PERIODO, C)
        gPARAMS02.Conceptos2pSn = dosPorCiento
        gPARAMS02.ConceptosIETU = ietu
        Assert.Equal(0.0, C.Item("B2%N").Total)
        Assert.Equal(0.0, C.Item("BIETU").Total)

        Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("16 DVIG DVAC DIASC DPEND DIASF DIASS", "16", "")
        D.Item("DVIG").Total = 15
        Call New CLS_PELBENEX().p_16_COMPENSACIONES_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .ClavePuesto = "1308"}, New CLS_PERIODO With {.Dias = 15}, D)
        Assert.Equal(0.0, D.Item("16").Total)
    End Sub

    ''' <summary>
    ''' RENBERO: overtime judges each week by its own truncated flag and pays a week given in two rows once (4
    ''' hours at 400 / 8 x 2, 200 of them exempt); a rest day paid in an earlier week leaves this week's cap (5 minimum
    ''' wages of 100) open, so the fixed hours (7 at 400 / 7 x 2) take the 300 the double hours left.
    ''' </summary>
    <Fact>
    Public Sub RenberoOvertimeJudgesEachWeekByItsOwnFlagPaysAWeekInTwoRowsOnceAndKeepsTheWeeksCapOpen()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 10C PGR1 EXEN", "10 11 17 18 10C", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .DescansoActuales = 1})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 2, .HorasExtra_fijas = 7})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 2})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 3, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        Call New CLS_RENBERO().p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400}, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)

        Assert.Equal(4.0, C.Item("10").Cap1)
        Assert.Equal(400.0, C.Item("10").Total)
        Assert.Equal(200.0, C.Item("10").Exento)
        Assert.Equal(800.0, C.Item("10C").Total, 6)
        Assert.Equal(300.0, C.Item("10C").Exento, 6)
    End Sub

    ''' <summary>
    ''' TALVIVEL: overtime judges each week by its own truncated flag and pays a week given in two rows once (4
    ''' hours at 400 / 8 x 2, half exempt); in one week, 4 double hours and half a holiday exempt 200 each of the cap of
    ''' 5 minimum wages of 100, counted once, so a rest day (800) takes the last 100 and the rest is taxable.
    ''' </summary>
    <Fact>
    Public Sub TalvivelOvertimeJudgesEachWeekByItsOwnFlagPaysAWeekInTwoRowsOnceAndCountsTheExemptOnce()
        ConTablas(
            Sub()
                Dim F As New CLS_TALVIVEL
                Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .ClaveSucursal = "1"}
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 PGR1 EXEN", "10 11 17 18", "")
                Dim H As New CLS_TIEMPoEXTRA_COLLECTION
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 2})
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 2})
                F.p_10_HORAS_EXTRAS_(T, New CLS_PERIODO, C, H)
                Assert.Equal(4.0, C.Item("10").Cap1)
                Assert.Equal(400.0, C.Item("10").Total)
                Assert.Equal(200.0, C.Item("10").Exento)

                Dim K As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 PGR1 EXEN", "10 11 17 18", "")
                Dim W As New CLS_TIEMPoEXTRA_COLLECTION
                W.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 4, .FestivoActual = 0.5, .DescansoActuales = 1})
                F.p_10_HORAS_EXTRAS_(T, New CLS_PERIODO, K, W)
                Assert.Equal(200.0, K.Item("17").Exento)
                Assert.Equal(800.0, K.Item("18").Total)
                Assert.Equal(100.0, K.Item("18").Exento)
                Assert.Equal(700.0, K.Item("18").Gravado)
            End Sub)
    End Sub

    ''' <summary>
    ''' RENBERO_CV, SELTERA, SOLTANEX, SYTETIX and TORVAVEX: captured vouchers of 1000 are paid, exempt up to the
    ''' month's room (30 minimum wages of 100 less 2500 already exempt); a captured IMSS amount leaves the days in force
    ''' as they are; a fixed-amount credit starting on the 5th charges its 10 days once (900 x 2 / 60 x 10); a captured
    ''' overpaid salary goes to 73 (2 days at 400) and leaves the transport 72 alone; and the company's savings fund
    ''' pays from the company's balance 54A, less half of 71.
    ''' </summary>
    <Fact>
    Public Sub CapturedVouchersImssAndOverpaidSalaryAStartingCreditAndTheCompanysFundKeepToTheirOwnConcepts()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400}
        Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("45 49 EX49 PSGR", "45 49", "")
        V.Item("45").Capturado = True
        V.Item("45").Cap1 = 1000
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("EX49", "", "")
        A.Item("EX49").AcumuladoMensual = 2500
        Call New CLS_RENBERO_CV().p_45_ValesDespensa(T, New CLS_PERIODO, V, A, Nothing, Nothing)
        Assert.Equal(1000.0, V.Item("45").Total)
        Assert.Equal(500.0, V.Item("45").Exento)
        Assert.Equal(500.0, V.Item("EX49").Total)
        Assert.Equal(500.0, V.Item("PSGR").Total)

        Dim I As CLS_COLLECTION_CONCEPTOS = Conceptos("52 DVIG DPXP", "", "52")
        I.Item("DVIG").Total = 15
        I.Item("52").Capturado = True
        I.Item("52").Cap1 = 250
        Call New CLS_SELTERA().d_52_Imss(T, New CLS_PERIODO, I, Nothing, Nothing, Nothing)
        Assert.Equal(250.0, I.Item("52").Total)
        Assert.Equal(15.0, I.Item("DVIG").Total)

        Dim P As New CLS_PERIODO With {.FechaInicial = New Date(2024, 1, 1), .FechaFinal = New Date(2024, 1, 15), .Dias = 15, .Dias_Bim = 60}
        Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("56 DVIG DVAC DIASC DPEND SEPD DFXV DIASZ", "", "56")
        D.Item("DVIG").Total = 15
        Call New CLS_SOLTANEX().d_56_CreditoInfonavit(New CLS_TRABAJADORc With {.Clave = "1001", .TipoCredito = 2, .ValorCredito = 900, .FechaIniciaCredito = New Date(2024, 1, 5)}, P, D, Nothing, Nothing, Nothing)
        Assert.Equal(300.0, D.Item("56").Total, 2)

        Dim S As CLS_COLLECTION_CONCEPTOS = Conceptos("72 73 43A 54 54A 71", "43A", "72 73 71")
        S.Item("72").Total = 50
        S.Item("73").Capturado = True
        S.Item("73").Cap1 = 2
        Call New CLS_SYTETIX().d_73_SUELDOPAGADODEMAS(T, New CLS_PERIODO, S, Nothing)
        Assert.Equal(800.0, S.Item("73").Total)
        Assert.Equal(50.0, S.Item("72").Total)

        S.Item("54").AcumuladoAnual = 10000
        S.Item("54A").AcumuladoAnual = 8000
        S.Item("71").Total = 2000
        Call New CLS_TORVAVEX().p_43A_LiquidacionFondoAhorroEmpresa(T, New CLS_PERIODO, S, Nothing, Nothing, Nothing)
        Assert.Equal(7000.0, S.Item("43A").Total)
    End Sub

    ''' <summary>
    ''' TELVEDEX, TORMEVIO and TORVAVEX: the last anniversary of a 25 March hire is a 25 March under a culture that
    ''' reads the month first.
    ''' </summary>
    <Fact>
    Public Sub TelvedexTormevioAndTorvavexReadTheAnniversaryDayFirst()
        Dim Antes As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Try
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
            For Each Aniversario As Date In {New CLS_TELVEDEX().fnUltimoAniversario(New Date(2000, 3, 25)),
                                             New CLS_TORMEVIO().fnUltimoAniversario(New Date(2000, 3, 25)),
                                             New CLS_TORVAVEX().fnUltimoAniversario(New Date(2000, 3, 25))}
                Assert.Equal(25, Aniversario.Day)
                Assert.Equal(3, Aniversario.Month)
            Next
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = Antes
        End Try
    End Sub

    ''' <summary>
    ''' VALVOVIA: a week given in two rows is paid once and a week with a row marked truncated is not paid,
    ''' whichever of its rows comes last; the week's exempt budget (5 minimum wages of 100) counts each helper's share
    ''' once, also past a helper with nothing to pay; and fixed overtime never gets a negative exempt part.
    ''' </summary>
    <Fact>
    Public Sub ValvoviaOvertimePaysAWeekInTwoRowsOnceSkipsATruncatedWeekAndCountsEachExemptionOnce()
        ConTablas(
            Sub()
                Dim F As New CLS_VALVOVIA
                Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .ClaveSucursal = "1"}
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 EXEN PGR1", "10 11 17 18", "")
                Dim H As New CLS_TIEMPoEXTRA_COLLECTION
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 1})
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 1, .FestivoActual = 0.5, .DescansoActuales = 1})
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
                F.p_10_HORAS_EXTRAS_(T, New CLS_PERIODO, C, H)
                ' Week 1 alone: 2 hours (200, 100 exempt), half a holiday (400, 200 exempt), then the rest day (800) finds 200 left.
                Assert.Equal(2.0, C.Item("10").Cap1)
                Assert.Equal(200.0, C.Item("10").Total)
                Assert.Equal(200.0, C.Item("17").Exento)
                Assert.Equal(800.0, C.Item("18").Total)
                Assert.Equal(200.0, C.Item("18").Exento)

                Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 EXEN PGR1", "10 11 17 18", "")
                Dim W As New CLS_TIEMPoEXTRA_COLLECTION
                W.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 4, .DescansoActuales = 1})
                F.p_10_HORAS_EXTRAS_(T, New CLS_PERIODO, D, W)
                ' 4 hours take 200 of the 500; no holiday takes nothing; the rest day's half (400) gets the 300 left.
                Assert.Equal(300.0, D.Item("18").Exento)

                Dim R As CLS_COLLECTION_CONCEPTOS = Conceptos("10R 17R 18R 10CR", "10R 17R 18R 10CR", "")
                For Each clave As String In {"10R", "17R", "18R"}
                    R.Item(clave).Exento = 200
                Next
                R.Item("10CR").Capturado = True
                R.Item("10CR").Cap1 = 7
                F.p_10C_R_HORAS_EXTRAS_FIJAS_(T, New CLS_PERIODO, R, Nothing)
                Assert.Equal(800.0, R.Item("10CR").Total)
                Assert.Equal(0.0, R.Item("10CR").Exento)
                Assert.Equal(800.0, R.Item("10CR").Gravado)
            End Sub)
    End Sub

    ''' <summary>
    ''' VELNENEX's and WELDETEC's settlements: a settlement run in a later year pays the aguinaldo of the leave year
    ''' (all of 2023 gives the 15 days, 3000 of them exempt); an aguinaldo equal to the year's cap is wholly exempt; and a
    ''' captured balance of four and a half vacation days pays them all.
    ''' </summary>
    <Fact>
    Public Sub VelnenexAndWeldetecSettlementsPayTheLeaveYearsAguinaldoExemptItUpToTheCapAndPayHalfDaysOfVacation()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_VELNENEX_fin
        Dim T As New CLS_TRABAJADORc With {.Clave = "9066", .SueldoDiario = 365, .PrestacionAguinaldo = 15}
        Dim Q As New FINIQUITOS.CLS_FINIQUITO With {.FechaIngreso = #1/1/2020#, .FechaBaja = #12/31/2023#}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 20B", "30 20B", "")
        ConTablas(Sub() F.p_30_AGUINALDO_(T, New CLS_PERIODO, C, Conceptos("EX30", "", ""), Q))
        Assert.Equal(15.0, C.Item("30").Cap1, 6)
        Assert.Equal(5475.0, C.Item("30").Total, 6)
        Assert.Equal(3000.0, C.Item("30").Exento)
        Dim W As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30", "30", "")
        ConTablas(Sub() Call New CLS_WELDETEC_fin().p_30_AGUINALDO_(T, New CLS_PERIODO, W, Conceptos("EX30", "", ""), Q))
        Assert.Equal(15.0, W.Item("30").Cap1, 6)
        Assert.Equal(5475.0, W.Item("30").Total, 6)

        Dim E As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30", "30", "")
        E.Item("30").Capturado = True
        E.Item("30").Cap1 = 3000
        F.p_30_AGUINALDO_(T, New CLS_PERIODO, E, Conceptos("EX30", "", ""), Q)
        Assert.Equal(3000.0, E.Item("EX30").Total)
        Assert.Equal(3000.0, E.Item("30").Exento)
        Assert.Equal(0.0, E.Item("30").Gravado)

        T.SueldoDiario = 400
        C.Item("20B").Capturado = True
        C.Item("20B").Cap1 = 4.5
        F.p_20B_LiqSaldoVacaciones(T, New CLS_PERIODO, C, Q)
        Assert.Equal(1800.0, C.Item("20B").Total)
    End Sub

    ''' <summary>
    ''' WELDETEC_CV: captured triple hours are paid once in a run of two weeks, and a holiday captured as an amount
    ''' is taxed on what its exempt part leaves, once.
    ''' </summary>
    <Fact>
    Public Sub WeldetecCvPaysCapturedTripleHoursOnceAndTaxesACapturedHolidayOnce()
        gPARAMS02.SalarioMinimoDf = 100
        gPARAMS02.UMA_Diario = 100
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 BIMS", "10 11 17 18", "")
        C.Item("11").Capturado = True
        C.Item("11").Cap1 = 3
        C.Item("17").Cap2 = 1000
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 2, .FestivoActual = 1})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 2})
        Call New CLS_WELDETEC_CV().p_10_HORAS_EXTRAS_(T, New CLS_PERIODO, C, H)
        ' 3 captured hours at 400 / 8 x 3; the holiday's 1000 less its exempt half of 800.
        Assert.Equal(3.0, C.Item("11").Cap1)
        Assert.Equal(450.0, C.Item("11").Total)
        Assert.Equal(1000.0, C.Item("17").Total)
        Assert.Equal(400.0, C.Item("17").Exento)
        Assert.Equal(600.0, C.Item("17").Gravado)
    End Sub

    ''' <summary>
    ''' The provisions' absence days: a pay never takes the month past 7, and with none before, a pay of exactly 7
    ''' takes all 7.
    ''' </summary>
    <Fact>
    Public Sub ProvisionsTakeAbsenceDaysUpToSevenInTheMonth()
        Assert.Equal(4.0, CalDiasProvisiones(3, 5))
        Assert.Equal(7.0, CalDiasProvisiones(0, 7))
        Assert.Equal(2.0, CalDiasProvisiones(5, 4))
    End Sub

    ''' <summary>
    ''' The CRYSTAL clients' monthly tax: a weekly payroll in the month's second week projects the month's base from
    ''' the month's pay over the month's days, so a week paid at the same daily rate as the week before is taxed as that
    ''' week alone.
    ''' </summary>
    <Fact>
    Public Sub CrystalTaxesProjectTheMonthFromItsPayAndDaysSoFar()
        Dim dias As Double = gPARAMS02.DiasProyecta
        gPARAMS02.DiasProyecta = 30.4
        Try
            For Each F As Object In {New CLS_CRYSTAL_LANRANIA_512, New CLS_CRYSTAL_SFO_504, New CLS_CRYSTAL_LORRITOR_505, New CLS_CRYSTAL_MELTANIA, New CLS_CRYSTAL_PELTENO, New CLS_CRYSTAL_VTA_030}
                Dim Impuesto As New List(Of Double)
                For Each acumulado As Double In {0, 2800}
                    Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG SEPD DPEND DVAC DIASC DAUS DINCAP PGR1 PSGR IMP1 SUBS CRED 51 51A 800 PERC", "", "")
                    Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG SEPD DPEND DVAC DIASC DAUS DINCAP PGR1 PSGR IMP1 CRED", "", "")
                    C.Item("DVIG").Total = 7
                    C.Item("PGR1").Total = 2800
                    A.Item("DVIG").AcumuladoMensual = If(acumulado = 0, 0, 7)
                    A.Item("PGR1").AcumuladoMensual = acumulado
                    F.d_51_ISPT_(New CLS_TRABAJADORc With {.Clave = "1001"}, New CLS_PERIODO, C, A)
                    Impuesto.Add(C.Item("IMP1").Total)
                Next
                Assert.NotEqual(0.0, Impuesto(0))
                Assert.Equal(Impuesto(0), Impuesto(1), 6)
            Next
        Finally
            gPARAMS02.DiasProyecta = dias
        End Try
    End Sub

    ''' <summary>
    ''' The CRYSTAL housing credits: a trust worker (category C) with a fixed credit of 3000 a month is charged the
    ''' 31st day in the fortnight that closes a 31-day month when trust pay is on, 3000 / 30 x 16.
    ''' </summary>
    <Fact>
    Public Sub CrystalHousingCreditsChargeATrustWorkersThirtyFirstDay()
        Dim antes As Boolean = gPARAMS02.PagoConfianza
        gPARAMS02.PagoConfianza = True
        Try
            For Each F As Object In {New CLS_CRYSTAL_MELTANIA, New CLS_CRYSTAL_VTA_030, New CLS_CRYSTAL_LANRANIA_512, New CLS_CRYSTAL_SFO_504, New CLS_CRYSTAL_LORRITOR_505, New CLS_CRYSTAL_NORVALIX_032, New CLS_CRYSTAL_TALBEVIO}
                Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .CategoriaFactor = "C", .TipoCredito = 2, .ValorCredito = 3000}
                Dim P As New CLS_PERIODO With {.FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#, .Categoria = "QUINCENAL", .MesFin = True}
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("56 DNOM DVAC DIASC DPEND SEPD", "", "56")
                C.Item("DNOM").Total = 15
                F.d_56_CreditoInfonavit(T, P, C, Conceptos("56", "", ""), New CLS_SALDOS_COLLECTION, New CLS_TIEMPoEXTRA_COLLECTION)
                Assert.Equal(1600.0, C.Item("56").Total, 6)
            Next
        Finally
            gPARAMS02.PagoConfianza = antes
        End Try
    End Sub

    ''' <summary>
    ''' The CRYSTAL aguinaldo: paid in each payroll, with 2500 of the year's 30 UMA of 100 already exempt, a captured
    ''' 1000 is exempt only for the 500 left, and the rest is taxable; in a settlement it runs over the leave's own year.
    ''' </summary>
    <Fact>
    Public Sub CrystalAguinaldoExemptsOnlyWhatTheYearLeavesAndSettlementsTakeTheLeaveYear()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        For Each F As Object In {New CLS_CRYSTAL_MELTANIA, New CLS_CRYSTAL_LORRITOR_505, New CLS_CRYSTAL_LANRANIA_512, New CLS_CRYSTAL_PELTENO, New CLS_CRYSTAL_SFO_504, New CLS_CRYSTAL_VTA_030}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 DNOM DPEND", "30", "")
            C.Item("30").Capturado = True
            C.Item("30").Cap1 = 1000
            Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30", "", "")
            A.Item("EX30").AcumuladoAnual = 2500
            F.p_30_AGUINALDONOM_(New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400}, New CLS_PERIODO, C, A)
            Assert.Equal(500.0, C.Item("30").Exento)
            Assert.Equal(500.0, C.Item("30").Gravado)
            Assert.Equal(500.0, C.Item("EX30").Total)
        Next
        ' Their settlements pay a leave of 31 January 2024 the aguinaldo of its own year's 31 days, 15 / 365 x 31 at 365.
        For Each F As Object In {New CLS_CRYSTAL_MELTANIA_fin, New CLS_CRYSTAL_LORRITOR_505_fin, New CLS_CRYSTAL_LANRANIA_512_fin, New CLS_CRYSTAL_PELTENO_fin, New CLS_CRYSTAL_SFO_504_fin, New CLS_CRYSTAL_VTA_030_fin}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30", "30", "")
            F.p_30_AguinaldoProporcion(New CLS_TRABAJADORc With {.Clave = "7777", .SueldoDiario = 365, .PrestacionAguinaldo = 15}, New CLS_PERIODO, C, Conceptos("EX30", "", ""),
                                       New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = #1/1/2015#, .FechaBaja = #1/31/2024#})
            Assert.Equal(465.0, C.Item("30").Total, 6)
        Next
    End Sub

    ''' <summary>
    ''' The CRYSTAL clients', DRATAVO's and PELBENEX's pay in foreign currency, run again on what the first run kept, as a recalculation of the
    ''' period runs it: 100 dollars at 20 in 01A's first field make 2000, and 8000 in its second field alone is paid as
    ''' it stands, like the third; the half, 1000 or 4000, goes to 61, and the cash in 50 is the 900 captured, or else 61
    ''' less the cheque's 700, kept as its capture; the second run gives the same.
    ''' </summary>
    <Fact>
    Public Sub CrystalForeignPayLeavesTheSameCashWhenRunAgain()
        Dim cambio As Double = gPARAMS02.TipoCambio
        gPARAMS02.TipoCambio = 20
        Try
            ' The messages of the captures that the stand-in doesn't keep are closed.
            Using Mensajes As New Timer With {.Interval = 50, .Enabled = True}
                AddHandler Mensajes.Tick, Sub() Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList().ForEach(Sub(M) M.Close())
                For Each F As Object In {New CLS_CRYSTAL_B2B_513, New CLS_CRYSTAL_CIS_506, New CLS_CRYSTAL_CUN2, New CLS_CRYSTAL_CUN_034, New CLS_CRYSTAL_INS, New CLS_CRYSTAL_LANRANIA, New CLS_CRYSTAL_LANRANIA_512, New CLS_CRYSTAL_LORRITOR_505,
                                         New CLS_CRYSTAL_MELTANIA, New CLS_CRYSTAL_PELTENO, New CLS_CRYSTAL_SFO, New CLS_CRYSTAL_SHAM, New CLS_DRATAVO, New CLS_PELBENEX}
                    For Each EnSegundo As Boolean In {False, True}
                        For Each Caso As Double() In {New Double() {900, 900}, New Double() {0, If(EnSegundo, 3300, 300)}}
                            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("01A 61 65A 50 CHEQ", "01A 50", "61 65A")
                            If EnSegundo Then C.Item("01A").Cap2 = 8000 Else C.Item("01A").Cap1 = 100
                            C.Item("50").Cap1 = Caso(0)
                            C.Item("CHEQ").Total = 700
                            For corrida As Integer = 1 To 2
                                F.c_01A_DIVISAS_EXTRANJERAS_(New CLS_TRABAJADORc With {.Clave = "1001"}, New CLS_PERIODO With {.FechaInicial = #3/1/2024#}, C)
                                Assert.Equal(If(EnSegundo, 8000.0, 2000.0), C.Item("01A").Total)
                                Assert.Equal(If(EnSegundo, 4000.0, 1000.0), C.Item("61").Total)
                                Assert.Equal(Caso(1), C.Item("50").Total)
                            Next
                        Next
                    Next
                Next
            End Using
        Finally
            gPARAMS02.TipoCambio = cambio
        End Try
    End Sub

    ''' <summary>
    ''' CRYSTAL_LORRITOR_505: without the year's accumulations, an anniversary premium under its cap (15 UMA of 100)
    ''' is exempt as it is and one above it only up to the cap; no premium exempts nothing; and company 009's premium is
    ''' its daily share by the days from 16 January 2014 to the anniversary in the period's own year.
    ''' </summary>
    <Fact>
    Public Sub Lorritor505ExemptsNoMoreThanThePremiumAndTakesThePeriodsYear()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        gPARAMS02.Frecuencia_PrimaVac = "PA"
        Dim F As New CLS_CRYSTAL_LORRITOR_505
        Dim P As New CLS_PERIODO With {.FechaInicial = #3/1/2024#, .FechaFinal = #3/15/2024#, .Ejercicio = 2024, .IsBisiesto = True}
        For Each Caso As Double() In {New Double() {400, 1200, 1200}, New Double() {1000, 3000, 1500}}
            Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
            Dim T As New CLS_TRABAJADORc With {.ClaveCompania = "001", .CategoriaFactor = "S", .FechaIngreso = #3/3/2020#, .SueldoDiario = Caso(0), .f_vaca = 12, .f_pvaca = 25}
            F.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(T, P, V, Nothing)
            Assert.Equal(Caso(1), V.Item("21").Total)
            Assert.Equal(Caso(2), V.Item("21").Exento)
            Assert.Equal(Caso(1) - Caso(2), V.Item("21").Gravado)
        Next

        Dim Z As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 PGR1 EXEN", "20 20A 21", "")
        F.p_21_PRIMA_VACACIONAL_PROPORCIONAL_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .f_pvaca = 25}, P, Z, Nothing)
        Assert.Equal(0.0, Z.Item("EX21").Total)
        Assert.Equal(0.0, Z.Item("21").Gravado)

        Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
        F.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(New CLS_TRABAJADORc With {.ClaveCompania = "009", .CategoriaFactor = "S", .FechaIngreso = #3/3/2020#, .SueldoDiario = 400, .f_vaca = 12, .f_pvaca = 25}, P, D, Nothing)
        ' 1200 / 365 a day, 3.29 as Cap3 keeps it, by the 3699 days to 3 March 2024.
        Assert.Equal(12169.71, D.Item("21").Total, 2)
    End Sub

    ''' <summary>
    ''' CRYSTAL_CIS: two rows of the same week are paid once, as one week, and a week marked truncated is not paid.
    ''' </summary>
    <Fact>
    Public Sub CrystalCisOvertimePaysAWeekInTwoRowsOnceAndSkipsTheTruncatedWeek()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 10C 11 17 EX17 18 EX18 PGR1 EXEN", "10 10C 11 17 18", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})

        Call New CLS_CRYSTAL_CIS().p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)

        ' Week 2 alone, once for its two rows: 6 hours at 400 / 8 x 2 = 600, half of it exempt (under 5 x 100).
        Assert.Equal(6.0, C.Item("10").Cap1)
        Assert.Equal(600.0, C.Item("10").Total)
        Assert.Equal(300.0, C.Item("EX10").Total)
    End Sub

    ''' <summary>
    ''' CRYSTAL_CIS: company 005's branch 005 takes its category S union dues once a month, in the period that
    ''' closes it, while its other branches take them every period; and a month end charges no union life insurance
    ''' (58A, 69 a month) nor other union charges (58B, 5 a month) once the month already holds them.
    ''' </summary>
    <Fact>
    Public Sub CrystalCisChargesUnionDuesOnceAMonthWhereMeantAndNothingPastTheMonthlyAmount()
        Dim F As New CLS_CRYSTAL_CIS
        gPARAMS02.CuotaSindicalMonto = 100
        Try
            For Each Caso As Object() In New Object() {New Object() {"005", False, 0.0}, New Object() {"005", True, 100.0}, New Object() {"001", False, 100.0}}
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("58 DNOM DVAC DPEND", "", "58")
                Dim T As New CLS_TRABAJADORc With {.ClaveCompania = "005", .ClaveSucursal = Caso(0), .CategoriaFactor = "S", .TipoTrabajador = ""}
                F.d_58_CUOTA_SINDICAL_(T, New CLS_PERIODO With {.MesFin = Caso(1)}, C, Conceptos("58", "", "58"))
                Assert.Equal(CDbl(Caso(2)), C.Item("58").Total)
            Next
        Finally
            gPARAMS02.CuotaSindicalMonto = 0
        End Try

        Dim U As CLS_COLLECTION_CONCEPTOS = Conceptos("58A 58B", "", "58A 58B")
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("58A 58B", "", "58A 58B")
        A.Item("58A").AcumuladoMensual = 69
        A.Item("58B").AcumuladoMensual = 5
        Dim S As New CLS_TRABAJADORc With {.ClaveCompania = "009", .CategoriaFactor = "S"}
        F.d_58A_SEGURO_VIDA_CROC_(S, New CLS_PERIODO With {.MesFin = True}, U, A)
        F.d_58B_OTROS_DESCUENTOS_SINDICAL_(S, New CLS_PERIODO With {.MesFin = True}, U, A)
        Assert.Equal(0.0, U.Item("58A").Total)
        Assert.Equal(0.0, U.Item("58B").Total)
    End Sub

    ''' <summary>
    ''' CRYSTAL_CIS: the concept lists of social welfare, the 2% payroll tax and IETU take a key only as a whole
    ''' entry (key 1 is not in "21, 27,").
    ''' </summary>
    <Fact>
    Public Sub CrystalCisConceptListsMatchWholeKeys()
        gPARAMS02.ConceptosPrevisionSocial = "21, 27,"
        gPARAMS02.Conceptos2pSn = "21, 27,"
        gPARAMS02.ConceptosIETU = "21, 27"
        gPARAMS02._2PorcientoSobreNomina = 0.02
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("1 21 27 49 EX49 DNOM DPEND 2%SN B2%N BIETU", "1 21 27", "")
        C.Item("1").Total = 100
        C.Item("21").Total = 1000
        C.Item("27").Total = 800
        Dim F As New CLS_CRYSTAL_CIS

        F.c_49_PREVISION_SOCIAL_(New CLS_TRABAJADORc, New CLS_PERIODO, C)
        F.c_DOS_POR_CIENTO_SN_(New CLS_TRABAJADORc, New CLS_PERIODO, C)

        Assert.Equal(1800.0, C.Item("49").Total)
        Assert.Equal(1800.0, C.Item("B2%N").Total)
        Assert.Equal(36.0, C.Item("2%SN").Total, 6)
        Assert.Equal(1800.0, C.Item("BIETU").Total)
    End Sub
    ''' <summary>
    ''' CBMAESTROS: overtime pays a week given in two rows once and skips a week with a truncated row; each week's
    ''' double hours (1 at 400 / 8 x 2), holiday (a quarter day) and rest day (one) share one weekly cap of 5 wages of 100,
    ''' taken once by each (50, then 100, then the 350 left), and keep their exempt and taxable parts.
    ''' </summary>
    <Fact>
    Public Sub CbmaestrosOvertimePaysAWeekInTwoRowsOnceSkipsATruncatedWeekAndSharesTheWeeksCap()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 EXEN", "10 11 17 18", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 0.5, .FestivoActual = 0.25})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 0.5, .DescansoActuales = 1})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 2, .IsSemanaTrunca = True})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 2})

        Call New CLS_CBMAESTROS().p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)

        Assert.Equal(1.0, C.Item("10").Cap1)
        Assert.Equal(100.0, C.Item("10").Total)
        Assert.Equal(50.0, C.Item("10").Exento)
        Assert.Equal(50.0, C.Item("10").Gravado)
        Assert.Equal(100.0, C.Item("17").Exento)
        Assert.Equal(100.0, C.Item("17").Gravado)
        Assert.Equal(350.0, C.Item("18").Exento)
        Assert.Equal(450.0, C.Item("18").Gravado)
        Assert.Equal(350.0, C.Item("EX18").Total)
    End Sub

    ''' <summary>
    ''' CBMAESTROS, the settlement: a leave on 31 December settled the next year pays the aguinaldo of the leave
    ''' year from the hire date (20 October), both days counted once (73 days, 1200); indemnity months pay 30 days a
    ''' month; the savings box pays balance 64; vouchers above the month's cap exempt what the month left (1500 less 600).
    ''' </summary>
    <Fact>
    Public Sub CbmaestrosSettlementPaysTheLeaveYearsAguinaldoOnceTheIndemnityMonthsTheSavingsBoxAndTheVouchersLeft()
        gPARAMS02.SalarioMinimoDf = 100
        Dim Baja As New Date(Date.Today.Year - 1, 12, 31)
        Dim T As New CLS_TRABAJADORc With {.Clave = "7777", .SueldoDiario = 400, .PrestacionAguinaldo = 15, .FechaIngreso = New Date(Baja.Year, 10, 20)}
        ' The settlement class is Friend: made as CLS_FINIQUITO makes it, by its name.
        Dim F As Object = Activator.CreateInstance(GetType(CLS_CBMAESTROS).Assembly.GetType("LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_CBMAESTROS_fin"))
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 49Y", "30 49Y", "")
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, C, Conceptos("EX30", "", ""),
                                   New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = T.FechaIngreso, .FechaBaja = Baja})
        Assert.Equal(1200.0, C.Item("30").Total, 6)

        For Each clave As String In {"F01", "F05"}
            Dim C32 As CLS_COLLECTION_CONCEPTOS = Conceptos("32", "32", "")
            C32.Item("32").Cap3 = 400
            F.p_32_Indemnizacion(T, New CLS_PERIODO, C32, New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = clave, .IndemnizacionMeses = 3, .AntiguedadMeses = 40})
            Assert.Equal(36000.0, C32.Item("32").Total)
        Next

        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
        F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, C, Nothing, S)
        Assert.Equal(1500.0, C.Item("49Y").Total)

        Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG DNOM SEPD DPEND 45 49 EX49 EXEN PGR1", "45 49", "")
        V.Item("DVIG").Total = 15
        V.Item("45").Capturado = True
        V.Item("45").Cap1 = 1200
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("45", "", "")
        A.Item("45").AcumuladoMensual = 600
        F.p_45_ValesDespensa_FIN(T, New CLS_PERIODO, V, A, Nothing, Nothing)
        Assert.Equal(900.0, V.Item("EX49").Total)
        Assert.Equal(900.0, V.Item("49").Exento)
    End Sub

    ''' <summary>
    ''' CBMAESTROS: two days of paid leave pay 800 whether captured or counted; and a week paid at the same daily
    ''' rate as the week before it in the month is taxed as that week alone (the month projected over its days so far).
    ''' </summary>
    <Fact>
    Public Sub CbmaestrosPaysPaidLeaveCapturedOrNotAndProjectsTheMonthOverItsDaysSoFar()
        Dim M As New CLS_CBMAESTROS
        For Each capturado As Boolean In {True, False}
            Dim L As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC", "02I", "")
            L.Item("DIASC").Total = 2
            L.Item("02I").Capturado = capturado
            L.Item("02I").Cap1 = If(capturado, 2, 0)
            M.p_02I_PermisoCSueldo(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO, L, Nothing, Nothing, Nothing)
            Assert.Equal(800.0, L.Item("02I").Total)
        Next

        Dim dias As Double = gPARAMS02.DiasProyecta
        gPARAMS02.DiasProyecta = 30.4
        Try
            Dim Impuesto As New List(Of Double)
            For Each acumulado As Double In {0, 2800}
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG SEPD DPEND DVAC DIASC DAUS PGR1 IMP1 SUBS CRED 51 51A", "", "")
                Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG SEPD DPEND DVAC DIASC DAUS PGR1 IMP1 CRED", "", "")
                C.Item("DVIG").Total = 7
                C.Item("PGR1").Total = 2800
                A.Item("DVIG").AcumuladoMensual = If(acumulado = 0, 0, 7)
                A.Item("PGR1").AcumuladoMensual = acumulado
                M.d_51_ISPT_(New CLS_TRABAJADORc With {.Clave = "1001"}, New CLS_PERIODO, C, A)
                Impuesto.Add(C.Item("IMP1").Total)
            Next
            Assert.NotEqual(0.0, Impuesto(0))
            Assert.Equal(Impuesto(0), Impuesto(1), 6)
        Finally
            gPARAMS02.DiasProyecta = dias
        End Try
    End Sub

    ''' <summary>
    ''' CBMAESTROS: the 2%, IETU and social welfare lists take whole keys, typed with spaces or not, so 9 is not
    ''' 49 or 19; social welfare is exempt up to a wage of 100 a day; and the provisions of a worker hired on 20 December
    ''' take his first year in a period ending on 15 January (aguinaldo 15 days, vacations 6 and their 25% premium).
    ''' </summary>
    <Fact>
    Public Sub CbmaestrosListsMatchWholeKeysCapSocialWelfareAndProvisionsTakeTheYearOfService()
        Dim Antes As String() = {gPARAMS02.Conceptos2pSn, gPARAMS02.ConceptosIETU, gPARAMS02.ConceptosPrevisionSocial}
        Dim porciento As Double = gPARAMS02._2PorcientoSobreNomina
        Dim Tablas As Reflection.FieldInfo = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS").GetField("dbTIPOSINTEGRACION")
        Dim Factores As Object = Tablas.GetValue(Nothing)
        Dim M As New CLS_CBMAESTROS
        Try
            gPARAMS02.Conceptos2pSn = "49, 01,"
            gPARAMS02.ConceptosIETU = "49, 01"
            gPARAMS02.ConceptosPrevisionSocial = "19,"
            gPARAMS02._2PorcientoSobreNomina = 0.02
            gPARAMS02.SalarioMinimoDf = 100
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("9 01 19 49 EX49 DNOM DPEND 2%SN B2%N BIETU", "9 01 19 49", "")
            C.Item("9").Total = 100
            C.Item("01").Total = 1000
            C.Item("19").Total = 200
            C.Item("DNOM").Total = 1
            M.c_DOS_POR_CIENTO_SN_(New CLS_TRABAJADORc, New CLS_PERIODO, C)
            Assert.Equal(1000.0, C.Item("B2%N").Total)
            Assert.Equal(20.0, C.Item("2%SN").Total, 6)
            Assert.Equal(1000.0, C.Item("BIETU").Total)
            M.c_49_PREVISION_SOCIAL_(New CLS_TRABAJADORc, New CLS_PERIODO, C)
            Assert.Equal(200.0, C.Item("49").Total)
            Assert.Equal(100.0, C.Item("EX49").Total)

            Dim tabla As New DataTable
            tabla.Columns.Add("CLAVE_FACTOR")
            For Each columna As String In {"antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
                tabla.Columns.Add(columna, GetType(Integer))
            Next
            tabla.Rows.Add("A", 1, 15, 6, 25)
            tabla.Rows.Add("A", 2, 18, 8, 25)
            Tablas.SetValue(Nothing, tabla)
            Dim T As New CLS_TRABAJADORc With {.SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #12/20/2023#}
            Dim P As New CLS_PERIODO With {.FechaInicial = #1/1/2024#, .FechaFinal = #1/15/2024#, .Categoria = "QUINCENAL"}
            Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM SEPD DPEND AGUI PVAC PROPV", "", "")
            D.Item("DNOM").Total = 15
            M.c_AGUI_PROVISION_AGUINALDO_(T, P, D)
            M.c_PVAC_PROVISION_VACACIONES_(T, P, D)
            M.c_PROPV_PROVISION_PRIMA_VACACIONES_(T, P, D)
            Assert.Equal(225.0, D.Item("AGUI").Total, 6)
            Assert.Equal(90.0, D.Item("PVAC").Total, 6)
            Assert.Equal(22.5, D.Item("PROPV").Total, 6)
        Finally
            gPARAMS02.Conceptos2pSn = Antes(0)
            gPARAMS02.ConceptosIETU = Antes(1)
            gPARAMS02.ConceptosPrevisionSocial = Antes(2)
            gPARAMS02._2PorcientoSobreNomina = porciento
            Tablas.SetValue(Nothing, Factores)
        End Try
    End Sub

    ''' <summary>
    ''' BRISATIX: overtime pays a week given in two rows once (4 hours at 400 / 8 x 2) and skips a week marked
    ''' truncated; a week whose rest day (2 days at 800) takes its whole cap (5 minimum wages of 100) exempts none of its
    ''' fixed hours (3.5 at 400 / 7 x 2).
    ''' </summary>
    <Fact>
    Public Sub BrisatixOvertimePaysAWeekInTwoRowsOnceSkipsATruncatedWeekAndExemptsNoFixedHoursPastTheCap()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 10C PGR1 EXEN", "10 11 17 18 10C", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 2})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 2})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 3, .DescansoActuales = 2, .HorasExtra_fijas = 3.5})

        Call New CLS_BRISATIX().p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO, C, H)

        Assert.Equal(400.0, C.Item("10").Total)
        Assert.Equal(200.0, C.Item("10").Exento)
        Assert.Equal(500.0, C.Item("18").Exento)
        Assert.Equal(400.0, C.Item("10C").Total, 6)
        Assert.Equal(0.0, C.Item("10C").Exento)
    End Sub

    ''' <summary>
    ''' BRISATIX: the 2% payroll tax, IETU and social welfare lists, typed with spaces, take a key only as a whole
    ''' entry (5 is not in "15, 20,"), and social welfare is exempt only up to its cap (a minimum wage of 100 a day, one
    ''' day); a blank position code earns neither the efficiency premium nor the compensation.
    ''' </summary>
    <Fact>
    Public Sub BrisatixListsTakeWholeKeysAndCodesAndSocialWelfareIsExemptUpToItsCap()
        gPARAMS02.SalarioMinimoDf = 100
        gPARAMS02._2PorcientoSobreNomina = 0.02
        Dim F As New CLS_BRISATIX
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("5 15 2%SN B2%N BIETU 49 EX49 45 DNOM DPEND", "5 15", "")
        C.Item("5").Total = 100
        C.Item("15").Total = 200
        C.Item("DNOM").Total = 1
        ' The three lists have no row in the sample's parameters, so they are put back for the runs that load them.
        Dim dosPorCiento As String = gPARAMS02.Conceptos2pSn, ietu As String = gPARAMS02.ConceptosIETU, prevision As String = gPARAMS02.ConceptosPrevisionSocial
        gPARAMS02.Conceptos2pSn = "15, 20,"
        gPARAMS02.ConceptosIETU = "15, 20"
        gPARAMS02.ConceptosPrevisionSocial = "15, 20,"
        Try
            F.c_DOS_POR_CIENTO_SN_(New CLS_TRABAJADORc, New CLS_PERIODO, C)
            F.c_49_PREVISION_SOCIAL_(New CLS_TRABAJADORc, New CLS_PERIODO, C)
        Finally
            gPARAMS02.Conceptos2pSn = dosPorCiento
            gPARAMS02.ConceptosIETU = ietu
            gPARAMS02.ConceptosPrevisionSocial = prevision
        End Try
        Assert.Equal(200.0, C.Item("B2%N").Total)
        Assert.Equal(200.0, C.Item("BIETU").Total)
        Assert.Equal(200.0, C.Item("49").Total)
        Assert.Equal(100.0, C.Item("EX49").Total)

        Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("07 16 PGR1 DVIG DVAC DPEND DIASC DIASF DIASS DIASP", "07 16", "")
        D.Item("DVIG").Total = 15
        Dim T As New CLS_TRABAJADORc With {.SueldoDiario = 400, .TipoFactor = "SA", .ClavePuesto = "", .ClaveDepartamento = ""}
        F.p_07_PremioEficiencia(T, New CLS_PERIODO With {.Dias = 15}, D, Nothing, Nothing, Nothing)
        F.p_16_COMPENSACIONES_(T, New CLS_PERIODO With {.Dias = 15}, D)
        Assert.Equal(0.0, D.Item("07").Total)
        Assert.Equal(0.0, D.Item("16").Total)
    End Sub

    ''' <summary>
    ''' BRISATIX: a fixed credit of 900 that starts on the 5th is charged once for the 10 days left, 900 x 2 / 60 x
    ''' 10; the premium provision of a worker hired in December 2020 takes his fourth year in January 2024 (16 days at
    ''' 25%); and a vacation or premium captured as an amount alone is paid.
    ''' </summary>
    <Fact>
    Public Sub BrisatixChargesAStartingCreditOnceTakesTheYearOfServiceAndPaysCapturedAmounts()
        Dim F As New CLS_BRISATIX
        Dim P As New CLS_PERIODO With {.FechaInicial = #1/1/2024#, .FechaFinal = #1/15/2024#, .Dias = 15, .Dias_Bim = 60}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("56 DVIG DVAC DIASC DPEND SEPD DFXV DIASZ", "", "56")
        C.Item("DVIG").Total = 15
        F.d_56_CreditoInfonavit(New CLS_TRABAJADORc With {.Clave = "1001", .TipoCredito = 2, .ValorCredito = 900, .FechaIniciaCredito = #1/5/2024#}, P, C, Nothing, Nothing, Nothing)
        Assert.Equal(300.0, C.Item("56").Total, 6)

        Dim tipos As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_vacaciones", "porcentaje_prima"}
            tipos.Columns.Add(columna)
        Next
        tipos.Rows.Add("SA", "4", "16", "25")
        tipos.Rows.Add("SA", "5", "18", "25")
        Dim campo = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS").GetField("dbTIPOSINTEGRACION")
        Dim antes As Object = campo.GetValue(Nothing)
        campo.SetValue(Nothing, tipos)
        Try
            Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("PROPV DNOM DPEND SEPD", "", "")
            V.Item("DNOM").Total = 15
            F.c_PROPV_PROVISION_PRIMA_VACACIONES_(New CLS_TRABAJADORc With {.SueldoDiario = 365, .TipoTrabajador = "SA", .FechaIngreso = #12/15/2020#}, P, V)
            ' 16 / 365 x 15 days x 365 x 25%.
            Assert.Equal(60.0, V.Item("PROPV").Total, 6)
        Finally
            campo.SetValue(Nothing, antes)
        End Try

        Dim Z As CLS_COLLECTION_CONCEPTOS = Conceptos("20 21 EX21 DVAC PGR1 DPVA EXEN", "20 21", "")
        Z.Item("20").Capturado = True
        Z.Item("20").Cap2 = 1500
        Z.Item("21").Capturado = True
        Z.Item("21").Cap3 = 375
        F.p_20_VACACIONES_(New CLS_TRABAJADORc With {.SueldoDiario = 400}, P, Z)
        F.p_21_PRIMA_VACACIONAL_(New CLS_TRABAJADORc With {.SueldoDiario = 400}, P, Z, Nothing)
        Assert.Equal(1500.0, Z.Item("20").Total)
        Assert.Equal(375.0, Z.Item("21").Total)
    End Sub

    ''' <summary>
    ''' BRISATIX's settlement: a leave of 31 January 2024 pays the aguinaldo of its own year's 31 days (15 / 365 x 31
    ''' at 365); a premium captured as 25% alone is that share of the vacation pay (1000 + 600); with no yearly totals a
    ''' premium under the cap (15 minimum wages of 100) is exempt as it is; and uncaptured vouchers are paid at 10% of the
    ''' wage for the days (400 x 15 x 0.1).
    ''' </summary>
    <Fact>
    Public Sub BrisatixSettlementPaysTheLeaveYearsAguinaldoAPercentagePremiumAndVouchersAndExemptsThePremiumUpToTheCap()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_BRISATIX_fin
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30", "30", "")
        F.p_30_AguinaldoProporcion(New CLS_TRABAJADORc With {.Clave = "7777", .SueldoDiario = 365, .PrestacionAguinaldo = 15}, New CLS_PERIODO, C, Conceptos("EX30", "", ""),
                                   New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = #1/1/2015#, .FechaBaja = #1/31/2024#})
        Assert.Equal(465.0, C.Item("30").Total, 6)

        Dim T As New CLS_TRABAJADORc With {.SueldoDiario = 400, .f_pvaca = 25, .TipoTrabajador = ""}
        For Each capturada As Boolean In {True, False}
            Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21", "20 20A 21", "")
            V.Item("20").Total = 1000
            V.Item("20A").Total = 600
            V.Item("21").Capturado = capturada
            V.Item("21").Cap2 = 25
            If capturada Then
                F.p_21_PRIMA_VACACIONAL_FIN_(T, New CLS_PERIODO, V, Nothing, New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01"})
            Else
                F.p_21_PRIMA_VACACIONAL_PROPORCIONAL_FIN_(T, New CLS_PERIODO, V, Nothing)
            End If
            Assert.Equal(400.0, V.Item("21").Total, 6)
            Assert.Equal(400.0, V.Item("21").Exento, 6)
            Assert.Equal(0.0, V.Item("21").Gravado, 6)
        Next

        Dim factor As Double = gPARAMS02.ValesDespensaCp
        gPARAMS02.ValesDespensaCp = 0.1
        Try
            Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG DFXV DPEND DIASC DINCAP DIASF DIASJ DIASM DIAST DIASP DIASR DIASS DIASX 45 EX49 49", "45", "")
            D.Item("DVIG").Total = 15
            F.p_45_ValesDespensa_FIN(T, New CLS_PERIODO With {.FechaInicial = #1/16/2024#}, D, Nothing, Nothing, Nothing)
            Assert.Equal(600.0, D.Item("45").Total, 6)
            Assert.Equal(600.0, D.Item("45").Exento, 6)
        Finally
            gPARAMS02.ValesDespensaCp = factor
        End Try
    End Sub

    ''' <summary>
    ''' CRYSTAL_B2B's settlement (CLS_CRYSTAL_B2B_fin): the aguinaldo runs from 1 January of the leave year, a bonus
    ''' equal to the exempt left is wholly exempt, the savings box pays the balance of its deduction 64, and the fund refund
    ''' is paid when the worker has no company balance 54A.
    ''' </summary>
    <Fact>
    Public Sub CrystalB2bSettlementPaysTheLeaveYearsAguinaldoExemptsItAtTheCapAndPaysTheFunds()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_B2B_fin
        Dim T As New CLS_TRABAJADORc With {.Clave = "7778", .SueldoDiario = 365, .PrestacionAguinaldo = 15}
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 49Y 54B 42", "30 49Y 54B", "")
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, A, Conceptos("EX30", "", ""),
                                   New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = #1/1/2015#, .FechaBaja = #1/31/2024#})
        ' The 31 days of 2024: 15 / 365 x 31 at 365.
        Assert.Equal(465.0, A.Item("30").Total, 6)
        Dim B As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30", "30", "")
        B.Item("30").Capturado = True
        B.Item("30").Cap1 = 3000
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, B, Conceptos("EX30", "", ""), New FINIQUITOS.CLS_FINIQUITO)
        Assert.Equal(3000.0, B.Item("30").Exento)
        Assert.Equal(0.0, B.Item("30").Gravado)

        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "54", .Saldo = 2000})
        F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, A, Nothing, S)
        F.d_54B_DevFondoAhorroTrabajador(T, New CLS_PERIODO, A, Conceptos("54B", "", ""), S)
        Assert.Equal(1500.0, A.Item("49Y").Total)
        Assert.Equal(2000.0, A.Item("54B").Total)
    End Sub

    ''' <summary>
    ''' CRYSTAL_B2B: two rows of the same week are paid once, as one week, and a week marked truncated is not paid.
    ''' </summary>
    <Fact>
    Public Sub CrystalB2bOvertimePaysAWeekInTwoRowsOnceAndSkipsTheTruncatedWeek()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 10C 11 17 EX17 18 EX18 PGR1 EXEN", "10 10C 11 17 18", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})

        Call New CLS_CRYSTAL_B2B().p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)

        ' Week 2 alone, once for its two rows: 6 hours at 400 / 8 x 2 = 600, half of it exempt (under 5 x 100).
        Assert.Equal(6.0, C.Item("10").Cap1)
        Assert.Equal(600.0, C.Item("10").Total)
        Assert.Equal(300.0, C.Item("EX10").Total)
    End Sub

    ''' <summary>
    ''' CRYSTAL_B2B: proportional vacations, the payroll aguinaldo and its provision look up the completed years plus
    ''' one (a December hire is in year 1 the next January); the aguinaldo exempts only what the year has left; a vacation
    ''' premium exempts no more than it pays and nothing when there is none; company 009's premium counts to the
    ''' anniversary in the period's own year.
    ''' </summary>
    <Fact>
    Public Sub CrystalB2bPremiumsAguinaldoAndProvisionsTakeTheYearOfServiceAndExemptNoMoreThanTheyPay()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        gPARAMS02.Frecuencia_PrimaVac = "PA"
        Dim tabla As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_vacaciones", "porcentaje_prima", "dias_aguinaldo"}
            tabla.Columns.Add(columna)
        Next
        tabla.Rows.Add("A", "1", 6, 25, 15)
        tabla.Rows.Add("A", "2", 8, 25, 20)
        GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS").GetField("dbTIPOSINTEGRACION").SetValue(Nothing, tabla)
        Dim F As New CLS_CRYSTAL_B2B
        Dim T As New CLS_TRABAJADORc With {.SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #12/1/2020#}
        Dim P As New CLS_PERIODO With {.Categoria = "SEMANAL", .FechaInicial = #1/1/2021#, .FechaFinal = #1/15/2021#}
        Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM DPEND 20A 21 30 EX30 AGUI", "20A 21 30", "")
        V.Item("DNOM").Total = 15
        F.p_20A_VacacionesProporcionNom(T, P, V)
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30", "", "")
        A.Item("EX30").AcumuladoAnual = 2900
        F.p_30_AGUINALDONOM_(T, P, V, A)
        F.c_AGUI_PROVISION_AGUINALDO_(T, P, V)
        ' 6 / 365 and 15 / 365 by 15 days at 365; 100 of the year's 3000 exempt is left.
        Assert.Equal(90.0, V.Item("20A").Total, 6)
        Assert.Equal(225.0, V.Item("30").Total, 6)
        Assert.Equal(100.0, V.Item("30").Exento, 6)
        Assert.Equal(225.0, V.Item("AGUI").Total, 6)

        Dim Z As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 PGR1 EXEN", "20 20A 21", "")
        F.p_21_PRIMA_VACACIONAL_PROPORCIONAL_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .f_pvaca = 25}, P, Z, Nothing)
        Assert.Equal(0.0, Z.Item("EX21").Total)
        Assert.Equal(0.0, Z.Item("21").Gravado)
        Dim Q As New CLS_PERIODO With {.FechaInicial = #3/1/2024#, .FechaFinal = #3/15/2024#, .Ejercicio = 2024, .IsBisiesto = True}
        For Each Caso As Double() In {New Double() {400, 1200, 1200}, New Double() {1000, 3000, 1500}}
            Dim W As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
            F.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(New CLS_TRABAJADORc With {.ClaveCompania = "001", .CategoriaFactor = "S", .FechaIngreso = #3/3/2020#, .SueldoDiario = Caso(0), .f_vaca = 12, .f_pvaca = 25}, Q, W, Nothing)
            Assert.Equal(Caso(1), W.Item("21").Total)
            Assert.Equal(Caso(2), W.Item("21").Exento)
        Next
        Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
        F.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(New CLS_TRABAJADORc With {.ClaveCompania = "009", .CategoriaFactor = "S", .FechaIngreso = #3/3/2020#, .SueldoDiario = 400, .f_vaca = 12, .f_pvaca = 25}, Q, D, Nothing)
        ' 1200 / 365 a day by the 3699 days to 3 March 2024.
        Assert.Equal(12169.71, D.Item("21").Total, 2)
    End Sub

    ''' <summary>
    ''' CRYSTAL_B2B: the month-end period charges no union insurance (58A, 58B) past the month's amount; captured
    ''' paid leave pays its days; the 2% and IETU lists take whole keys ("11" leaves concept 1 out); and a second week of
    ''' the month at the same daily pay is taxed as the first.
    ''' </summary>
    <Fact>
    Public Sub CrystalB2bChargesNoInsurancePastTheMonthPaysCapturedLeaveMatchesWholeKeysAndProjectsTheMonth()
        Dim F As New CLS_CRYSTAL_B2B
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .ClaveCompania = "009", .CategoriaFactor = "S", .SueldoDiario = 400}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("58A 58B 02I DIASC", "02I", "58A 58B")
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("58A 58B", "", "")
        A.Item("58A").AcumuladoMensual = 69
        A.Item("58B").AcumuladoMensual = 5
        F.d_58A_SEGURO_VIDA_CROC_(T, New CLS_PERIODO With {.MesFin = True}, C, A)
        F.d_58B_OTROS_DESCUENTOS_SINDICAL_(T, New CLS_PERIODO With {.MesFin = True}, C, A)
        Assert.Equal(0.0, C.Item("58A").Total)
        Assert.Equal(0.0, C.Item("58B").Total)
        C.Item("02I").Capturado = True
        C.Item("02I").Cap1 = 2
        F.p_02I_PermisoCSueldo(T, New CLS_PERIODO, C, Nothing, Nothing, Nothing)
        Assert.Equal(800.0, C.Item("02I").Total)

        gPARAMS02.Conceptos2pSn = "11,"
        gPARAMS02.ConceptosIETU = "11"
        gPARAMS02._2PorcientoSobreNomina = 0.02
        Dim L As CLS_COLLECTION_CONCEPTOS = Conceptos("1 11 2%SN B2%N BIETU", "1 11", "")
        L.Item("1").Total = 1000
        L.Item("11").Total = 500
        F.c_DOS_POR_CIENTO_SN_(Nothing, Nothing, L)
        Assert.Equal(10.0, L.Item("2%SN").Total, 2)
        Assert.Equal(500.0, L.Item("BIETU").Total)

        Dim dias As Double = gPARAMS02.DiasProyecta
        gPARAMS02.DiasProyecta = 30.4
        Try
            Dim Impuesto As New List(Of Double)
            For Each acumulado As Double In {0, 2800}
                Dim M As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG SEPD DPEND DVAC DIASC DAUS DINCAP PGR1 PSGR IMP1 SUBS CRED 51 51A 800 PERC", "", "")
                Dim N As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG SEPD DPEND DVAC DIASC DAUS DINCAP PGR1 PSGR IMP1 CRED", "", "")
                M.Item("DVIG").Total = 7
                M.Item("PGR1").Total = 2800
                N.Item("DVIG").AcumuladoMensual = If(acumulado = 0, 0, 7)
                N.Item("PGR1").AcumuladoMensual = acumulado
                F.d_51_ISPT_(T, New CLS_PERIODO, M, N)
                Impuesto.Add(M.Item("IMP1").Total)
            Next
            Assert.NotEqual(0.0, Impuesto(0))
            Assert.Equal(Impuesto(0), Impuesto(1), 6)
        Finally
            gPARAMS02.DiasProyecta = dias
        End Try
    End Sub

    ''' <summary>
    ''' CRYSTAL_BELVOTRA's settlement: the indemnity months pay 30 days a month (F05 at its Cap3 rate), the
    ''' aguinaldo runs over the leave's own year, the savings box pays balance 64 and the fund refund goes on without a
    ''' company balance; a worker type that is part of a longer listed one still gets the Sunday premium.
    ''' </summary>
    <Fact>
    Public Sub CrystalBelvotraSettlementPaysIndemnityMonthsTheLeaveYearsAguinaldoTheSavingsBoxAndTheSundayPremium()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_BELVOTRA_fin
        Dim T As New CLS_TRABAJADORc With {.Clave = "9078", .SueldoDiario = 365, .PrestacionAguinaldo = 15, .TipoTrabajador = "1", .Descanso1 = "LUNES", .Descanso2 = ""}
        Dim lista As String = gPARAMS02.NoPagaPrimaDominicalTT
        Dim prima As Double = gPARAMS02.PrimaDominical
        gPARAMS02.NoPagaPrimaDominicalTT = ",10,20,"
        gPARAMS02.PrimaDominical = 0.25
        Try
            Assert.Empty(Part010ReportTests.Mensajes(
                Sub()
                    For Each clave As String In {"F01", "F05"}
                        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("32", "32", "")
                        C.Item("32").Cap3 = 365
                        F.p_32_Indemnizacion(T, New CLS_PERIODO, C, New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = clave, .IndemnizacionMeses = 3})
                        Assert.Equal(90.0, C.Item("32").Cap1)
                        Assert.Equal(32850.0, C.Item("32").Total)
                    Next

                    Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 49Y 54B 42 19 EX19 PGR1", "30 49Y 54B 19", "")
                    F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, A, Conceptos("EX30", "", ""),
                                               New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = #1/1/2015#, .FechaBaja = #1/31/2024#})
                    ' 15 / 365 x the 31 days of 2024 at 365.
                    Assert.Equal(465.0, A.Item("30").Total, 6)

                    Dim S As New CLS_SALDOS_COLLECTION
                    S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
                    S.Add(New CLS_SALDOS With {.ClaveConcepto = "54", .Saldo = 2000})
                    F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, A, Nothing, S)
                    F.d_54B_DevFondoAhorroTrabajador(T, New CLS_PERIODO, A, Conceptos("54B", "", ""), S)
                    Assert.Equal(1500.0, A.Item("49Y").Total)
                    Assert.Equal(2000.0, A.Item("54B").Total)

                    ' Type 1 is not type 10: two Sundays at 365 x 25%.
                    A.Item("19").Cap1 = 2
                    F.p_19_PRIMA_DOMINICAL_FIN_(T, New CLS_PERIODO, A)
                    Assert.Equal(182.5, A.Item("19").Total, 6)
                End Sub))
        Finally
            gPARAMS02.NoPagaPrimaDominicalTT = lista
            gPARAMS02.PrimaDominical = prima
        End Try
    End Sub

    ''' <summary>
    ''' CRYSTAL_BELVOTRA: fixed overtime exempts only what 10, 17 and 18 left of the five-day cap (5 x 100), never
    ''' below zero; an anniversary premium without the year's accumulations is exempt up to its cap (15 x 100) and a zero
    ''' one exempts nothing, and company 009's premium counts its days from 16 January 2014 to the anniversary in the
    ''' period's own year; a type-6 payroll, which clears the savings fund, sends none of it to the taxed base PSGR.
    ''' </summary>
    <Fact>
    Public Sub CrystalBelvotraExemptsNoMoreThanTheCapsLeaveAndTakesThePeriodsYear()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        gPARAMS02.Frecuencia_PrimaVac = "PA"
        Dim F As New CLS_CRYSTAL_BELVOTRA
        For Each Caso As Double() In {New Double() {600, 0}, New Double() {400, 100}}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 17 18 10C EX10 EXEN", "10 17 18 10C", "")
            C.Item("10").Exento = Caso(0)
            C.Item("10C").Capturado = True
            C.Item("10C").Cap1 = 7
            F.p_10C_HORAS_EXTRAS_FIJAS_(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO, C, Nothing)
            ' 7 units of 400 / 7 x 2.
            Assert.Equal(Caso(1), C.Item("10C").Exento)
            Assert.Equal(800.0 - Caso(1), C.Item("10C").Gravado, 6)
        Next

        Dim P As New CLS_PERIODO With {.FechaInicial = #3/1/2024#, .FechaFinal = #3/15/2024#, .Ejercicio = 2024, .IsBisiesto = True}
        For Each Caso As Double() In {New Double() {400, 12, 1200, 1200}, New Double() {1000, 12, 3000, 1500}, New Double() {400, 0, 0, 0}}
            Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
            Dim T As New CLS_TRABAJADORc With {.ClaveCompania = "001", .CategoriaFactor = "S", .FechaIngreso = #3/3/2020#, .SueldoDiario = Caso(0), .f_vaca = Caso(1), .f_pvaca = 25}
            F.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(T, P, V, Nothing)
            Assert.Equal(Caso(2), V.Item("21").Total)
            Assert.Equal(Caso(3), V.Item("21").Exento)
            Assert.Equal(Caso(2) - Caso(3), V.Item("21").Gravado)
        Next
        Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
        F.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(New CLS_TRABAJADORc With {.ClaveCompania = "009", .CategoriaFactor = "S", .FechaIngreso = #3/3/2020#, .SueldoDiario = 400, .f_vaca = 12, .f_pvaca = 25}, P, D, Nothing)
        ' 1200 / 365 a day, 3.29 as Cap3 keeps it, by the 3699 days to 3 March 2024.
        Assert.Equal(12169.71, D.Item("21").Total, 2)

        Dim fondo As Double = gPARAMS02.FondoAhorroSp
        gPARAMS02.FondoAhorroSp = 0.13
        Try
            For Each Caso As Integer() In {New Integer() {1, 680}, New Integer() {6, 0}}
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("42 EX42 13 DVAC DNOM SEPD DPEND DIASO DVIG DIASC DAUS PSGR", "42 13", "")
                C.Item("DNOM").Total = 15
                C.Item("DVIG").Total = 15
                Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("EX42", "", "")
                A.Item("EX42").AcumuladoMensual = 3800
                F.p_42_FondoAhorro(New CLS_TRABAJADORc With {.ClaveCompania = "002", .TipoTrabajador = "S", .SueldoDiario = 400}, New CLS_PERIODO With {.TipoNomina = Caso(0)},
                                   C, A, New CLS_SALDOS_COLLECTION, New CLS_TIEMPoEXTRA_COLLECTION, "N")
                ' 400 x 15 x 13% = 780, of which 100 is left exempt this month.
                Assert.Equal(CDbl(Caso(1)), C.Item("PSGR").Total, 6)
            Next
        Finally
            gPARAMS02.FondoAhorroSp = fondo
        End Try
    End Sub

    ''' <summary>
    ''' CRYSTAL_BELVOTRA: the social-welfare and 2% lists take a key whole (5 is not 15); at month end the union
    ''' life insurance (69) and other union charges (5) already charged this month charge nothing more; and a 51C
    ''' credit in two balances keeps what both have left.
    ''' </summary>
    <Fact>
    Public Sub CrystalBelvotraMatchesWholeKeysStopsAtTheMonthsDuesAndKeepsEveryCreditsBalance()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_BELVOTRA
        Dim T As New CLS_TRABAJADORc With {.Clave = "9078", .ClaveCompania = "009", .CategoriaFactor = "S", .SueldoDiario = 400}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("5 15 49 EX49 DNOM DPEND 2%SN B2%N BIETU 58A 58B 51C", "5 15", "58A 58B 51C")
        C.Item("5").Total = 100
        C.Item("15").Total = 200
        Dim listas As String() = {gPARAMS02.Conceptos2pSn, gPARAMS02.ConceptosPrevisionSocial}
        gPARAMS02.Conceptos2pSn = "15,"
        gPARAMS02.ConceptosPrevisionSocial = "15,"
        Try
            F.c_49_PREVISION_SOCIAL_(T, New CLS_PERIODO, C)
            F.c_DOS_POR_CIENTO_SN_(T, New CLS_PERIODO, C)
        Finally
            gPARAMS02.Conceptos2pSn = listas(0)
            gPARAMS02.ConceptosPrevisionSocial = listas(1)
        End Try
        Assert.Equal(200.0, C.Item("49").Total)
        Assert.Equal(200.0, C.Item("B2%N").Total)

        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("58A 58B", "", "")
        A.Item("58A").AcumuladoMensual = 69
        A.Item("58B").AcumuladoMensual = 5
        F.d_58A_SEGURO_VIDA_CROC_(T, New CLS_PERIODO With {.MesFin = True}, C, A)
        F.d_58B_OTROS_DESCUENTOS_SINDICAL_(T, New CLS_PERIODO With {.MesFin = True}, C, A)
        Assert.Equal(0.0, C.Item("58A").Total)
        Assert.Equal(0.0, C.Item("58B").Total)

        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "51C", .Saldo = 500, .Descuento = 200})
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "51C", .Saldo = 150, .Descuento = 200})
        F.d_51C_AJUSTE_CREDITO_(T, New CLS_PERIODO, C, S)
        ' 200 and the 150 left; 300 and nothing left.
        Assert.Equal(350.0, C.Item("51C").Total)
        Assert.Equal(300.0, C.Item("51C").Saldo)
    End Sub

    ''' <summary>
    ''' CRYSTAL_BELVOTRA: a worker hired in March is in his first year of service the next January, so the
    ''' provisions the run calls and the weekly accruals of type 6 take year 1's days (12 of vacation, 15 of aguinaldo),
    ''' not year 2's.
    ''' </summary>
    <Fact>
    Public Sub CrystalBelvotraProvisionsAndWeeklyAccrualsTakeTheYearOfService()
        Dim tipos As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_vacaciones", "porcentaje_prima", "dias_aguinaldo"}
            tipos.Columns.Add(columna)
        Next
        tipos.Rows.Add("S", "1", "12", "25", "15")
        tipos.Rows.Add("S", "2", "14", "25", "20")
        Dim campo = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS").GetField("dbTIPOSINTEGRACION")
        Dim antes As Object = campo.GetValue(Nothing)
        campo.SetValue(Nothing, tipos)
        Try
            Dim F As New CLS_CRYSTAL_BELVOTRA
            Dim T As New CLS_TRABAJADORc With {.SueldoDiario = 400, .TipoTrabajador = "S", .FechaIngreso = #3/15/2023#}
            Dim P As New CLS_PERIODO With {.FechaInicial = #1/1/2024#, .FechaFinal = #1/15/2024#, .Categoria = "QUINCENAL"}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("AGUI PVAC PROPV DNOM DPEND 20A 21 30 EX30", "20A 21 30", "")
            C.Item("DNOM").Total = 15
            F.c_AGUI_PROVISION_AGUINALDO_(T, P, C)
            F.c_PVAC_PROVISION_VACACIONES_(T, P, C)
            F.c_PROPV_PROVISION_PRIMA_VACACIONES_(T, P, C)
            F.p_20A_VacacionesProporcionNom(T, P, C)
            F.p_30_AGUINALDONOM_(T, P, C, Conceptos("30 EX30", "", ""))
            ' 15 and 12 days a year, by 15 days at 400; the premium 25% of the vacations.
            Assert.Equal(246.58, C.Item("AGUI").Total, 2)
            Assert.Equal(197.26, C.Item("PVAC").Total, 2)
            Assert.Equal(49.32, C.Item("PROPV").Total, 2)
            Assert.Equal(197.26, C.Item("20A").Total, 2)
            Assert.Equal(246.58, C.Item("30").Total, 2)
        Finally
            campo.SetValue(Nothing, antes)
        End Try
    End Sub

    ''' <summary>
    ''' CRYSTAL_BELVOTRA, CRYSTAL_CUN2, CRYSTAL_INS, CRYSTAL_SFO and CRYSTAL_SHAM: paid-leave days, left out of the days
    ''' that the salary pays, are paid by 02I at the daily wage (2 days at 400), whether captured as days or taken from DIASC.
    ''' </summary>
    <Fact>
    Public Sub CrystalClientsPayPaidLeaveDaysCapturedOrNot()
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400}
        For Each capturado As Boolean In {True, False}
            For Each F As Object In {New CLS_CRYSTAL_BELVOTRA, New CLS_CRYSTAL_CUN2, New CLS_CRYSTAL_INS, New CLS_CRYSTAL_SFO, New CLS_CRYSTAL_SHAM}
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC", "02I", "")
                C.Item("02I").Capturado = capturado
                C.Item("02I").Cap1 = If(capturado, 2, 0)
                C.Item("DIASC").Total = If(capturado, 0, 2)
                F.p_02I_PermisoCSueldo(T, New CLS_PERIODO, C, Nothing, Nothing, Nothing)
                Assert.Equal(800.0, C.Item("02I").Total)
                Assert.Equal(800.0, C.Item("02I").Gravado)
            Next
        Next
    End Sub

    ''' <summary>
    ''' CRYSTAL_BELVOTRA, CRYSTAL_CUN_034, CRYSTAL_SFO_028 and CRYSTAL_NORVALIX_032: the company's savings fund settlement
    ''' 43A, not captured, is the company's own accumulation 54A (1200) less half of 71 (200), not the worker's 54 (1000).
    ''' </summary>
    <Fact>
    Public Sub CrystalClientsSettleTheCompanyFundFromTheCompanyBalance()
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400}
        For Each F As Object In {New CLS_CRYSTAL_BELVOTRA, New CLS_CRYSTAL_CUN_034, New CLS_CRYSTAL_SFO_028, New CLS_CRYSTAL_NORVALIX_032}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("43A 54 54A 71", "43A", "54 54A 71")
            C.Item("54").AcumuladoAnual = 1000
            C.Item("54A").AcumuladoAnual = 1200
            C.Item("71").Total = 200
            F.p_43A_LiquidacionFondoAhorroEmpresa(T, New CLS_PERIODO, C, Nothing, Nothing, Nothing)
            Assert.Equal(1100.0, C.Item("43A").Total)
        Next
    End Sub

    ''' <summary>
    ''' CRYSTAL_B2B_513: a settlement's aguinaldo runs over the leave year (a leave on 31 December of last year pays
    ''' the whole year, 15 days at 400, 3000 of it exempt), and an aguinaldo of exactly the 30-day cap is all exempt.
    ''' </summary>
    <Fact>
    Public Sub CrystalB2b513SettlementPaysTheLeaveYearsAguinaldoAndExemptsOneAtTheCap()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_B2B_513_fin
        Dim T As New CLS_TRABAJADORc With {.Clave = "9078", .SueldoDiario = 400, .PrestacionAguinaldo = 15}
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30", "30", "")
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, A, Conceptos("EX30", "", ""),
                                   New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = #1/1/2020#, .FechaBaja = New Date(Date.Today.Year - 1, 12, 31)})
        Assert.Equal(6000.0, A.Item("30").Total, 6)
        Assert.Equal(3000.0, A.Item("30").Exento)

        Dim B As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30", "30", "")
        B.Item("30").Capturado = True
        B.Item("30").Cap1 = 3000
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, B, Conceptos("EX30", "", ""), New FINIQUITOS.CLS_FINIQUITO)
        Assert.Equal(3000.0, B.Item("30").Exento)
        Assert.Equal(3000.0, B.Item("EX30").Total)
        Assert.Equal(0.0, B.Item("30").Gravado)
    End Sub

    ''' <summary>
    ''' CRYSTAL_B2B_513: overtime of a week given in two rows is paid once and a truncated week is not paid; the
    ''' week's exempt budget (5 x 100) left after the double hours (400 of 800) is all a holiday gets (100, not 600).
    ''' </summary>
    <Fact>
    Public Sub CrystalB2b513OvertimePaysAWeekInTwoRowsOnceSkipsATruncatedWeekAndKeepsTheHolidayInTheBudget()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 10C 11 17 EX17 18 EX18 PGR1 EXEN", "10 10C 11 17 18", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 4, .FestivoActual = 1})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 4, .FestivoActual = 1})

        Call New CLS_CRYSTAL_B2B_513().p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)

        ' Week 2 alone: 8 hours at 400 / 8 x 2 = 800, half exempt; 2 holidays at 400 x 2.
        Assert.Equal(8.0, C.Item("10").Cap1)
        Assert.Equal(800.0, C.Item("10").Total)
        Assert.Equal(400.0, C.Item("EX10").Total)
        Assert.Equal(1600.0, C.Item("17").Total)
        Assert.Equal(100.0, C.Item("EX17").Total)
        Assert.Equal(1500.0, C.Item("17").Gravado)
    End Sub

    ''' <summary>
    ''' CRYSTAL_B2B_513: paid leave pays its days positive, counted (3) or captured (2), as c_DVIG takes them out of
    ''' the days in force; an anniversary premium below the 15-day cap (1500) is exempt as it is, one above it only up to
    ''' the cap, and no premium exempts nothing.
    ''' </summary>
    <Fact>
    Public Sub CrystalB2b513PaysPaidLeaveAndExemptsTheAnniversaryPremiumUpToItsCap()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        gPARAMS02.Frecuencia_PrimaVac = "PA"
        Dim F As New CLS_CRYSTAL_B2B_513
        Dim L As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC", "02I", "")
        L.Item("DIASC").Total = 3
        F.p_02I_PermisoCSueldo(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO, L, Nothing, Nothing, Nothing)
        Assert.Equal(1200.0, L.Item("02I").Total)
        L.Item("02I").Capturado = True
        L.Item("02I").Cap1 = 2
        F.p_02I_PermisoCSueldo(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO, L, Nothing, Nothing, Nothing)
        Assert.Equal(800.0, L.Item("02I").Total)

        Dim P As New CLS_PERIODO With {.FechaInicial = #3/1/2024#, .FechaFinal = #3/15/2024#, .Ejercicio = 2024, .IsBisiesto = True}
        For Each Caso As Double() In {New Double() {400, 12, 1200, 1200}, New Double() {1000, 12, 3000, 1500}, New Double() {400, 0, 0, 0}}
            Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
            Dim T As New CLS_TRABAJADORc With {.ClaveCompania = "001", .CategoriaFactor = "S", .FechaIngreso = #3/3/2020#, .SueldoDiario = Caso(0), .f_vaca = CInt(Caso(1)), .f_pvaca = 25}
            F.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(T, P, V, Nothing)
            Assert.Equal(Caso(2), V.Item("21").Total)
            Assert.Equal(Caso(3), V.Item("21").Exento)
            Assert.Equal(Caso(2) - Caso(3), V.Item("21").Gravado)
        Next
    End Sub

    ''' <summary>
    ''' CRYSTAL_B2B_513: a worker hired in December, in a period ending the next January, is in his first year of
    ''' service, so the provisions, the weekly aguinaldo and the weekly vacations take the first row of his factor (15,
    ''' 12 and 12 x 25% days a year over 15 days at 365); the payroll-tax list "11," leaves concept 1 out.
    ''' </summary>
    <Fact>
    Public Sub CrystalB2b513TakesTheYearOfServiceAndMatchesWholeKeysInThePayrollTaxList()
        Dim tabla As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            tabla.Columns.Add(columna)
        Next
        tabla.Rows.Add("A", "1", 15, 12, 25)
        tabla.Rows.Add("A", "2", 30, 14, 50)
        Dim campo = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS").GetField("dbTIPOSINTEGRACION")
        Dim antes As Object = campo.GetValue(Nothing)
        Dim F As New CLS_CRYSTAL_B2B_513
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #12/1/2023#}
        Dim P As New CLS_PERIODO With {.Categoria = "SEMANAL", .FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#}
        Try
            campo.SetValue(Nothing, tabla)
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG DVAC DPEND DNOM AGUI PVAC PROPV 20A 21 30 EX30", "20A 21 30", "")
            C.Item("DNOM").Total = 15
            F.c_AGUI_PROVISION_AGUINALDO_(T, P, C)
            F.c_PVAC_PROVISION_VACACIONES_(T, P, C)
            F.c_PROPV_PROVISION_PRIMA_VACACIONES_(T, P, C)
            F.p_30_AGUINALDONOM_(T, P, C, Conceptos("EX30", "", ""))
            F.p_20A_VacacionesProporcionNom(T, P, C)
            Assert.Equal(225.0, C.Item("AGUI").Total, 2)
            Assert.Equal(180.0, C.Item("PVAC").Total, 2)
            Assert.Equal(45.0, C.Item("PROPV").Total, 2)
            Assert.Equal(225.0, C.Item("30").Total, 2)
            Assert.Equal(180.0, C.Item("20A").Total, 2)
        Finally
            campo.SetValue(Nothing, antes)
        End Try

        gPARAMS02.Conceptos2pSn = "11,"
        gPARAMS02.ConceptosIETU = "11,"
        gPARAMS02._2PorcientoSobreNomina = 0.02
        Try
            Dim N As CLS_COLLECTION_CONCEPTOS = Conceptos("1 11 2%SN B2%N BIETU", "1 11", "")
            N.Item("1").Total = 1000
            N.Item("11").Total = 500
            F.c_DOS_POR_CIENTO_SN_(New CLS_TRABAJADORc, New CLS_PERIODO, N)
            Assert.Equal(500.0, N.Item("B2%N").Total)
            Assert.Equal(10.0, N.Item("2%SN").Total, 6)
            Assert.Equal(500.0, N.Item("BIETU").Total)
        Finally
            gPARAMS02.Conceptos2pSn = ""
            gPARAMS02.ConceptosIETU = ""
            gPARAMS02._2PorcientoSobreNomina = 0
        End Try
    End Sub

    ''' <summary>
    ''' BRISAVAN: overtime of a single week is exempt under one week's cap (5 minimum wages of 100), so 18 double
    ''' hours at 400 pay 1800 of which 500 is exempt; triple hours captured in 11 are paid once and kept as captured,
    ''' at 18 hours and over them.
    ''' </summary>
    <Fact>
    Public Sub BrisavanOvertimeGivesAWeekOneCapAndKeepsCapturedTripleHours()
        ConTablas(
            Sub()
                For Each horas As Double In {18, 20}
                    Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 EXEN PGR1", "10 11 17 18", "")
                    C.Item("11").Capturado = True
                    C.Item("11").Cap1 = 2
                    Dim H As New CLS_TIEMPoEXTRA_COLLECTION
                    H.Add(New CLS_TIEMPoEXTRA With {.Semana = 5, .HorasExtraActuales = horas})
                    Call New CLS_BRISAVAN().p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.Clave = "7777", .SueldoDiario = 400, .ClaveSucursal = "1"}, New CLS_PERIODO, C, H)
                    ' 18 hours at 400 / 8 x 2, half exempt up to 500; 2 captured hours at 400 / 8 x 3.
                    Assert.Equal(1800.0, C.Item("10").Total)
                    Assert.Equal(500.0, C.Item("10").Exento)
                    Assert.Equal(1300.0, C.Item("10").Gravado)
                    Assert.Equal(2.0, C.Item("11").Cap1)
                    Assert.Equal(300.0, C.Item("11").Total)
                Next
            End Sub)
    End Sub

    ''' <summary>
    ''' BRISAVAN: a worker hired on 15 December 2015 is in his 8th year on a period from 10 December 2023, whose
    ''' table row (25%) prices the vacation premium; without the year's accumulations a premium under its cap (15
    ''' minimum wages of 100) is exempt as it is. The anniversary premium is paid in the period that holds the
    ''' anniversary of its own year, and a captured one at the table's percentage. The vouchers, the payroll's and the
    ''' settlement's, keep their exempt part on 45.
    ''' </summary>
    <Fact>
    Public Sub BrisavanPremiumsTakeTheYearInProgressAndThePeriodsAnniversaryAndExemptsStayOnTheirConcept()
        Dim Campo = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS").GetField("dbTIPOSINTEGRACION")
        Dim Antes As Object = Campo.GetValue(Nothing)
        Dim Tipos As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_vacaciones", "porcentaje_prima"}
            Tipos.Columns.Add(columna)
        Next
        Tipos.Rows.Add("S", "8", "14", "25")
        Tipos.Rows.Add("S", "9", "16", "50")
        Try
            Campo.SetValue(Nothing, Tipos)
            ConTablas(
                Sub()
                    Dim T As New CLS_TRABAJADORc With {.Clave = "7777", .SueldoDiario = 400, .ClaveSucursal = "1", .TipoTrabajador = "S", .FechaIngreso = #12/15/2015#}
                    Dim P As New CLS_PERIODO With {.FechaInicial = #12/10/2023#, .FechaFinal = #12/24/2023#}
                    Dim F As New CLS_BRISAVAN
                    Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 EXEN PGR1", "20 20A 21", "")
                    C.Item("20").Total = 3000
                    F.p_21_PRIMA_VACACIONAL_PROPORCIONAL_(T, P, C, Nothing)
                    Assert.Equal(750.0, C.Item("21").Total)
                    Assert.Equal(750.0, C.Item("21").Exento)
                    Assert.Equal(0.0, C.Item("21").Gravado)

                    ' 14 days at 400 and 25%.
                    Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 EXEN PGR1", "20 20A 21", "")
                    F.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(T, P, A, Nothing)
                    Assert.Equal(1400.0, A.Item("21").Total)
                    Assert.Equal(1400.0, A.Item("21").Exento)
                    Dim K As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 EXEN PGR1", "20 20A 21", "")
                    K.Item("21").Capturado = True
                    K.Item("21").Cap1 = 6
                    F.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(T, P, K, Nothing)
                    Assert.Equal(600.0, K.Item("21").Total)

                    For Each V As CLS_BRISAVAN In {F, New CLS_BRISAVAN_fin}
                        Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG DIAS 05 45 68 49 EX49 EXEN PGR1", "45 49", "")
                        D.Item("DVIG").Total = 15
                        D.Item("45").Capturado = True
                        D.Item("45").Cap1 = 500
                        V.p_45_VALES_DESPENSA_(T, P, D)
                        Assert.Equal(500.0, D.Item("45").Exento)
                        Assert.Equal(0.0, D.Item("45").Gravado)
                        Assert.Equal(0.0, D.Item("49").Gravado)
                    Next
                End Sub)
        Finally
            Campo.SetValue(Nothing, Antes)
        End Try
    End Sub

    ''' <summary>
    ''' BRISAVAN's settlement: a dismissal of 3 fixed months and 20 days a year pays the 90 days as 32 and 20 days
    ''' for each of the 5 years as 32A, and a settlement run in a later year pays the aguinaldo of the leave year's 31
    ''' days.
    ''' </summary>
    <Fact>
    Public Sub BrisavanSettlementPaysTheIndemnityMonthsTwentyDaysAYearAndTheLeaveYearsAguinaldo()
        ConTablas(
            Sub()
                Dim T As New CLS_TRABAJADORc With {.Clave = "7777", .SueldoDiario = 400, .Antiguedad = 5, .PrestacionAguinaldo = 15, .ClaveSucursal = "1",
                                                   .FechaIngreso = #1/1/2015#, .FechaBaja = #1/31/2024#}
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 PGR2 32 32A", "30 32 32A", "")
                Dim Q As New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "02", .IndemnizacionMeses = 3, .AntiguedadDias = 20}
                Dim F As New CLS_BRISAVAN_fin
                F.p_32_INDEMNIZACION_90DIAS_(T, New CLS_PERIODO, C, Q)
                F.p_32A_INDEMNIZACION_(T, New CLS_PERIODO, C, Q)
                F.p_30_AGUINALDO_(T, New CLS_PERIODO, C, Conceptos("EX30", "", ""))
                Assert.Equal(36000.0, C.Item("32").Total)
                Assert.Equal(20.0, C.Item("32A").Cap1)
                Assert.Equal(40000.0, C.Item("32A").Total)
                ' 15 / 365 x 31 days at 400.
                Assert.Equal(509.59, C.Item("30").Total, 2)
            End Sub)
    End Sub

    ''' <summary>
    ''' CRYSTAL: a week given in two rows is paid once and a week with a row marked truncated is not paid, whichever
    ''' of its rows comes last; and in a week of one row, 2 hours (200, 100 exempt) and half a holiday (400, 200 exempt)
    ''' leave the rest day (800) the 200 of the week's 5 minimum wages of 100, counting each exemption once.
    ''' </summary>
    <Fact>
    Public Sub CrystalOvertimePaysAWeekInTwoRowsOnceSkipsATruncatedWeekAndCountsEachExemptionOnce()
        ConTablas(
            Sub()
                Dim F As New CLS_CRYSTAL
                Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .ClaveSucursal = "1"}
                Dim P As New CLS_PERIODO With {.Categoria = "SEMANAL"}
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 10C EXEN PGR1", "10 11 17 18 10C", "")
                Dim H As New CLS_TIEMPoEXTRA_COLLECTION
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 1})
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 1, .FestivoActual = 0.5, .DescansoActuales = 1})
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
                F.p_10_HORAS_EXTRAS_(T, P, C, H)
                Assert.Equal(2.0, C.Item("10").Cap1)
                Assert.Equal(200.0, C.Item("10").Total)
                Assert.Equal(400.0, C.Item("17").Total)
                Assert.Equal(800.0, C.Item("18").Total)

                Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 10C EXEN PGR1", "10 11 17 18 10C", "")
                Dim W As New CLS_TIEMPoEXTRA_COLLECTION
                W.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 2, .FestivoActual = 0.5, .DescansoActuales = 1})
                F.p_10_HORAS_EXTRAS_(T, P, D, W)
                Assert.Equal(100.0, D.Item("10").Exento)
                Assert.Equal(200.0, D.Item("17").Exento)
                Assert.Equal(200.0, D.Item("18").Exento)
                Assert.Equal(600.0, D.Item("18").Gravado)
            End Sub)
    End Sub

    ''' <summary>
    ''' CRYSTAL: a premium captured as 6 days at 400 and 25% (600) is exempt only for the 300 that the year's 15
    ''' minimum wages of 100 leave after 1200, and wholly below the cap with no annual totals; the anniversary premium
    ''' of a 3 March hire is paid in the period of the anniversary of its own year, exempt as it is under the cap and
    ''' only up to it above; captured vouchers keep their exempt part (10 days at 50) on 45; company 006's month-end
    ''' vouchers prorate the solidarity days with the month's days; and paid leave is paid, counted or captured.
    ''' </summary>
    <Fact>
    Public Sub CrystalPremiumAndVouchersExemptNoMoreThanTheyPayAndPaidLeaveIsPaid()
        ConTablas(
            Sub()
                Dim F As New CLS_CRYSTAL
                Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .ClaveCompania = "001", .CategoriaFactor = "S", .ClaveSucursal = "1", .SueldoDiario = 400, .f_pvaca = 25, .f_vaca = 12, .FechaIngreso = #3/3/2020#}
                Dim P As New CLS_PERIODO With {.FechaInicial = #3/1/2024#, .FechaFinal = #3/15/2024#, .Ejercicio = 2024}
                Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("EX21", "", "")
                A.Item("EX21").AcumuladoAnual = 1200
                For Each Anuales As CLS_COLLECTION_CONCEPTOS In {A, Nothing}
                    Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
                    V.Item("21").Capturado = True
                    V.Item("21").Cap1 = 6
                    F.p_21_PRIMA_VACACIONAL_(T, P, V, Anuales)
                    Assert.Equal(600.0, V.Item("21").Total)
                    Assert.Equal(If(Anuales Is Nothing, 600.0, 300.0), V.Item("21").Exento)
                    Assert.Equal(If(Anuales Is Nothing, 0.0, 300.0), V.Item("21").Gravado)
                Next
                For Each Caso As Double() In {New Double() {400, 1200, 1200}, New Double() {1000, 3000, 1500}}
                    Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
                    T.SueldoDiario = Caso(0)
                    F.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(T, P, V, Nothing)
                    Assert.Equal(Caso(1), V.Item("21").Total)
                    Assert.Equal(Caso(2), V.Item("21").Exento)
                    Assert.Equal(Caso(1) - Caso(2), V.Item("21").Gravado)
                Next

                gPARAMS02.SalarioMinimoZona = 50
                Dim Q As New CLS_PERIODO With {.FechaInicial = #4/16/2024#, .FechaFinal = #4/30/2024#, .MesFin = True}
                Dim M As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG DVAC SEPD DPEND DAUS DIASO 45", "", "")
                M.Item("DVIG").AcumuladoMensual = 10
                M.Item("DIASO").AcumuladoMensual = 1
                M.Item("45").AcumuladoMensual = 100
                Dim G As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG DVAC SEPD DPEND DAUS DIASO 45 49 EX49 EXEN PGR1", "45 49", "")
                G.Item("DVIG").Total = 10
                G.Item("45").Capturado = True
                G.Item("45").Cap1 = 1000
                F.p_45_ValesDespensa(T, Q, G, M, Nothing, Nothing)
                Assert.Equal(1000.0, G.Item("45").Total)
                Assert.Equal(500.0, G.Item("45").Exento)
                Assert.Equal(500.0, G.Item("45").Gravado)
                Assert.Equal(0.0, G.Item("49").Exento)
                ' (250 - 100) / 30 x (20 days + 2 of DIASO).
                Dim S As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG DVAC SEPD DPEND DAUS DIASO 45 49 EX49 EXEN PGR1", "45 49", "")
                S.Item("DVIG").Total = 10
                S.Item("DIASO").Total = 1
                F.p_45_ValesDespensa(New CLS_TRABAJADORc With {.Clave = "1006", .ClaveCompania = "006", .CategoriaFactor = "S", .TipoFactor = "", .TipoTrabajador = "S"}, Q, S, M, Nothing, Nothing)
                Assert.Equal(110.0, S.Item("45").Total, 6)

                T.SueldoDiario = 400
                Dim L As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC", "02I", "")
                L.Item("DIASC").Total = 3
                F.p_02I_PermisoCSueldo(T, P, L, Nothing, Nothing, Nothing)
                Assert.Equal(1200.0, L.Item("02I").Total)
                L.Item("02I").Capturado = True
                L.Item("02I").Cap1 = 2
                F.p_02I_PermisoCSueldo(T, P, L, Nothing, Nothing, Nothing)
                Assert.Equal(800.0, L.Item("02I").Total)
            End Sub)
    End Sub

    ''' <summary>
    ''' CRYSTAL: the 2% payroll tax and the IETU base take the listed keys whole, typed with spaces, so concept 2
    ''' is not taken for 02; a worker hired on 1 December takes the first year's row in January for the weekly
    ''' proportional vacations and the vacation provision (6 days a year, 15 days at 365); and the company's savings
    ''' fund pays from the company's balance 54A, less half of 71.
    ''' </summary>
    <Fact>
    Public Sub CrystalMatchesWholeKeysTakesCompletedYearsAndPaysTheCompanysFund()
        Dim F As New CLS_CRYSTAL
        Dim Antes As Object() = {gPARAMS02.Conceptos2pSn, gPARAMS02.ConceptosIETU}
        Try
            gPARAMS02.Conceptos2pSn = "01, 02,"
            gPARAMS02.ConceptosIETU = "01, 02"
            gPARAMS02._2PorcientoSobreNomina = 0.02
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("2%SN B2%N BIETU 02 2", "02 2", "")
            C.Item("02").Total = 1000
            C.Item("2").Total = 500
            F.c_DOS_POR_CIENTO_SN_(New CLS_TRABAJADORc With {.Clave = "1001"}, New CLS_PERIODO, C)
            Assert.Equal(1000.0, C.Item("B2%N").Total)
            Assert.Equal(20.0, C.Item("2%SN").Total, 6)
            Assert.Equal(1000.0, C.Item("BIETU").Total)
        Finally
            gPARAMS02.Conceptos2pSn = Antes(0)
            gPARAMS02.ConceptosIETU = Antes(1)
        End Try

        Dim tabla As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_vacaciones", "porcentaje_prima", "dias_aguinaldo"}
            tabla.Columns.Add(columna)
        Next
        tabla.Rows.Add("A", "1", 6, 25, 15)
        tabla.Rows.Add("A", "2", 8, 25, 15)
        GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS").GetField("dbTIPOSINTEGRACION").SetValue(Nothing, tabla)
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #12/1/2020#}
        Dim P As New CLS_PERIODO With {.Categoria = "SEMANAL", .FechaInicial = #1/1/2021#, .FechaFinal = #1/15/2021#}
        Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM DPEND 20A 21 PVAC", "20A 21", "")
        V.Item("DNOM").Total = 15
        F.p_20A_VacacionesProporcionNom(T, P, V)
        F.c_PVAC_PROVISION_VACACIONES_(T, P, V)
        ' 6 / 365 x 15 days x 365.
        Assert.Equal(90.0, V.Item("20A").Total, 6)
        Assert.Equal(90.0, V.Item("PVAC").Total, 6)

        Dim S As CLS_COLLECTION_CONCEPTOS = Conceptos("43A 54 54A 71", "43A", "71")
        S.Item("54").AcumuladoAnual = 10000
        S.Item("54A").AcumuladoAnual = 8000
        S.Item("71").Total = 2000
        F.p_43A_LiquidacionFondoAhorroEmpresa(T, P, S, Nothing, Nothing, Nothing)
        Assert.Equal(7000.0, S.Item("43A").Total)
    End Sub

    ''' <summary>
    ''' CRYSTAL_CIS: a worker hired on 1 December takes the first year's row the next January for the proportional
    ''' vacations, the payroll aguinaldo and the vacation provision (6 and 15 days a year at 365, 15 days); a company whose
    ''' premium is captured exempts nothing when none is paid; and fixed overtime exempts nothing, not less than nothing,
    ''' once 10, 17 and 18 have used the five wages of 100.
    ''' </summary>
    <Fact>
    Public Sub CrystalCisTakesCompletedYearsAndExemptsNoMoreThanItPays()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim tabla As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_vacaciones", "porcentaje_prima", "dias_aguinaldo"}
            tabla.Columns.Add(columna)
        Next
        tabla.Rows.Add("A", "1", 6, 25, 15)
        tabla.Rows.Add("A", "2", 8, 25, 20)
        GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS").GetField("dbTIPOSINTEGRACION").SetValue(Nothing, tabla)
        Dim F As New CLS_CRYSTAL_CIS
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .ClaveCompania = "001", .SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #12/1/2020#}
        Dim P As New CLS_PERIODO With {.Categoria = "SEMANAL", .FechaInicial = #1/1/2021#, .FechaFinal = #1/15/2021#}
        Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM DPEND 20A 21 30 EX30 PVAC", "20A 21 30", "")
        V.Item("DNOM").Total = 15
        F.p_20A_VacacionesProporcionNom(T, P, V)
        F.p_30_AGUINALDONOM_(T, P, V, Nothing)
        F.c_PVAC_PROVISION_VACACIONES_(T, P, V)
        Assert.Equal(90.0, V.Item("20A").Total, 6)
        Assert.Equal(225.0, V.Item("30").Total, 6)
        Assert.Equal(90.0, V.Item("PVAC").Total, 6)

        Dim antes As String = gPARAMS02.TipoPrimaVacacional
        gPARAMS02.TipoPrimaVacacional = "C"
        Try
            Dim R As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
            F.p_21_PRIMA_VACACIONAL_(T, P, R, Nothing)
            Assert.Equal(0.0, R.Item("21").Exento)
            Assert.Equal(0.0, R.Item("21").Gravado)
            Assert.Equal(0.0, R.Item("EX21").Total)
        Finally
            gPARAMS02.TipoPrimaVacacional = antes
        End Try

        ' 3 at 350 / 7 x 2 = 300, half of it exempt under the cap, but 10, 17 and 18 already exempt 600.
        Dim H As CLS_COLLECTION_CONCEPTOS = Conceptos("10 17 18 10C EX10 EXEN", "10 17 18 10C", "")
        H.Item("10").Exento = 600
        H.Item("10C").Capturado = True
        H.Item("10C").Cap1 = 3
        F.p_10C_HORAS_EXTRAS_FIJAS_(New CLS_TRABAJADORc With {.SueldoDiario = 350}, P, H, Nothing)
        Assert.Equal(300.0, H.Item("10C").Total, 6)
        Assert.Equal(0.0, H.Item("10C").Exento)
        Assert.Equal(300.0, H.Item("10C").Gravado, 6)
        Assert.Equal(0.0, H.Item("EX10").Total)
    End Sub

    ''' <summary>
    ''' CRYSTAL_CIS and CRYSTAL_DRANORO: a trust worker's fixed housing credit of 3000 a month is charged for the
    ''' 31st day of January too (3000 / 30 x 16); a worker not calculated and paid by card keeps no net on TARJ; and
    ''' DRANORO's 2% payroll tax and IETU base take the listed keys whole, so concept 1 is not taken for 21.
    ''' </summary>
    <Fact>
    Public Sub CrystalCisAndDranoroChargeTheTrustDayClearTheCardAndMatchWholeKeys()
        Dim antes As Boolean = gPARAMS02.PagoConfianza
        gPARAMS02.PagoConfianza = True
        Try
            For Each F As Object In {New CLS_CRYSTAL_CIS, New CLS_CRYSTAL_DRANORO}
                Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .CategoriaFactor = "C", .TipoCredito = 2, .ValorCredito = 3000, .TipoPago = "TARJETA"}
                Dim P As New CLS_PERIODO With {.FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#, .Categoria = "QUINCENAL", .MesFin = True}
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("56 DNOM DVAC DIASC DPEND SEPD DINCAP DAUS CHEQ TARJ TOTA", "", "56")
                C.Item("DNOM").Total = 15
                F.d_56_CreditoInfonavit(T, P, C, Conceptos("56", "", ""), New CLS_SALDOS_COLLECTION, New CLS_TIEMPoEXTRA_COLLECTION)
                Assert.Equal(1600.0, C.Item("56").Total, 6)
                C.Item("TARJ").Total = 7000
                F.c_NO_CALCULADO_INCAPACITADO(T, P, C)
                Assert.Equal(0.0, C.Item("TARJ").Total)
            Next
        Finally
            gPARAMS02.PagoConfianza = antes
        End Try

        Dim Listas As Object() = {gPARAMS02.Conceptos2pSn, gPARAMS02.ConceptosIETU}
        Try
            gPARAMS02.Conceptos2pSn = "21, 27,"
            gPARAMS02.ConceptosIETU = "21, 27"
            gPARAMS02._2PorcientoSobreNomina = 0.02
            Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("1 21 27 2%SN B2%N BIETU", "1 21 27", "")
            D.Item("1").Total = 100
            D.Item("21").Total = 1000
            D.Item("27").Total = 800
            Call New CLS_CRYSTAL_DRANORO().c_DOS_POR_CIENTO_SN_(New CLS_TRABAJADORc, New CLS_PERIODO, D)
            Assert.Equal(1800.0, D.Item("B2%N").Total)
            Assert.Equal(36.0, D.Item("2%SN").Total, 6)
            Assert.Equal(1800.0, D.Item("BIETU").Total)
        Finally
            gPARAMS02.Conceptos2pSn = Listas(0)
            gPARAMS02.ConceptosIETU = Listas(1)
        End Try
    End Sub

    ''' <summary>
    ''' CRYSTAL_CIS's settlement (CLS_CRYSTAL_CIS_fin): the aguinaldo of a leave on 31 January 2024 runs from 1 January
    ''' of the leave year (15 / 365 x 31 at 365), the savings box pays the balance of its deduction 64, and the fund refund
    ''' is paid when the worker has no company balance 54A.
    ''' </summary>
    <Fact>
    Public Sub CrystalCisSettlementPaysTheLeaveYearsAguinaldoTheSavingsBoxAndTheFund()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_CIS_fin
        Dim T As New CLS_TRABAJADORc With {.Clave = "7778", .SueldoDiario = 365, .PrestacionAguinaldo = 15}
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 49Y 54B 42", "30 49Y 54B", "")
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, A, Conceptos("EX30", "", ""),
                                   New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = #1/1/2015#, .FechaBaja = #1/31/2024#})
        Assert.Equal(465.0, A.Item("30").Total, 6)

        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "54", .Saldo = 2000})
        F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, A, Nothing, S)
        F.d_54B_DevFondoAhorroTrabajador(T, New CLS_PERIODO, A, Conceptos("54B", "", ""), S)
        Assert.Equal(1500.0, A.Item("49Y").Total)
        Assert.Equal(2000.0, A.Item("54B").Total)
    End Sub

    ''' <summary>
    ''' CRYSTAL_COL: a week given in two rows (4 and 5 hours, 2 holidays) is paid once, 9 double hours (900,
    ''' 450 exempt); its holidays (1600) are exempt only for the 50 left of the week's 5 minimum wages of 100; and a
    ''' week whose first row is truncated is not paid.
    ''' </summary>
    <Fact>
    Public Sub CrystalColOvertimePaysAWeekInTwoRowsOnceSkipsATruncatedWeekAndCapsTheHolidaysExemption()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 10C EXEN PGR1", "10 11 17 18 10C", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 4})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 5, .FestivoActual = 2})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
        Call New CLS_CRYSTAL_COL().p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400}, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)
        Assert.Equal(9.0, C.Item("10").Cap1)
        Assert.Equal(900.0, C.Item("10").Total)
        Assert.Equal(450.0, C.Item("10").Exento)
        Assert.Equal(1600.0, C.Item("17").Total)
        Assert.Equal(50.0, C.Item("17").Exento)
        Assert.Equal(1550.0, C.Item("17").Gravado)
    End Sub

    ''' <summary>
    ''' CRYSTAL_COL: paid leave is paid, 3 counted days or 2 captured at 400 (the days in force leave them out);
    ''' and the 2% payroll tax and the IETU base take the listed keys whole, typed with spaces, so concept 2 is not
    ''' taken for 02.
    ''' </summary>
    <Fact>
    Public Sub CrystalColPaysPaidLeaveAndMatchesWholeKeysInThePayrollTaxes()
        Dim F As New CLS_CRYSTAL_COL
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400}
        Dim L As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC", "02I", "")
        L.Item("DIASC").Total = 3
        F.p_02I_PermisoCSueldo(T, New CLS_PERIODO, L, Nothing, Nothing, Nothing)
        Assert.Equal(1200.0, L.Item("02I").Total)
        L.Item("02I").Capturado = True
        L.Item("02I").Cap1 = 2
        F.p_02I_PermisoCSueldo(T, New CLS_PERIODO, L, Nothing, Nothing, Nothing)
        Assert.Equal(800.0, L.Item("02I").Total)

        Dim Antes As Object() = {gPARAMS02.Conceptos2pSn, gPARAMS02.ConceptosIETU}
        Try
            gPARAMS02.Conceptos2pSn = "01, 02,"
            gPARAMS02.ConceptosIETU = "01, 02"
            gPARAMS02._2PorcientoSobreNomina = 0.02
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("2%SN B2%N BIETU 02 2", "02 2", "")
            C.Item("02").Total = 1000
            C.Item("2").Total = 500
            F.c_DOS_POR_CIENTO_SN_(T, New CLS_PERIODO, C)
            Assert.Equal(1000.0, C.Item("B2%N").Total)
            Assert.Equal(20.0, C.Item("2%SN").Total, 6)
            Assert.Equal(1000.0, C.Item("BIETU").Total)
        Finally
            gPARAMS02.Conceptos2pSn = Antes(0)
            gPARAMS02.ConceptosIETU = Antes(1)
        End Try
    End Sub

    ''' <summary>
    ''' CRYSTAL_COL's settlement: run in a later year than the leave, it pays the aguinaldo of the leave year, from
    ''' the hire date (20 October) to the leave date (31 December): 73 days of 15 / 365 = 3 days at 400.
    ''' </summary>
    <Fact>
    Public Sub CrystalColSettlementPaysTheLeaveYearsAguinaldo()
        ConTablas(
            Sub()
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30", "30", "")
                Dim Baja As New Date(Date.Today.Year - 1, 12, 31)
                Call New CLS_CRYSTAL_COL_fin().p_30_AguinaldoProporcion(New CLS_TRABAJADORc With {.Clave = "7777", .SueldoDiario = 400, .PrestacionAguinaldo = 15, .ClaveSucursal = "1"},
                                                                       New CLS_PERIODO, C, Conceptos("EX30", "", ""),
                                                                       New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = New Date(Baja.Year, 10, 20), .FechaBaja = Baja})
                Assert.Equal(3.0, C.Item("30").Cap1, 6)
                Assert.Equal(1200.0, C.Item("30").Total, 6)
            End Sub)
    End Sub

    ''' <summary>
    ''' CRYSTAL_CUN2_029: a week given in two rows is paid once (2 double hours at 400 / 8 x 2) and a week with a row
    ''' marked truncated is not paid, whichever of its rows comes last.
    ''' </summary>
    <Fact>
    Public Sub CrystalCun2029OvertimePaysAWeekInTwoRowsOnceAndSkipsTheTruncatedWeek()
        ConTablas(
            Sub()
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 10C EXEN PGR1", "10 11 17 18 10C", "")
                Dim H As New CLS_TIEMPoEXTRA_COLLECTION
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 1})
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 1})
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
                Call New CLS_CRYSTAL_CUN2_029().p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .ClaveSucursal = "1"},
                                                                 New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)
                Assert.Equal(2.0, C.Item("10").Cap1)
                Assert.Equal(200.0, C.Item("10").Total)
            End Sub)
    End Sub

    ''' <summary>
    ''' CRYSTAL_CUN2_029: paid leave is paid, counted or captured; the 2% payroll tax, the IETU base and the social
    ''' welfare list take the listed keys whole, typed with spaces (2 is not 02, 9 is not 19), and the welfare's exempt
    ''' part stops at 15 days of the minimum wage of 10; a worker hired on 1 December takes the first year's row in
    ''' January for the weekly aguinaldo and vacations and the vacation provision (15 and 6 days a year, 15 days at 365);
    ''' and the company's savings fund pays from the company's balance 54A, less half of 71.
    ''' </summary>
    <Fact>
    Public Sub CrystalCun2029PaysLeaveMatchesWholeKeysCapsWelfareAndTakesCompletedYears()
        Dim F As New CLS_CRYSTAL_CUN2_029
        Dim L As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC", "02I", "")
        L.Item("DIASC").Total = 3
        F.p_02I_PermisoCSueldo(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO, L, Nothing, Nothing, Nothing)
        Assert.Equal(1200.0, L.Item("02I").Total)
        L.Item("02I").Capturado = True
        L.Item("02I").Cap1 = 2
        F.p_02I_PermisoCSueldo(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO, L, Nothing, Nothing, Nothing)
        Assert.Equal(800.0, L.Item("02I").Total)

        Dim Antes As Object() = {gPARAMS02.Conceptos2pSn, gPARAMS02.ConceptosIETU, gPARAMS02.ConceptosPrevisionSocial}
        Try
            gPARAMS02.Conceptos2pSn = "01, 02,"
            gPARAMS02.ConceptosIETU = "01, 02"
            gPARAMS02.ConceptosPrevisionSocial = "01, 19,"
            gPARAMS02._2PorcientoSobreNomina = 0.02
            gPARAMS02.SalarioMinimoDf = 10
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("2%SN B2%N BIETU 02 2 DNOM DPEND 49 EX49 19 9", "02 2 19 9", "")
            C.Item("02").Total = 1000
            C.Item("2").Total = 500
            C.Item("19").Total = 300
            C.Item("9").Total = 200
            C.Item("DNOM").Total = 15
            F.c_DOS_POR_CIENTO_SN_(New CLS_TRABAJADORc With {.Clave = "1001"}, New CLS_PERIODO, C)
            Assert.Equal(1000.0, C.Item("B2%N").Total)
            Assert.Equal(20.0, C.Item("2%SN").Total, 6)
            Assert.Equal(1000.0, C.Item("BIETU").Total)
            F.c_49_PREVISION_SOCIAL_(New CLS_TRABAJADORc With {.Clave = "1001"}, New CLS_PERIODO, C)
            Assert.Equal(300.0, C.Item("49").Total)
            Assert.Equal(150.0, C.Item("EX49").Total)
        Finally
            gPARAMS02.Conceptos2pSn = Antes(0)
            gPARAMS02.ConceptosIETU = Antes(1)
            gPARAMS02.ConceptosPrevisionSocial = Antes(2)
        End Try

        Dim Campo = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS").GetField("dbTIPOSINTEGRACION")
        Dim Tabla As Object = Campo.GetValue(Nothing)
        Dim Tipos As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_vacaciones", "porcentaje_prima", "dias_aguinaldo"}
            Tipos.Columns.Add(columna)
        Next
        Tipos.Rows.Add("A", "1", 6, 25, 15)
        Tipos.Rows.Add("A", "2", 8, 25, 30)
        Try
            Campo.SetValue(Nothing, Tipos)
            Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #12/1/2020#}
            Dim P As New CLS_PERIODO With {.Categoria = "SEMANAL", .FechaInicial = #1/1/2021#, .FechaFinal = #1/15/2021#}
            Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM DPEND 20A 21 30 EX30 PVAC", "20A 21 30", "")
            V.Item("DNOM").Total = 15
            F.p_30_AGUINALDONOM_(T, P, V, Nothing)
            F.p_20A_VacacionesProporcionNom(T, P, V)
            F.c_PVAC_PROVISION_VACACIONES_(T, P, V)
            ' 15 / 365 and 6 / 365 x 15 days x 365.
            Assert.Equal(225.0, V.Item("30").Total, 6)
            Assert.Equal(90.0, V.Item("20A").Total, 6)
            Assert.Equal(90.0, V.Item("PVAC").Total, 6)
        Finally
            Campo.SetValue(Nothing, Tabla)
        End Try

        Dim S As CLS_COLLECTION_CONCEPTOS = Conceptos("43A 54 54A 71", "43A", "71")
        S.Item("54").AcumuladoAnual = 10000
        S.Item("54A").AcumuladoAnual = 8000
        S.Item("71").Total = 2000
        F.p_43A_LiquidacionFondoAhorroEmpresa(Nothing, Nothing, S, Nothing, Nothing, Nothing)
        Assert.Equal(7000.0, S.Item("43A").Total)
    End Sub

    ''' <summary>
    ''' CRYSTAL_CUN2_029's settlement: a settlement run in a later year pays the aguinaldo of the leave year's 31
    ''' days; an aguinaldo equal to what the year's exempt cap (30 minimum wages of 100) leaves is all exempt; a captured
    ''' vacation balance of seven and a half days is paid as such; and a worker with no company balance 54A gets his own
    ''' balance back with twice this period's contribution.
    ''' </summary>
    <Fact>
    Public Sub CrystalCun2029SettlementPaysTheLeaveYearsAguinaldoExemptsItAtTheCapAndReturnsTheFundWithoutACompanyBalance()
        ConTablas(
            Sub()
                gPARAMS02.SalarioMinimoDf = 100
                Dim T As New CLS_TRABAJADORc With {.Clave = "7777", .SueldoDiario = 400, .PrestacionAguinaldo = 15, .ClaveSucursal = "1"}
                Dim Baja As New Date(Date.Today.Year - 1, 1, 31)
                Dim Q As New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "02", .FechaIngreso = New Date(Baja.Year - 5, 1, 1), .FechaBaja = Baja}
                Dim F As New CLS_CRYSTAL_CUN2_029_fin
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 PGR2 20B 42 54B", "30 20B", "54B")
                F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, C, Conceptos("EX30", "", ""), Q)
                ' 15 / 365 x 31 days at 400.
                Assert.Equal(509.59, C.Item("30").Total, 2)

                C.Item("30").Capturado = True
                C.Item("30").Cap1 = 3000
                F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, C, Conceptos("EX30", "", ""), Q)
                Assert.Equal(3000.0, C.Item("30").Exento)
                Assert.Equal(3000.0, C.Item("EX30").Total)
                Assert.Equal(0.0, C.Item("30").Gravado)

                C.Item("20B").Capturado = True
                C.Item("20B").Cap1 = 7.5
                F.p_20B_LiqSaldoVacaciones(T, New CLS_PERIODO, C, Q)
                Assert.Equal(3000.0, C.Item("20B").Total)

                Dim S As New CLS_SALDOS_COLLECTION
                S.Add(New CLS_SALDOS With {.ClaveConcepto = "54", .Saldo = 5000})
                C.Item("42").Total = 200
                ' A failure's message is closed so that it shows as a wrong total.
                Using Mensajes As New Timer With {.Interval = 200, .Enabled = True}
                    AddHandler Mensajes.Tick, Sub() Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList().ForEach(Sub(M) M.Close())
                    F.d_54B_DevFondoAhorroTrabajador(T, New CLS_PERIODO, C, Conceptos("54B", "", ""), S)
                End Using
                Assert.Equal(5400.0, C.Item("54B").Total)
            End Sub)
    End Sub

    ''' <summary>
    ''' CRYSTAL_CUN2: a week given in two rows is paid once and a week with a row marked truncated is not paid,
    ''' whichever of its rows comes last; and 7 captured fixed hours (800, half 400) exempt only the 100 that the week's 5
    ''' minimum wages of 100 leave after 400 already exempt on 10.
    ''' </summary>
    <Fact>
    Public Sub CrystalCun2OvertimePaysAWeekInTwoRowsOnceSkipsATruncatedWeekAndKeepsFixedHoursInTheCap()
        gPARAMS02.SalarioMinimoDf = 100
        ConTablas(
            Sub()
                Dim F As New CLS_CRYSTAL_CUN2
                Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .ClaveSucursal = "1"}
                Dim P As New CLS_PERIODO With {.Categoria = "SEMANAL"}
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 10C EXEN PGR1", "10 11 17 18 10C", "")
                Dim H As New CLS_TIEMPoEXTRA_COLLECTION
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 1})
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 1})
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
                F.p_10_HORAS_EXTRAS_(T, P, C, H)
                Assert.Equal(2.0, C.Item("10").Cap1)
                Assert.Equal(200.0, C.Item("10").Total)

                Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("10 17 18 10C EX10 EXEN", "10 17 18 10C", "")
                D.Item("10").Exento = 400
                D.Item("10C").Capturado = True
                D.Item("10C").Cap1 = 7
                F.p_10C_HORAS_EXTRAS_FIJAS_(T, P, D, Nothing)
                Assert.Equal(800.0, D.Item("10C").Total)
                Assert.Equal(100.0, D.Item("10C").Exento)
                Assert.Equal(700.0, D.Item("10C").Gravado)
            End Sub)
    End Sub

    ''' <summary>
    ''' CRYSTAL_CUN2: union dues of 200 a month. Company 005's branch 005 pays them at month end only, company 004's
    ''' SMA workers at month start and its other workers not then, and company 006's SM workers pay no 2%.
    ''' </summary>
    <Fact>
    Public Sub CrystalCun2ChargesUnionDuesWhereItsRulesSay()
        Dim Antes As Double = gPARAMS02.CuotaSindicalMonto
        Try
            gPARAMS02.CuotaSindicalMonto = 200
            For Each Caso As Object() In {New Object() {"005", "005", "S", False, False, 0.0}, New Object() {"005", "005", "S", False, True, 200.0},
                                          New Object() {"004", "01", "SMA", True, False, 200.0}, New Object() {"004", "01", "SMB", True, False, 0.0},
                                          New Object() {"006", "01", "SM1", False, False, 0.0}}
                Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .CategoriaFactor = "S", .SueldoDiario = 300, .ClaveCompania = Caso(0), .ClaveSucursal = Caso(1), .TipoTrabajador = Caso(2)}
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("58 DNOM DVAC DPEND", "", "58")
                C.Item("DNOM").Total = 15
                Call New CLS_CRYSTAL_CUN2().d_58_CUOTA_SINDICAL_(T, New CLS_PERIODO With {.MesInicio = Caso(3), .MesFin = Caso(4)}, C, Conceptos("58", "", ""))
                Assert.Equal(CDbl(Caso(5)), C.Item("58").Total)
            Next
        Finally
            gPARAMS02.CuotaSindicalMonto = Antes
        End Try
    End Sub

    ''' <summary>
    ''' CRYSTAL_CUN2: the anniversary premium (12 days at 25%) of a 3 March hire is exempt as it is under the cap
    ''' of 15 minimum wages of 100 and only up to it above; a worker hired on 1 December takes the first year's row in
    ''' January for the weekly aguinaldo and its provision (15 days a year), and the aguinaldo exempts only the 100 left of
    ''' the year's 30 minimum wages.
    ''' </summary>
    <Fact>
    Public Sub CrystalCun2PremiumAndAguinaldoExemptNoMoreThanTheCapsLeaveAndTakeTheYearOfService()
        Dim Antes As String = gPARAMS02.Frecuencia_PrimaVac
        Dim Campo = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS").GetField("dbTIPOSINTEGRACION")
        Dim Tipos As Object = Campo.GetValue(Nothing)
        Dim tabla As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_vacaciones", "porcentaje_prima", "dias_aguinaldo"}
            tabla.Columns.Add(columna)
        Next
        tabla.Rows.Add("A", "1", 6, 25, 15)
        tabla.Rows.Add("A", "2", 8, 25, 30)
        Try
            gPARAMS02.Frecuencia_PrimaVac = "PA"
            gPARAMS02.SalarioMinimoDf = 100
            Campo.SetValue(Nothing, tabla)
            ConTablas(
                Sub()
                    Dim F As New CLS_CRYSTAL_CUN2
                    Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .ClaveCompania = "001", .CategoriaFactor = "S", .ClaveSucursal = "1", .f_pvaca = 25, .f_vaca = 12, .FechaIngreso = #3/3/2020#}
                    Dim P As New CLS_PERIODO With {.FechaInicial = #3/1/2024#, .FechaFinal = #3/31/2024#, .Ejercicio = 2024}
                    For Each Caso As Double() In {New Double() {400, 1200, 1200}, New Double() {1000, 3000, 1500}}
                        Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
                        T.SueldoDiario = Caso(0)
                        F.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(T, P, V, Nothing)
                        Assert.Equal(Caso(1), V.Item("21").Total)
                        Assert.Equal(Caso(2), V.Item("21").Exento)
                        Assert.Equal(Caso(1) - Caso(2), V.Item("21").Gravado)
                    Next

                    Dim W As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #12/1/2020#}
                    Dim S As New CLS_PERIODO With {.Categoria = "SEMANAL", .FechaInicial = #1/1/2021#, .FechaFinal = #1/15/2021#}
                    Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("EX30", "", "")
                    A.Item("EX30").AcumuladoAnual = 2900
                    Dim G As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM DPEND 30 EX30 AGUI", "30", "")
                    G.Item("DNOM").Total = 15
                    F.p_30_AGUINALDONOM_(W, S, G, A)
                    F.c_AGUI_PROVISION_AGUINALDO_(W, S, G)
                    ' 15 / 365 x 15 days x 365.
                    Assert.Equal(225.0, G.Item("30").Total, 6)
                    Assert.Equal(100.0, G.Item("30").Exento, 6)
                    Assert.Equal(125.0, G.Item("30").Gravado, 6)
                    Assert.Equal(225.0, G.Item("AGUI").Total, 6)
                End Sub)
        Finally
            gPARAMS02.Frecuencia_PrimaVac = Antes
            Campo.SetValue(Nothing, Tipos)
        End Try
    End Sub

    ''' <summary>
    ''' CRYSTAL_CUN2's settlement: run in a later year than the leave, it pays the aguinaldo of the leave year from
    ''' the hire date (20 October) to the leave date (31 December), 73 days; and the social welfare takes the listed
    ''' keys whole, typed with spaces (41 and 42, not 1), and exempts no more than 15 days of 100.
    ''' </summary>
    <Fact>
    Public Sub CrystalCun2SettlementPaysTheLeaveYearsAguinaldoAndCapsTheSocialWelfare()
        Dim Antes As String = gPARAMS02.ConceptosPrevisionSocial
        Try
            gPARAMS02.ConceptosPrevisionSocial = "41, 42,"
            gPARAMS02.SalarioMinimoDf = 100
            ConTablas(
                Sub()
                    Dim T As New CLS_TRABAJADORc With {.Clave = "7777", .SueldoDiario = 400, .PrestacionAguinaldo = 15, .ClaveSucursal = "1"}
                    Dim Baja As New Date(Date.Today.Year - 1, 12, 31)
                    Dim F As New CLS_CRYSTAL_CUN2_fin
                    Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 DNOM DPEND 41 42 1 49 EX49", "30 41 42 1 49", "")
                    F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, C, Conceptos("EX30", "", ""),
                                               New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = New Date(Baja.Year, 10, 20), .FechaBaja = Baja})
                    Assert.Equal(73.0, C.Item("30").Cap3)
                    ' 15 / 365 x 73 days at 400.
                    Assert.Equal(1200.0, C.Item("30").Total, 6)

                    C.Item("DNOM").Total = 15
                    C.Item("41").Total = 2000
                    C.Item("42").Total = 300
                    C.Item("1").Total = 500
                    F.c_49_PREVISION_SOCIAL_(T, New CLS_PERIODO, C)
                    Assert.Equal(2300.0, C.Item("49").Total)
                    Assert.Equal(1500.0, C.Item("EX49").Total)
                End Sub)
        Finally
            gPARAMS02.ConceptosPrevisionSocial = Antes
        End Try
    End Sub

    ''' <summary>
    ''' CRYSTAL_CUN_034: two rows of the same week are paid once, as one week, and a week marked truncated is not paid.
    ''' </summary>
    <Fact>
    Public Sub CrystalCun034OvertimePaysAWeekInTwoRowsOnceAndSkipsTheTruncatedWeek()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 10C 11 17 EX17 18 EX18 PGR1 EXEN", "10 10C 11 17 18", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})

        Call New CLS_CRYSTAL_CUN_034().p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)

        ' Week 2 alone, once for its two rows: 6 hours at 400 / 8 x 2 = 600, half of it exempt (under 5 x 100).
        Assert.Equal(6.0, C.Item("10").Cap1)
        Assert.Equal(600.0, C.Item("10").Total)
        Assert.Equal(300.0, C.Item("EX10").Total)
        Assert.Equal(300.0, C.Item("10").Gravado)
    End Sub

    ''' <summary>
    ''' CRYSTAL_CUN_034: company 005's branch 005 takes its category S union dues only in the period that closes
    ''' the month; the 2%, IETU and social welfare lists take their keys whole, so concept 2 is not taken for 02 nor 1
    ''' for 21; the welfare exemption stops at the days' minimum wages (2 x 100); and captured paid leave is paid.
    ''' </summary>
    <Fact>
    Public Sub CrystalCun034ChargesBranch005AtMonthEndMatchesWholeKeysCapsWelfareAndPaysCapturedLeave()
        Dim F As New CLS_CRYSTAL_CUN_034
        Dim Antes As Object() = {gPARAMS02.Conceptos2pSn, gPARAMS02.ConceptosIETU, gPARAMS02.ConceptosPrevisionSocial}
        Try
            gPARAMS02.CuotaSindicalMonto = 100
            For Each Caso As Object() In New Object() {New Object() {"005", False, 0.0}, New Object() {"005", True, 100.0}, New Object() {"001", False, 100.0}}
                Dim U As CLS_COLLECTION_CONCEPTOS = Conceptos("58 DNOM DVAC DPEND", "", "58")
                Dim T As New CLS_TRABAJADORc With {.ClaveCompania = "005", .ClaveSucursal = Caso(0), .CategoriaFactor = "S", .TipoTrabajador = ""}
                F.d_58_CUOTA_SINDICAL_(T, New CLS_PERIODO With {.MesFin = Caso(1)}, U, Conceptos("58", "", "58"))
                Assert.Equal(CDbl(Caso(2)), U.Item("58").Total)
            Next

            gPARAMS02.Conceptos2pSn = "01, 02,"
            gPARAMS02.ConceptosIETU = "01, 02"
            gPARAMS02._2PorcientoSobreNomina = 0.02
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("2%SN B2%N BIETU 02 2", "02 2", "")
            C.Item("02").Total = 1000
            C.Item("2").Total = 500
            F.c_DOS_POR_CIENTO_SN_(New CLS_TRABAJADORc With {.Clave = "1001"}, New CLS_PERIODO, C)
            Assert.Equal(1000.0, C.Item("B2%N").Total)
            Assert.Equal(20.0, C.Item("2%SN").Total, 6)
            Assert.Equal(1000.0, C.Item("BIETU").Total)

            gPARAMS02.SalarioMinimoDf = 100
            gPARAMS02.ConceptosPrevisionSocial = "21,"
            Dim W As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM DPEND 49 EX49 1 21", "1 21", "")
            W.Item("DNOM").Total = 2
            W.Item("1").Total = 100
            W.Item("21").Total = 300
            F.c_49_PREVISION_SOCIAL_(New CLS_TRABAJADORc, New CLS_PERIODO, W)
            Assert.Equal(300.0, W.Item("49").Total)
            Assert.Equal(200.0, W.Item("EX49").Total)
        Finally
            gPARAMS02.CuotaSindicalMonto = 0
            gPARAMS02.Conceptos2pSn = Antes(0)
            gPARAMS02.ConceptosIETU = Antes(1)
            gPARAMS02.ConceptosPrevisionSocial = Antes(2)
        End Try

        Dim L As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC", "02I", "")
        L.Item("02I").Capturado = True
        L.Item("02I").Cap1 = 2
        F.p_02I_PermisoCSueldo(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO, L, Nothing, Nothing, Nothing)
        Assert.Equal(800.0, L.Item("02I").Total)
    End Sub

    ''' <summary>
    ''' CRYSTAL_CUN_034 and CRYSTAL_DRANORO: a worker hired on 1 December takes the first year's row in January
    ''' (6 vacation days and 15 of aguinaldo a year, against 8 and 20 in the second) for the weekly proportional
    ''' vacations and the aguinaldo and vacation provisions, 15 days at 365.
    ''' </summary>
    <Fact>
    Public Sub CrystalCun034AndDranoroTakeTheCompletedYearsOfService()
        Dim tabla As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_vacaciones", "porcentaje_prima", "dias_aguinaldo"}
            tabla.Columns.Add(columna)
        Next
        tabla.Rows.Add("A", "1", 6, 25, 15)
        tabla.Rows.Add("A", "2", 8, 25, 20)
        GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS").GetField("dbTIPOSINTEGRACION").SetValue(Nothing, tabla)
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #12/1/2020#}
        Dim P As New CLS_PERIODO With {.Categoria = "SEMANAL", .FechaInicial = #1/1/2021#, .FechaFinal = #1/15/2021#}
        Dim F As New CLS_CRYSTAL_CUN_034
        Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM DPEND 20A 21 PROAG AGUI PVAC", "20A 21", "")
        V.Item("DNOM").Total = 15
        F.p_20A_VacacionesProporcionNom(T, P, V)
        F.c_PROAG_PROVISION_AGUINALDO_(T, P, V)
        F.c_AGUI_PROVISION_AGUINALDO_(T, P, V)
        F.c_PVAC_PROVISION_VACACIONES_(T, P, V)
        Assert.Equal(90.0, V.Item("20A").Total, 6)
        Assert.Equal(225.0, V.Item("PROAG").Total, 6)
        Assert.Equal(225.0, V.Item("AGUI").Total, 6)
        Assert.Equal(90.0, V.Item("PVAC").Total, 6)

        Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM DPEND 20A 21", "20A 21", "")
        D.Item("DNOM").Total = 15
        Call New CLS_CRYSTAL_DRANORO().p_20A_VacacionesProporcionNom(T, P, D)
        Assert.Equal(90.0, D.Item("20A").Total, 6)
    End Sub

    ''' <summary>
    ''' CRYSTAL_DRANORO: without the year's accumulations, an anniversary premium under its cap (15 minimum wages of
    ''' 100) is exempt as it is and one above it only up to the cap, and no premium exempts nothing; company 009's premium
    ''' is its daily share by the days from 16 January 2014 to the anniversary in the period's own year; and company 006's
    ''' month-end vouchers prorate the days and the DIASO days with the month's days.
    ''' </summary>
    <Fact>
    Public Sub CrystalDranoroExemptsNoMoreThanThePremiumTakesThePeriodsYearAndProratesTheVouchersDays()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        gPARAMS02.Frecuencia_PrimaVac = "PA"
        Dim F As New CLS_CRYSTAL_DRANORO
        Dim P As New CLS_PERIODO With {.FechaInicial = #3/1/2024#, .FechaFinal = #3/15/2024#, .Ejercicio = 2024, .IsBisiesto = True}
        For Each Caso As Double() In {New Double() {400, 1200, 1200}, New Double() {1000, 3000, 1500}}
            Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
            Dim T As New CLS_TRABAJADORc With {.ClaveCompania = "001", .CategoriaFactor = "S", .FechaIngreso = #3/3/2020#, .SueldoDiario = Caso(0), .f_vaca = 12, .f_pvaca = 25}
            F.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(T, P, V, Nothing)
            Assert.Equal(Caso(1), V.Item("21").Total)
            Assert.Equal(Caso(2), V.Item("21").Exento)
            Assert.Equal(Caso(1) - Caso(2), V.Item("21").Gravado)
        Next

        Dim Z As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 PGR1 EXEN", "20 20A 21", "")
        F.p_21_PRIMA_VACACIONAL_PROPORCIONAL_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .f_pvaca = 25}, P, Z, Nothing)
        Assert.Equal(0.0, Z.Item("EX21").Total)
        Assert.Equal(0.0, Z.Item("21").Gravado)

        Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
        F.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(New CLS_TRABAJADORc With {.ClaveCompania = "009", .CategoriaFactor = "S", .FechaIngreso = #3/3/2020#, .SueldoDiario = 400, .f_vaca = 12, .f_pvaca = 25}, P, D, Nothing)
        ' 1200 / 365 a day, 3.29 as Cap3 keeps it, by the 3699 days to 3 March 2024.
        Assert.Equal(12169.71, D.Item("21").Total, 2)

        Dim Q As New CLS_PERIODO With {.FechaInicial = #4/16/2024#, .FechaFinal = #4/30/2024#, .MesFin = True}
        Dim M As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG DVAC SEPD DPEND DAUS DIASO 45 EX49", "", "")
        M.Item("DVIG").AcumuladoMensual = 10
        M.Item("DIASO").AcumuladoMensual = 1
        M.Item("45").AcumuladoMensual = 100
        Dim S As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG DVAC SEPD DPEND DAUS DIASO 45 49 EX49 PSGR", "45 49", "")
        S.Item("DVIG").Total = 10
        S.Item("DIASO").Total = 1
        F.p_45_ValesDespensa(New CLS_TRABAJADORc With {.Clave = "1006", .ClaveCompania = "006", .CategoriaFactor = "S", .TipoFactor = ""}, Q, S, M, Nothing, Nothing)
        ' (250 - 100) / 30 x (22 days + 2 of DIASO).
        Assert.Equal(120.0, S.Item("45").Total, 6)
    End Sub

    ''' <summary>
    ''' CRYSTAL_DRANORO and CRYSTAL_NORVALIX_032: a fund of payroll type 6, zeroed, leaves nothing of its taxed part (580
    ''' over the month's exempt room of 200) in PSGR.
    ''' </summary>
    <Fact>
    Public Sub CrystalDranoroAndNorvalix032TakeAZeroedFundOutOfPsgr()
        Dim Antes As Object() = {gPARAMS02.FondoAhorroCp, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf}
        gPARAMS02.FondoAhorroCp = 0.13
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Try
            Dim A As New CLS_TRABAJADORc With {.Clave = "1001", .ClaveCompania = "002", .ClaveDepartamento = "10", .ClavePuesto = "20", .TipoTrabajador = "A", .SueldoDiario = 400}
            For Each F As Object In {New CLS_CRYSTAL_DRANORO, New CLS_CRYSTAL_NORVALIX_032}
                Dim N As CLS_COLLECTION_CONCEPTOS = Conceptos("42 EX42 PSGR DVAC DNOM SEPD DPEND DIASO DVIG DIASC DAUS", "42", "")
                N.Item("DNOM").Total = 15
                N.Item("DVIG").Total = 15
                Dim M As CLS_COLLECTION_CONCEPTOS = Conceptos("EX42", "", "")
                M.Item("EX42").AcumuladoMensual = 3700
                F.p_42_FondoAhorro(A, New CLS_PERIODO With {.TipoNomina = 6}, N, M, Nothing, Nothing, "N")
                Assert.Equal(0.0, N.Item("42").Total)
                Assert.Equal(0.0, N.Item("PSGR").Total, 6)
            Next
        Finally
            gPARAMS02.FondoAhorroCp = Antes(0)
            gPARAMS02.UMA_Diario = Antes(1)
            gPARAMS02.SalarioMinimoDf = Antes(2)
        End Try
    End Sub

    ''' <summary>
    ''' CRYSTAL_CUN_CV: without the year's accumulations, an anniversary premium under its cap (15 UMA of 100) is
    ''' exempt as it is and one above it only up to the cap, and no premium exempts nothing; company 009's premium runs to
    ''' the anniversary of the period's own year; and a worker hired in December, in a weekly period ending the next
    ''' January, is in his first year, so the provisions, the weekly aguinaldo and the weekly vacations take the first row
    ''' of his factor (15, 12 and 12 x 25% days a year, over 15 days at 365).
    ''' </summary>
    <Fact>
    Public Sub CrystalCunCvExemptsNoMoreThanThePremiumAndTakesThePeriodsYearAndTheYearOfService()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        gPARAMS02.Frecuencia_PrimaVac = "PA"
        Dim F As New CLS_CRYSTAL_CUN_CV
        Dim P As New CLS_PERIODO With {.FechaInicial = #3/1/2024#, .FechaFinal = #3/15/2024#, .Ejercicio = 2024, .IsBisiesto = True}
        For Each Caso As Double() In {New Double() {400, 1200, 1200}, New Double() {1000, 3000, 1500}}
            Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
            Dim T As New CLS_TRABAJADORc With {.ClaveCompania = "001", .CategoriaFactor = "S", .FechaIngreso = #3/3/2020#, .SueldoDiario = Caso(0), .f_vaca = 12, .f_pvaca = 25}
            F.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(T, P, V, Nothing)
            Assert.Equal(Caso(1), V.Item("21").Total)
            Assert.Equal(Caso(2), V.Item("21").Exento)
            Assert.Equal(Caso(1) - Caso(2), V.Item("21").Gravado)
        Next
        Dim Z As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 PGR1 EXEN", "20 20A 21", "")
        F.p_21_PRIMA_VACACIONAL_PROPORCIONAL_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .f_pvaca = 25}, P, Z, Nothing)
        Assert.Equal(0.0, Z.Item("EX21").Total)
        Assert.Equal(0.0, Z.Item("21").Gravado)
        Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
        F.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(New CLS_TRABAJADORc With {.ClaveCompania = "009", .CategoriaFactor = "S", .FechaIngreso = #3/3/2020#, .SueldoDiario = 400, .f_vaca = 12, .f_pvaca = 25}, P, D, Nothing)
        ' 1200 / 365 a day, 3.29 as Cap3 keeps it, by the 3699 days to 3 March 2024.
        Assert.Equal(12169.71, D.Item("21").Total, 2)

        Dim tabla As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            tabla.Columns.Add(columna)
        Next
        tabla.Rows.Add("A", "1", 15, 12, 25)
        tabla.Rows.Add("A", "2", 30, 14, 50)
        Dim campo = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS").GetField("dbTIPOSINTEGRACION")
        Dim antes As Object = campo.GetValue(Nothing)
        Dim A As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #12/1/2023#}
        Dim S As New CLS_PERIODO With {.Categoria = "SEMANAL", .FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#}
        Try
            campo.SetValue(Nothing, tabla)
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG DVAC DPEND DNOM AGUI PVAC PROPV 20A 21 30 EX30", "20A 21 30", "")
            C.Item("DNOM").Total = 15
            F.c_AGUI_PROVISION_AGUINALDO_(A, S, C)
            F.c_PVAC_PROVISION_VACACIONES_(A, S, C)
            F.c_PROPV_PROVISION_PRIMA_VACACIONES_(A, S, C)
            F.p_30_AGUINALDONOM_(A, S, C, Conceptos("EX30", "", ""))
            F.p_20A_VacacionesProporcionNom(A, S, C)
            Assert.Equal(225.0, C.Item("AGUI").Total, 2)
            Assert.Equal(180.0, C.Item("PVAC").Total, 2)
            Assert.Equal(45.0, C.Item("PROPV").Total, 2)
            Assert.Equal(225.0, C.Item("30").Total, 2)
            Assert.Equal(180.0, C.Item("20A").Total, 2)
        Finally
            campo.SetValue(Nothing, antes)
        End Try
    End Sub

    ''' <summary>
    ''' CRYSTAL_CUN_CV: captured vouchers are paid, exempt only for the 500 that the month's cap (30 x 100) leaves
    ''' after 2500, the rest taxed; the month's second week, paid at the rate of the first, is taxed as that week alone;
    ''' the 2%, IETU and social-welfare lists take their keys whole, typed with spaces, and the welfare is exempt only up
    ''' to 5 days of 100; and company 005's branch 005 pays its union dues at the month's end alone.
    ''' </summary>
    <Fact>
    Public Sub CrystalCunCvPaysCapturedVouchersProjectsTheMonthMatchesWholeKeysAndChargesDuesAtTheMonthsEnd()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_CUN_CV
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .ClaveCompania = "005", .ClaveSucursal = "005", .CategoriaFactor = "S", .TipoTrabajador = "S", .SueldoDiario = 400}
        Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("45 49 EX49 PSGR", "45 49", "")
        Dim M As CLS_COLLECTION_CONCEPTOS = Conceptos("EX49", "", "")
        M.Item("EX49").AcumuladoMensual = 2500
        V.Item("45").Capturado = True
        V.Item("45").Cap1 = 1000
        F.p_45_ValesDespensa(T, New CLS_PERIODO With {.Categoria = "QUINCENAL"}, V, M, Nothing, Nothing)
        Assert.Equal(1000.0, V.Item("45").Total)
        Assert.Equal(500.0, V.Item("45").Exento)
        Assert.Equal(500.0, V.Item("PSGR").Total)

        Dim dias As Double = gPARAMS02.DiasProyecta
        Dim Antes As Object() = {gPARAMS02.Conceptos2pSn, gPARAMS02.ConceptosIETU, gPARAMS02.ConceptosPrevisionSocial, gPARAMS02.CuotaSindicalMonto}
        Try
            gPARAMS02.DiasProyecta = 30.4
            Dim Impuesto As New List(Of Double)
            For Each acumulado As Double In {0, 2800}
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG SEPD DPEND DVAC DIASC DAUS DINCAP PGR1 PSGR IMP1 SUBS CRED 51 51A 800 PERC", "", "")
                Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG SEPD DPEND DVAC DIASC DAUS DINCAP PGR1 PSGR IMP1 CRED", "", "")
                C.Item("DVIG").Total = 7
                C.Item("PGR1").Total = 2800
                A.Item("DVIG").AcumuladoMensual = If(acumulado = 0, 0, 7)
                A.Item("PGR1").AcumuladoMensual = acumulado
                F.d_51_ISPT_(T, New CLS_PERIODO, C, A)
                Impuesto.Add(C.Item("IMP1").Total)
            Next
            Assert.NotEqual(0.0, Impuesto(0))
            Assert.Equal(Impuesto(0), Impuesto(1), 6)

            gPARAMS02.Conceptos2pSn = "01, 02,"
            gPARAMS02.ConceptosIETU = "01, 02"
            gPARAMS02.ConceptosPrevisionSocial = "27, 45,"
            gPARAMS02._2PorcientoSobreNomina = 0.02
            Dim N As CLS_COLLECTION_CONCEPTOS = Conceptos("2%SN B2%N BIETU 02 2 45 5 DNOM DPEND 49 EX49", "02 2 45 5", "")
            N.Item("02").Total = 1000
            N.Item("2").Total = 500
            N.Item("45").Total = 800
            N.Item("5").Total = 300
            N.Item("DNOM").Total = 5
            F.c_DOS_POR_CIENTO_SN_(T, New CLS_PERIODO, N)
            F.c_49_PREVISION_SOCIAL_(T, New CLS_PERIODO, N)
            Assert.Equal(1000.0, N.Item("B2%N").Total)
            Assert.Equal(20.0, N.Item("2%SN").Total, 6)
            Assert.Equal(1000.0, N.Item("BIETU").Total)
            Assert.Equal(800.0, N.Item("49").Total)
            Assert.Equal(500.0, N.Item("EX49").Total)

            gPARAMS02.CuotaSindicalMonto = 100
            For Each MesFin As Boolean In {False, True}
                Dim U As CLS_COLLECTION_CONCEPTOS = Conceptos("58 DNOM", "", "58")
                F.d_58_CUOTA_SINDICAL_(T, New CLS_PERIODO With {.MesFin = MesFin}, U, Conceptos("58", "", ""))
                Assert.Equal(If(MesFin, 100.0, 0.0), U.Item("58").Total)
            Next
        Finally
            gPARAMS02.DiasProyecta = dias
            gPARAMS02.Conceptos2pSn = Antes(0)
            gPARAMS02.ConceptosIETU = Antes(1)
            gPARAMS02.ConceptosPrevisionSocial = Antes(2)
            gPARAMS02.CuotaSindicalMonto = Antes(3)
            gPARAMS02._2PorcientoSobreNomina = 0
        End Try
    End Sub

    ''' <summary>
    ''' CRYSTAL_CUN_CV's settlement: a settlement run in a later year than the leave pays the aguinaldo of the leave
    ''' year (15 days at 400), exempt up to 30 x 100; an aguinaldo of just the cap is all exempt; and a worker with a
    ''' savings balance 54 and no company balance 54A gets his own balance back.
    ''' </summary>
    <Fact>
    Public Sub CrystalCunCvSettlementPaysTheLeaveYearsAguinaldoExemptsItAtTheCapAndReturnsTheFundWithNoCompanyBalance()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_CUN_CV_fin
        Dim T As New CLS_TRABAJADORc With {.Clave = "9080", .SueldoDiario = 400, .PrestacionAguinaldo = 15}
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 54B 42", "30 54B", "")
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, A, Conceptos("EX30", "", ""),
                                   New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = #1/1/2020#, .FechaBaja = New Date(Date.Today.Year - 1, 12, 31)})
        Assert.Equal(6000.0, A.Item("30").Total, 6)
        Assert.Equal(3000.0, A.Item("30").Exento)

        Dim B As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30", "30", "")
        B.Item("30").Capturado = True
        B.Item("30").Cap1 = 3000
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, B, Conceptos("EX30", "", ""), New FINIQUITOS.CLS_FINIQUITO)
        Assert.Equal(3000.0, B.Item("30").Exento)
        Assert.Equal(3000.0, B.Item("EX30").Total)
        Assert.Equal(0.0, B.Item("30").Gravado)

        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "54", .Saldo = 2000})
        F.d_54B_DevFondoAhorroTrabajador(T, New CLS_PERIODO, A, Conceptos("54B", "", ""), S)
        Assert.Equal(2000.0, A.Item("54B").Total)
    End Sub

    ''' <summary>
    ''' CRYSTAL_CUN: a week given in two rows is paid once and a week with a row marked truncated is not paid, and
    ''' fixed overtime whose exempt room 10, 17 and 18 already used up is all taxed, never a negative exempt.
    ''' </summary>
    <Fact>
    Public Sub CrystalCunOvertimePaysAWeekInTwoRowsOnceSkipsATruncatedWeekAndExemptsNoFixedHoursPastTheCap()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_CUN
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 10C 11 17 EX17 18 EX18 PGR1 EXEN", "10 10C 11 17 18", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 1})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 1})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
        F.p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)
        ' Week 1 alone, once for its two rows: 2 hours at 400 / 8 x 2, half of it exempt.
        Assert.Equal(2.0, C.Item("10").Cap1)
        Assert.Equal(200.0, C.Item("10").Total)
        Assert.Equal(100.0, C.Item("EX10").Total)

        Dim X As CLS_COLLECTION_CONCEPTOS = Conceptos("10 17 18 10C EX10 EXEN", "10 17 18 10C", "")
        X.Item("10").Exento = 600
        X.Item("10C").Capturado = True
        X.Item("10C").Cap1 = 7
        F.p_10C_HORAS_EXTRAS_FIJAS_(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO, X, Nothing)
        ' 7 units of 400 / 7 x 2, all taxable.
        Assert.Equal(800.0, X.Item("10C").Total, 6)
        Assert.Equal(0.0, X.Item("10C").Exento)
        Assert.Equal(800.0, X.Item("10C").Gravado, 6)
        Assert.Equal(0.0, X.Item("EX10").Total)
    End Sub

    ''' <summary>
    ''' CRYSTAL_CUN: the 2% payroll tax, the IETU base and social welfare take the listed keys whole, typed with
    ''' spaces (2 is not 02, 5 is not 45), and welfare is exempt up to 5 days of 100; a worker hired on 1 December takes
    ''' the first year's row in January for the proportional vacations, the payroll aguinaldo and the provisions (15 and
    ''' 12 days a year, 15 days at 365); and the company's savings fund pays from the company's balance 54A.
    ''' </summary>
    <Fact>
    Public Sub CrystalCunMatchesWholeKeysCapsSocialWelfareTakesCompletedYearsAndPaysTheCompanysFund()
        Dim F As New CLS_CRYSTAL_CUN
        Dim Antes As Object() = {gPARAMS02.Conceptos2pSn, gPARAMS02.ConceptosIETU, gPARAMS02.ConceptosPrevisionSocial}
        Try
            gPARAMS02.Conceptos2pSn = "01, 02,"
            gPARAMS02.ConceptosIETU = "01, 02"
            gPARAMS02.ConceptosPrevisionSocial = "27, 45"
            gPARAMS02._2PorcientoSobreNomina = 0.02
            gPARAMS02.UMA_Diario = 100
            gPARAMS02.SalarioMinimoDf = 100
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("2%SN B2%N BIETU 02 2", "02 2", "")
            C.Item("02").Total = 1000
            C.Item("2").Total = 500
            F.c_DOS_POR_CIENTO_SN_(New CLS_TRABAJADORc With {.Clave = "1001"}, New CLS_PERIODO, C)
            Assert.Equal(1000.0, C.Item("B2%N").Total)
            Assert.Equal(20.0, C.Item("2%SN").Total, 6)
            Assert.Equal(1000.0, C.Item("BIETU").Total)

            Dim W As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM DPEND 45 5 49 EX49", "45 5", "")
            W.Item("DNOM").Total = 5
            W.Item("45").Total = 1000
            W.Item("5").Total = 300
            F.c_49_PREVISION_SOCIAL_(New CLS_TRABAJADORc With {.Clave = "1001"}, New CLS_PERIODO, W)
            Assert.Equal(1000.0, W.Item("49").Total)
            Assert.Equal(500.0, W.Item("EX49").Total)
        Finally
            gPARAMS02.Conceptos2pSn = Antes(0)
            gPARAMS02.ConceptosIETU = Antes(1)
            gPARAMS02.ConceptosPrevisionSocial = Antes(2)
        End Try

        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Previa As Object = Tablas.GetField("dbTIPOSINTEGRACION").GetValue(Nothing)
        Dim Tipos As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            Tipos.Columns.Add(columna)
        Next
        Tipos.Rows.Add("A", "1", 15, 12, 25)
        Tipos.Rows.Add("A", "2", 30, 14, 50)
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #12/1/2023#}
        Dim P As New CLS_PERIODO With {.FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#, .Categoria = "Q"}
        Try
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Tipos)
            Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM SEPD DPEND 20A 21 30 EX30 AGUI PVAC PROPV", "20A 21 30", "")
            V.Item("DNOM").Total = 15
            F.p_20A_VacacionesProporcionNom(T, P, V)
            F.p_30_AGUINALDONOM_(T, P, V, Nothing)
            F.c_AGUI_PROVISION_AGUINALDO_(T, P, V)
            F.c_PVAC_PROVISION_VACACIONES_(T, P, V)
            F.c_PROPV_PROVISION_PRIMA_VACACIONES_(T, P, V)
            Assert.Equal(180.0, V.Item("20A").Total, 2)
            Assert.Equal(225.0, V.Item("30").Total, 2)
            Assert.Equal(225.0, V.Item("AGUI").Total, 2)
            Assert.Equal(180.0, V.Item("PVAC").Total, 2)
            Assert.Equal(45.0, V.Item("PROPV").Total, 2)
        Finally
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Previa)
        End Try

        Dim S As CLS_COLLECTION_CONCEPTOS = Conceptos("43A 54 54A 71", "43A", "71")
        S.Item("54").AcumuladoAnual = 10000
        S.Item("54A").AcumuladoAnual = 8000
        S.Item("71").Total = 2000
        F.p_43A_LiquidacionFondoAhorroEmpresa(T, P, S, Nothing, Nothing, Nothing)
        Assert.Equal(7000.0, S.Item("43A").Total)
    End Sub

    ''' <summary>
    ''' CRYSTAL_CUN: the anniversary premium of a 3 March hire is exempt as it is under the cap of 15 days of 100 and
    ''' only up to it above; a proportional premium of nothing exempts nothing; paid leave captured as 2 days is paid; and
    ''' at month end the union life insurance and other union charges stop at their monthly 69 and 5.
    ''' </summary>
    <Fact>
    Public Sub CrystalCunPremiumExemptsNoMoreThanItPaysPaidLeaveIsPaidAndUnionChargesStopAtTheMonth()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        gPARAMS02.Frecuencia_PrimaVac = "PA"
        Dim F As New CLS_CRYSTAL_CUN
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .ClaveCompania = "001", .CategoriaFactor = "S", .SueldoDiario = 400, .f_pvaca = 25, .f_vaca = 12, .FechaIngreso = #3/3/2020#}
        Dim P As New CLS_PERIODO With {.FechaInicial = #3/1/2024#, .FechaFinal = #3/15/2024#, .Ejercicio = 2024, .MesFin = True}
        For Each Caso As Double() In {New Double() {400, 1200, 1200}, New Double() {1000, 3000, 1500}}
            Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
            T.SueldoDiario = Caso(0)
            F.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(T, P, V, Nothing)
            Assert.Equal(Caso(1), V.Item("21").Total)
            Assert.Equal(Caso(2), V.Item("21").Exento)
            Assert.Equal(Caso(1) - Caso(2), V.Item("21").Gravado)
        Next
        Dim Z As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 PGR1 EXEN", "20 20A 21", "")
        F.p_21_PRIMA_VACACIONAL_PROPORCIONAL_(T, P, Z, Nothing)
        Assert.Equal(0.0, Z.Item("21").Exento)
        Assert.Equal(0.0, Z.Item("21").Gravado)
        Assert.Equal(0.0, Z.Item("EX21").Total)

        T.SueldoDiario = 400
        Dim L As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC", "02I", "")
        L.Item("02I").Capturado = True
        L.Item("02I").Cap1 = 2
        F.p_02I_PermisoCSueldo(T, P, L, Nothing, Nothing, Nothing)
        Assert.Equal(800.0, L.Item("02I").Total)

        T.ClaveCompania = "009"
        Dim U As CLS_COLLECTION_CONCEPTOS = Conceptos("58A 58B", "", "58A 58B")
        Dim M As CLS_COLLECTION_CONCEPTOS = Conceptos("58A 58B", "", "")
        M.Item("58A").AcumuladoMensual = 69
        M.Item("58B").AcumuladoMensual = 5
        F.d_58A_SEGURO_VIDA_CROC_(T, P, U, M)
        F.d_58B_OTROS_DESCUENTOS_SINDICAL_(T, P, U, M)
        Assert.Equal(0.0, U.Item("58A").Total)
        Assert.Equal(0.0, U.Item("58B").Total)
    End Sub

    ''' <summary>
    ''' CRYSTAL_CUN's settlement (CLS_CRYSTAL_CUN_fin): the aguinaldo runs from 1 January of the leave year, a bonus
    ''' equal to the exempt left is wholly exempt, and the savings box pays the balance of its deduction 64.
    ''' </summary>
    <Fact>
    Public Sub CrystalCunSettlementPaysTheLeaveYearsAguinaldoExemptsItAtTheCapAndPaysTheSavingsBox()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_CUN_fin
        Dim T As New CLS_TRABAJADORc With {.Clave = "7778", .SueldoDiario = 365, .PrestacionAguinaldo = 15}
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 49Y", "30 49Y", "")
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, A, Conceptos("EX30", "", ""),
                                   New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = #1/1/2015#, .FechaBaja = #1/31/2024#})
        ' The 31 days of 2024: 15 / 365 x 31 at 365.
        Assert.Equal(465.0, A.Item("30").Total, 6)
        Dim B As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30", "30", "")
        B.Item("30").Capturado = True
        B.Item("30").Cap1 = 3000
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, B, Conceptos("EX30", "", ""), New FINIQUITOS.CLS_FINIQUITO)
        Assert.Equal(3000.0, B.Item("30").Exento)
        Assert.Equal(0.0, B.Item("30").Gravado)

        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
        F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, A, Nothing, S)
        Assert.Equal(1500.0, A.Item("49Y").Total)
    End Sub

    ''' <summary>
    ''' CRYSTAL_CIS_506 and CRYSTAL_DRANORO: overtime pays a week given in two rows once (6 hours at 400 / 8 x 2, half
    ''' of it exempt) and skips a week marked truncated; a week's holiday of 2 days at 400 (half of 1600 exempt) exempts no
    ''' more than the week's cap of 5 wages of 100.
    ''' </summary>
    <Fact>
    Public Sub CrystalCis506AndDranoroOvertimePayAWeekInTwoRowsOnceSkipATruncatedWeekAndCapTheHoliday()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        For Each F As Object In New Object() {New CLS_CRYSTAL_CIS_506, New CLS_CRYSTAL_DRANORO}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 10C 11 17 EX17 18 EX18 PGR1 EXEN", "10 10C 11 17 18", "")
            Dim H As New CLS_TIEMPoEXTRA_COLLECTION
            H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
            H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
            H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
            H.Add(New CLS_TIEMPoEXTRA With {.Semana = 3, .FestivoActual = 2})

            F.p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)

            Assert.Equal(6.0, C.Item("10").Cap1)
            Assert.Equal(600.0, C.Item("10").Total)
            Assert.Equal(300.0, C.Item("EX10").Total)
            Assert.Equal(1600.0, C.Item("17").Total)
            Assert.Equal(500.0, C.Item("EX17").Total)
            Assert.Equal(1100.0, C.Item("17").Gravado)
        Next
    End Sub

    ''' <summary>
    ''' CRYSTAL_CIS_506: paid leave pays its days, captured (1) or counted (2), at 400; a captured IMSS amount adds
    ''' nothing to the payroll days; a category C worker's fixed Infonavit credit of 1500 a month takes the 31st day in
    ''' the fortnight that closes a 31-day month (16 days at 1500 / 30); a month end charges no union insurance past the
    ''' month's 69 and 5; and the company's savings fund pays from its balance 54A.
    ''' </summary>
    <Fact>
    Public Sub CrystalCis506PaysLeaveTheMonthsLastCreditDayAndNoUnionChargesPastTheMonth()
        Dim F As New CLS_CRYSTAL_CIS_506
        Dim T As New CLS_TRABAJADORc With {.SueldoDiario = 400, .ClaveCompania = "009", .CategoriaFactor = "S"}
        For Each Capturado As Boolean In {True, False}
            Dim L As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC", "02I", "")
            L.Item("02I").Capturado = Capturado
            L.Item("02I").Cap1 = 1
            L.Item("DIASC").Total = 2
            F.p_02I_PermisoCSueldo(T, New CLS_PERIODO, L, Nothing, Nothing, Nothing)
            Assert.Equal(If(Capturado, 400.0, 800.0), L.Item("02I").Total)
        Next

        Dim I As CLS_COLLECTION_CONCEPTOS = Conceptos("52 DAUS DINCAP DIASM DIAST DVIG DPEND DNOM", "", "52")
        I.Item("52").Capturado = True
        I.Item("52").Cap1 = 250
        I.Item("DNOM").Total = 15
        F.d_52_Imss(T, New CLS_PERIODO, I, Conceptos("DAUS DINCAP DIASM DIAST", "", ""), Nothing, Nothing, "N")
        Assert.Equal(250.0, I.Item("52").Total)
        Assert.Equal(15.0, I.Item("DNOM").Total)

        Dim confianza As Boolean = gPARAMS02.PagoConfianza
        Try
            gPARAMS02.PagoConfianza = True
            Dim N As CLS_COLLECTION_CONCEPTOS = Conceptos("56 DNOM DVAC DIASC DPEND SEPD", "", "56")
            N.Item("DNOM").Total = 15
            F.d_56_CreditoInfonavit(New CLS_TRABAJADORc With {.CategoriaFactor = "C", .TipoCredito = 2, .ValorCredito = 1500},
                                    New CLS_PERIODO With {.Categoria = "QUINCENAL", .FechaInicial = #1/16/2024#, .MesFin = True}, N, Nothing, Nothing, Nothing)
            Assert.Equal(800.0, N.Item("56").Total, 6)
        Finally
            gPARAMS02.PagoConfianza = confianza
        End Try

        Dim U As CLS_COLLECTION_CONCEPTOS = Conceptos("58A 58B", "", "58A 58B")
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("58A 58B", "", "58A 58B")
        A.Item("58A").AcumuladoMensual = 69
        A.Item("58B").AcumuladoMensual = 5
        F.d_58A_SEGURO_VIDA_CROC_(T, New CLS_PERIODO With {.MesFin = True}, U, A)
        F.d_58B_OTROS_DESCUENTOS_SINDICAL_(T, New CLS_PERIODO With {.MesFin = True}, U, A)
        Assert.Equal(0.0, U.Item("58A").Total)
        Assert.Equal(0.0, U.Item("58B").Total)

        Dim S As CLS_COLLECTION_CONCEPTOS = Conceptos("43A 54 54A 71", "43A", "71")
        S.Item("54").AcumuladoAnual = 10000
        S.Item("54A").AcumuladoAnual = 8000
        S.Item("71").Total = 2000
        F.p_43A_LiquidacionFondoAhorroEmpresa(T, New CLS_PERIODO, S, Nothing, Nothing, Nothing)
        Assert.Equal(7000.0, S.Item("43A").Total)
    End Sub

    ''' <summary>
    ''' CRYSTAL_CIS_506: a worker hired on 20 December takes his first year's row in a period ending on 15 January,
    ''' in the provisions (aguinaldo 15 days, vacations 6 and their 25% premium, 15 days at 365) and in the weekly
    ''' aguinaldo; and the executive pay's excluded departments are taken whole, so department 1 is paid beside "10, 11".
    ''' </summary>
    <Fact>
    Public Sub CrystalCis506ProvisionsAndTheWeeklyAguinaldoTakeTheYearOfServiceAndExecutivePayTakesWholeKeys()
        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Factores As Object = Tablas.GetField("dbTIPOSINTEGRACION").GetValue(Nothing)
        Dim Extras As Object = Tablas.GetField("gdtDATOsEXTRAS").GetValue(Nothing)
        Dim Antes As String() = {gPARAMS02.NoPagaFondoDepto, gPARAMS02.NoPagaFondoPuesto}
        Dim F As New CLS_CRYSTAL_CIS_506
        Try
            Dim tabla As New DataTable
            tabla.Columns.Add("CLAVE_FACTOR")
            For Each columna As String In {"antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
                tabla.Columns.Add(columna, GetType(Integer))
            Next
            tabla.Rows.Add("A", 1, 15, 6, 25)
            tabla.Rows.Add("A", 2, 18, 8, 25)
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, tabla)
            Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .ClaveCompania = "001", .SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #12/20/2023#,
                                               .ClaveDepartamento = "1", .ClavePuesto = "1"}
            Dim P As New CLS_PERIODO With {.FechaInicial = #1/1/2024#, .FechaFinal = #1/15/2024#, .Categoria = "QUINCENAL"}
            Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM DPEND AGUI PVAC PROPV 30 EX30", "30", "")
            D.Item("DNOM").Total = 15
            F.c_AGUI_PROVISION_AGUINALDO_(T, P, D)
            F.c_PVAC_PROVISION_VACACIONES_(T, P, D)
            F.c_PROPV_PROVISION_PRIMA_VACACIONES_(T, P, D)
            F.p_30_AGUINALDONOM_(T, P, D, Nothing)
            Assert.Equal(225.0, D.Item("AGUI").Total, 6)
            Assert.Equal(90.0, D.Item("PVAC").Total, 6)
            Assert.Equal(22.5, D.Item("PROPV").Total, 6)
            Assert.Equal(225.0, D.Item("30").Total, 6)

            Dim extra As New DataTable
            extra.Columns.Add("CLAVE_TRABAJADOR")
            extra.Columns.Add("COMP_EJECUTIVA", GetType(Boolean))
            extra.Rows.Add("1001", True)
            Tablas.GetField("gdtDATOsEXTRAS").SetValue(Nothing, extra)
            gPARAMS02.NoPagaFondoDepto = "10, 11"
            gPARAMS02.NoPagaFondoPuesto = "10, 11"
            gPARAMS02.SalarioMinimoDf = 100
            Dim E As CLS_COLLECTION_CONCEPTOS = Conceptos("13 DVIG DVAC SEPD DIASC DPEND DAUS DIASO", "13", "")
            E.Item("DVIG").Total = 15
            F.p_13_COMPENSACION_EJECUTIVA_(T, P, E, Nothing, Nothing, Nothing)
            ' 365 x 0.13 x 15 days, under the cap of 1.3 wages of 100 a day (1950).
            Assert.Equal(711.75, E.Item("13").Total, 6)
        Finally
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Factores)
            Tablas.GetField("gdtDATOsEXTRAS").SetValue(Nothing, Extras)
            gPARAMS02.NoPagaFondoDepto = Antes(0)
            gPARAMS02.NoPagaFondoPuesto = Antes(1)
        End Try
    End Sub

    ''' <summary>
    ''' CRYSTAL_CIS_506's settlement (CLS_CRYSTAL_CIS_506_fin): the aguinaldo runs from 1 January of the leave year, a
    ''' bonus equal to the exempt left is wholly exempt, the savings box pays the balance of its deduction 64, and the fund
    ''' refund is paid when the worker has no company balance 54A.
    ''' </summary>
    <Fact>
    Public Sub CrystalCis506SettlementPaysTheLeaveYearsAguinaldoExemptsItAtTheCapAndPaysTheFunds()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_CIS_506_fin
        Dim T As New CLS_TRABAJADORc With {.Clave = "7778", .SueldoDiario = 365, .PrestacionAguinaldo = 15}
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 49Y 54B 42", "30 49Y 54B", "")
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, A, Conceptos("EX30", "", ""),
                                   New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = #1/1/2015#, .FechaBaja = #1/31/2024#})
        ' The 31 days of 2024: 15 / 365 x 31 at 365.
        Assert.Equal(465.0, A.Item("30").Total, 6)
        Dim B As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30", "30", "")
        B.Item("30").Capturado = True
        B.Item("30").Cap1 = 3000
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, B, Conceptos("EX30", "", ""), New FINIQUITOS.CLS_FINIQUITO)
        Assert.Equal(3000.0, B.Item("30").Exento)
        Assert.Equal(0.0, B.Item("30").Gravado)

        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "54", .Saldo = 2000})
        F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, A, Nothing, S)
        F.d_54B_DevFondoAhorroTrabajador(T, New CLS_PERIODO, A, Conceptos("54B", "", ""), S)
        Assert.Equal(1500.0, A.Item("49Y").Total)
        Assert.Equal(2000.0, A.Item("54B").Total)
    End Sub

    ''' <summary>
    ''' CRYSTAL_DRANORO and CRYSTAL_DRANORO_027: paid leave pays its days at 400, captured (2) or counted in DIASC
    ''' (2), for c_DVIG already takes the DIASC days out of the days in force; DRANORO_027's weekly aguinaldo gives a worker
    ''' hired in December, in a period ending the next January, the first year's 15 days, not the second's 20.
    ''' </summary>
    <Fact>
    Public Sub CrystalDranoroAndDranoro027PayPaidLeaveCapturedOrCountedAndTakeTheYearOfService()
        For Each F As Object In New Object() {New CLS_CRYSTAL_DRANORO, New CLS_CRYSTAL_DRANORO_027}
            For Each capturado As Boolean In {True, False}
                Dim L As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC", "02I", "")
                L.Item("02I").Capturado = capturado
                L.Item("02I").Cap1 = If(capturado, 2, 0)
                L.Item("DIASC").Total = If(capturado, 0, 2)
                F.p_02I_PermisoCSueldo(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO, L, Nothing, Nothing, Nothing)
                Assert.Equal(800.0, L.Item("02I").Total)
            Next
        Next

        gPARAMS02.SalarioMinimoDf = 100
        Dim tabla As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo"}
            tabla.Columns.Add(columna)
        Next
        tabla.Rows.Add("A", "1", 15)
        tabla.Rows.Add("A", "2", 20)
        GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS").GetField("dbTIPOSINTEGRACION").SetValue(Nothing, tabla)
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM DPEND 30 EX30", "30", "")
        A.Item("DNOM").Total = 15
        Call New CLS_CRYSTAL_DRANORO_027().p_30_AGUINALDONOM_(New CLS_TRABAJADORc With {.SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #12/1/2020#},
                                                          New CLS_PERIODO With {.Categoria = "SEMANAL", .FechaInicial = #1/1/2021#, .FechaFinal = #1/15/2021#}, A, Nothing)
        ' 15 / 365 x 15 days at 365.
        Assert.Equal(225.0, A.Item("30").Total, 6)
    End Sub

    ''' <summary>
    ''' CRYSTAL_DRANORO's settlement (CLS_CRYSTAL_DRANORO_fin): the aguinaldo runs from 1 January of the leave year,
    ''' and the savings box pays the balance of its deduction 64.
    ''' </summary>
    <Fact>
    Public Sub CrystalDranoroSettlementPaysTheLeaveYearsAguinaldoAndTheSavingsBox()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_DRANORO_fin
        Dim T As New CLS_TRABAJADORc With {.Clave = "7778", .SueldoDiario = 365, .PrestacionAguinaldo = 15}
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 49Y", "30 49Y", "")
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, A, Conceptos("EX30", "", ""),
                                   New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = #1/1/2015#, .FechaBaja = #1/31/2024#})
        ' The 31 days of 2024: 15 / 365 x 31 at 365, all exempt.
        Assert.Equal(465.0, A.Item("30").Total, 6)
        Assert.Equal(465.0, A.Item("30").Exento, 6)

        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
        F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, A, Nothing, S)
        Assert.Equal(1500.0, A.Item("49Y").Total)
    End Sub

    ''' <summary>
    ''' CRYSTAL_LANRANIA: a week given in two rows is paid once and a week with a row marked truncated is not paid,
    ''' and fixed overtime whose exempt room 10, 17 and 18 already used up is all taxed, never a negative exempt.
    ''' </summary>
    <Fact>
    Public Sub CrystalLanraniaOvertimePaysAWeekInTwoRowsOnceSkipsATruncatedWeekAndExemptsNoFixedHoursPastTheCap()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_LANRANIA
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 10C 11 17 EX17 18 EX18 PGR1 EXEN", "10 10C 11 17 18", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 1})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 1})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
        F.p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)
        ' Week 1 alone, once for its two rows: 2 hours at 400 / 8 x 2, half of it exempt.
        Assert.Equal(2.0, C.Item("10").Cap1)
        Assert.Equal(200.0, C.Item("10").Total)
        Assert.Equal(100.0, C.Item("EX10").Total)

        Dim X As CLS_COLLECTION_CONCEPTOS = Conceptos("10 17 18 10C EX10 EXEN", "10 17 18 10C", "")
        X.Item("10").Exento = 600
        X.Item("10C").Capturado = True
        X.Item("10C").Cap1 = 7
        F.p_10C_HORAS_EXTRAS_FIJAS_(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO, X, Nothing)
        ' 7 units of 400 / 7 x 2, all taxable.
        Assert.Equal(800.0, X.Item("10C").Total, 6)
        Assert.Equal(0.0, X.Item("10C").Exento)
        Assert.Equal(800.0, X.Item("10C").Gravado, 6)
        Assert.Equal(0.0, X.Item("EX10").Total)
    End Sub

    ''' <summary>
    ''' CRYSTAL_LANRANIA: paid leave captured as 2 days is paid, as the counted one is; the 2% payroll tax and the
    ''' IETU base take the listed keys whole, typed with spaces (2 is not 02); and a worker hired on 1 December takes the
    ''' first year's row in January for the weekly vacation accrual, the payroll aguinaldo and the provisions (15 and 12
    ''' days a year, 15 days at 365).
    ''' </summary>
    <Fact>
    Public Sub CrystalLanraniaPaysCapturedLeaveMatchesWholeKeysAndTakesCompletedYears()
        Dim F As New CLS_CRYSTAL_LANRANIA
        Dim L As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC", "02I", "")
        L.Item("02I").Capturado = True
        L.Item("02I").Cap1 = 2
        F.p_02I_PermisoCSueldo(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO, L, Nothing, Nothing, Nothing)
        Assert.Equal(800.0, L.Item("02I").Total)

        Dim Antes As Object() = {gPARAMS02.Conceptos2pSn, gPARAMS02.ConceptosIETU}
        Try
            gPARAMS02.Conceptos2pSn = "01, 02,"
            gPARAMS02.ConceptosIETU = "01, 02"
            gPARAMS02._2PorcientoSobreNomina = 0.02
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("2%SN B2%N BIETU 02 2", "02 2", "")
            C.Item("02").Total = 1000
            C.Item("2").Total = 500
            F.c_DOS_POR_CIENTO_SN_(New CLS_TRABAJADORc With {.Clave = "1001"}, New CLS_PERIODO, C)
            Assert.Equal(1000.0, C.Item("B2%N").Total)
            Assert.Equal(20.0, C.Item("2%SN").Total, 6)
            Assert.Equal(1000.0, C.Item("BIETU").Total)
        Finally
            gPARAMS02.Conceptos2pSn = Antes(0)
            gPARAMS02.ConceptosIETU = Antes(1)
        End Try

        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Previa As Object = Tablas.GetField("dbTIPOSINTEGRACION").GetValue(Nothing)
        Dim Tipos As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            Tipos.Columns.Add(columna)
        Next
        Tipos.Rows.Add("A", "1", 15, 12, 25)
        Tipos.Rows.Add("A", "2", 30, 14, 50)
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #12/1/2023#}
        Dim P As New CLS_PERIODO With {.FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#, .Categoria = "Q"}
        Try
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Tipos)
            Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM SEPD DPEND 20A 21 30 EX30 AGUI PVAC PROPV", "20A 21 30", "")
            V.Item("DNOM").Total = 15
            F.p_20A_VacacionesProporcionNom(T, P, V)
            F.p_30_AGUINALDONOM_(T, P, V, Nothing)
            F.c_AGUI_PROVISION_AGUINALDO_(T, P, V)
            F.c_PVAC_PROVISION_VACACIONES_(T, P, V)
            F.c_PROPV_PROVISION_PRIMA_VACACIONES_(T, P, V)
            Assert.Equal(180.0, V.Item("20A").Total, 2)
            Assert.Equal(225.0, V.Item("30").Total, 2)
            Assert.Equal(225.0, V.Item("AGUI").Total, 2)
            Assert.Equal(180.0, V.Item("PVAC").Total, 2)
            Assert.Equal(45.0, V.Item("PROPV").Total, 2)
        Finally
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Previa)
        End Try
    End Sub

    ''' <summary>
    ''' CRYSTAL_LANRANIA's settlement (CLS_CRYSTAL_LANRANIA_fin): the aguinaldo runs from 1 January of the leave
    ''' year, a bonus equal to the exempt left is wholly exempt, and the savings box pays the balance of its deduction 64.
    ''' </summary>
    <Fact>
    Public Sub CrystalLanraniaSettlementPaysTheLeaveYearsAguinaldoExemptsItAtTheCapAndPaysTheSavingsBox()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_LANRANIA_fin
        Dim T As New CLS_TRABAJADORc With {.Clave = "7778", .SueldoDiario = 365, .PrestacionAguinaldo = 15}
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 49Y", "30 49Y", "")
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, A, Conceptos("EX30", "", ""),
                                   New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = #1/1/2015#, .FechaBaja = #1/31/2024#})
        ' The 31 days of 2024: 15 / 365 x 31 at 365.
        Assert.Equal(465.0, A.Item("30").Total, 6)
        Dim B As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30", "30", "")
        B.Item("30").Capturado = True
        B.Item("30").Cap1 = 3000
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, B, Conceptos("EX30", "", ""), New FINIQUITOS.CLS_FINIQUITO)
        Assert.Equal(3000.0, B.Item("30").Exento)
        Assert.Equal(0.0, B.Item("30").Gravado)

        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
        F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, A, Nothing, S)
        Assert.Equal(1500.0, A.Item("49Y").Total)
    End Sub

    ''' <summary>
    ''' CRYSTAL_LANRANIA_512: a week given in two rows is paid once and a week with a row marked truncated is not
    ''' paid; fixed overtime whose exempt room 10, 17 and 18 already used up is all taxed, never a negative exempt; and a
    ''' concept 31 above the 50 daily bases leaves compensation 08A at 0, not negative.
    ''' </summary>
    <Fact>
    Public Sub CrystalLanrania512OvertimePaysAWeekInTwoRowsOnceSkipsATruncatedWeekAndPaysNoNegativeAmounts()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_LANRANIA_512
        Dim T As New CLS_TRABAJADORc With {.Clave = "9082", .SueldoDiario = 400, .Activo = True, .CategoriaFactor = "S"}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 10C 11 17 EX17 18 EX18 PGR1 EXEN", "10 10C 11 17 18", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 1})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 1})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
        F.p_10_HORAS_EXTRAS_(T, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)
        ' Week 1 alone, once for its two rows: 2 hours at 400 / 8 x 2, half of it exempt.
        Assert.Equal(2.0, C.Item("10").Cap1)
        Assert.Equal(200.0, C.Item("10").Total)
        Assert.Equal(100.0, C.Item("EX10").Total)

        Dim X As CLS_COLLECTION_CONCEPTOS = Conceptos("10 17 18 10C EX10 EXEN", "10 17 18 10C", "")
        X.Item("10").Exento = 600
        X.Item("10C").Capturado = True
        X.Item("10C").Cap1 = 7
        F.p_10C_HORAS_EXTRAS_FIJAS_(T, New CLS_PERIODO, X, Nothing)
        ' 7 units of 400 / 7 x 2, all taxable.
        Assert.Equal(800.0, X.Item("10C").Total, 6)
        Assert.Equal(0.0, X.Item("10C").Exento)
        Assert.Equal(800.0, X.Item("10C").Gravado, 6)
        Assert.Equal(0.0, X.Item("EX10").Total)

        Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("08A 31 PGR2", "08A 31", "")
        V.Item("31").Total = 6000
        F.p_08A_CompensacionCCT(T, New CLS_PERIODO, V, Nothing, Nothing, Nothing)
        Assert.Equal(0.0, V.Item("08A").Total)
        Assert.Equal(0.0, V.Item("PGR2").Total)
    End Sub

    ''' <summary>
    ''' CRYSTAL_LANRANIA_512: paid leave of 2 days at 250 is paid, captured or counted; the 2% payroll tax and the
    ''' IETU base take the listed keys whole, typed with spaces (2 is not 02); and a worker hired on 1 December takes the
    ''' first year's row in January for the proportional vacations, the payroll aguinaldo and the provisions (15 and 12
    ''' days a year, 15 days at 365).
    ''' </summary>
    <Fact>
    Public Sub CrystalLanrania512PaysLeaveMatchesWholeKeysAndTakesCompletedYears()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_LANRANIA_512
        For Each capturado As Boolean In {True, False}
            Dim L As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC", "02I", "")
            L.Item("02I").Capturado = capturado
            L.Item("02I").Cap1 = If(capturado, 2, 0)
            L.Item("DIASC").Total = If(capturado, 0, 2)
            F.p_02I_PermisoCSueldo(New CLS_TRABAJADORc With {.SueldoDiario = 250}, New CLS_PERIODO, L, Nothing, Nothing, Nothing)
            Assert.Equal(500.0, L.Item("02I").Total)
        Next

        Dim Antes As Object() = {gPARAMS02.Conceptos2pSn, gPARAMS02.ConceptosIETU}
        Try
            gPARAMS02.Conceptos2pSn = "01, 02,"
            gPARAMS02.ConceptosIETU = "01, 02"
            gPARAMS02._2PorcientoSobreNomina = 0.02
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("2%SN B2%N BIETU 02 2", "02 2", "")
            C.Item("02").Total = 1000
            C.Item("2").Total = 500
            F.c_DOS_POR_CIENTO_SN_(New CLS_TRABAJADORc With {.Clave = "1001"}, New CLS_PERIODO, C)
            Assert.Equal(1000.0, C.Item("B2%N").Total)
            Assert.Equal(20.0, C.Item("2%SN").Total, 6)
            Assert.Equal(1000.0, C.Item("BIETU").Total)
        Finally
            gPARAMS02.Conceptos2pSn = Antes(0)
            gPARAMS02.ConceptosIETU = Antes(1)
        End Try

        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Previa As Object = Tablas.GetField("dbTIPOSINTEGRACION").GetValue(Nothing)
        Dim Tipos As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            Tipos.Columns.Add(columna)
        Next
        Tipos.Rows.Add("A", "1", 15, 12, 25)
        Tipos.Rows.Add("A", "2", 30, 14, 50)
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #12/1/2023#}
        Dim P As New CLS_PERIODO With {.FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#, .Categoria = "Q"}
        Try
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Tipos)
            Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM SEPD DPEND 20A 21 30 EX30 AGUI PVAC PROPV", "20A 21 30", "")
            V.Item("DNOM").Total = 15
            F.p_20A_VacacionesProporcionNom(T, P, V)
            F.p_30_AGUINALDONOM_(T, P, V, Conceptos("EX30", "", ""))
            F.c_AGUI_PROVISION_AGUINALDO_(T, P, V)
            F.c_PVAC_PROVISION_VACACIONES_(T, P, V)
            F.c_PROPV_PROVISION_PRIMA_VACACIONES_(T, P, V)
            Assert.Equal(180.0, V.Item("20A").Total, 2)
            Assert.Equal(225.0, V.Item("30").Total, 2)
            Assert.Equal(225.0, V.Item("AGUI").Total, 2)
            Assert.Equal(180.0, V.Item("PVAC").Total, 2)
            Assert.Equal(45.0, V.Item("PROPV").Total, 2)
        Finally
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Previa)
        End Try
    End Sub

    ''' <summary>
    ''' CRYSTAL_LANRANIA_512's settlement: an aguinaldo of just the year's exempt cap (30 x 100) is all exempt; and
    ''' a worker with a savings balance 54 and no company balance 54A gets his own balance back with twice this period's
    ''' contribution.
    ''' </summary>
    <Fact>
    Public Sub CrystalLanrania512SettlementExemptsTheAguinaldoAtTheCapAndReturnsTheFundWithNoCompanyBalance()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_LANRANIA_512_fin
        Dim T As New CLS_TRABAJADORc With {.Clave = "9082", .SueldoDiario = 400, .PrestacionAguinaldo = 15}
        Dim B As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30", "30", "")
        B.Item("30").Capturado = True
        B.Item("30").Cap1 = 3000
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, B, Conceptos("EX30", "", ""), New FINIQUITOS.CLS_FINIQUITO)
        Assert.Equal(3000.0, B.Item("30").Exento)
        Assert.Equal(3000.0, B.Item("EX30").Total)
        Assert.Equal(0.0, B.Item("30").Gravado)

        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("42 54B", "", "54B")
        A.Item("42").Total = 200
        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "54", .Saldo = 5000})
        ' A failure's message is closed so that it shows as a wrong total.
        Using Mensajes As New Timer With {.Interval = 200, .Enabled = True}
            AddHandler Mensajes.Tick, Sub() Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList().ForEach(Sub(M) M.Close())
            F.d_54B_DevFondoAhorroTrabajador(T, New CLS_PERIODO, A, Conceptos("54B", "", ""), S)
        End Using
        Assert.Equal(5400.0, A.Item("54B").Total)
    End Sub

    ''' <summary>
    ''' CRYSTAL_MELTANIA: a week given in two rows is paid once and a week with a row marked truncated is not paid;
    ''' fixed overtime whose exempt room 10, 17 and 18 already used up is all taxed; the 2% payroll tax and the IETU base
    ''' take the listed keys whole; and a worker hired on 1 December takes the first year's row in January for the
    ''' aguinaldo, vacation and premium provisions.
    ''' </summary>
    <Fact>
    Public Sub CrystalMeltaniaOvertimePaysAWeekInTwoRowsOnceMatchesWholeKeysAndTakesCompletedYears()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_MELTANIA
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 10C 11 17 EX17 18 EX18 PGR1 EXEN", "10 10C 11 17 18", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 1})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 1})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
        F.p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)
        Assert.Equal(2.0, C.Item("10").Cap1)
        Assert.Equal(200.0, C.Item("10").Total)
        Assert.Equal(100.0, C.Item("EX10").Total)

        Dim X As CLS_COLLECTION_CONCEPTOS = Conceptos("10 17 18 10C EX10 EXEN", "10 17 18 10C", "")
        X.Item("10").Exento = 600
        X.Item("10C").Capturado = True
        X.Item("10C").Cap1 = 7
        F.p_10C_HORAS_EXTRAS_FIJAS_(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO, X, Nothing)
        Assert.Equal(0.0, X.Item("10C").Exento)
        Assert.Equal(800.0, X.Item("10C").Gravado, 6)
        Assert.Equal(0.0, X.Item("EX10").Total)

        Dim Antes As Object() = {gPARAMS02.Conceptos2pSn, gPARAMS02.ConceptosIETU}
        Try
            gPARAMS02.Conceptos2pSn = "01, 02,"
            gPARAMS02.ConceptosIETU = "01, 02"
            gPARAMS02._2PorcientoSobreNomina = 0.02
            Dim L As CLS_COLLECTION_CONCEPTOS = Conceptos("2%SN B2%N BIETU 02 2", "02 2", "")
            L.Item("02").Total = 1000
            L.Item("2").Total = 500
            F.c_DOS_POR_CIENTO_SN_(New CLS_TRABAJADORc With {.Clave = "1001"}, New CLS_PERIODO, L)
            Assert.Equal(1000.0, L.Item("B2%N").Total)
            Assert.Equal(1000.0, L.Item("BIETU").Total)
        Finally
            gPARAMS02.Conceptos2pSn = Antes(0)
            gPARAMS02.ConceptosIETU = Antes(1)
        End Try

        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Previa As Object = Tablas.GetField("dbTIPOSINTEGRACION").GetValue(Nothing)
        Dim Tipos As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            Tipos.Columns.Add(columna)
        Next
        Tipos.Rows.Add("A", "1", 15, 12, 25)
        Tipos.Rows.Add("A", "2", 30, 14, 50)
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #12/1/2023#}
        Dim P As New CLS_PERIODO With {.FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#, .Categoria = "Q"}
        Try
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Tipos)
            Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM DPEND AGUI PVAC PROPV", "", "")
            V.Item("DNOM").Total = 15
            F.c_AGUI_PROVISION_AGUINALDO_(T, P, V)
            F.c_PVAC_PROVISION_VACACIONES_(T, P, V)
            F.c_PROPV_PROVISION_PRIMA_VACACIONES_(T, P, V)
            Assert.Equal(225.0, V.Item("AGUI").Total, 2)
            Assert.Equal(180.0, V.Item("PVAC").Total, 2)
            Assert.Equal(45.0, V.Item("PROPV").Total, 2)
        Finally
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Previa)
        End Try
    End Sub

    ''' <summary>
    ''' CRYSTAL_INS: overtime given as two rows of one week is paid once (2 hours at 400 / 8 x 2, half of it
    ''' exempt), and a week with a truncated row is not paid.
    ''' </summary>
    <Fact>
    Public Sub CrystalInsOvertimePaysAWeekInTwoRowsOnceAndSkipsTheTruncatedWeek()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 10C 11 17 EX17 18 EX18 PGR1 EXEN", "10 10C 11 17 18", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 1})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 1})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
        Call New CLS_CRYSTAL_INS().p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)
        Assert.Equal(2.0, C.Item("10").Cap1)
        Assert.Equal(200.0, C.Item("10").Total)
        Assert.Equal(100.0, C.Item("EX10").Total)
    End Sub

    ''' <summary>
    ''' CRYSTAL_INS: with no annual totals, an anniversary premium of 1200 under the cap of 15 days of 100 is exempt
    ''' as it is, and one of 2000 only up to the cap; a premium of nothing exempts nothing; a worker hired on 1 December
    ''' takes the first year's row in January for the proportional vacations, the payroll aguinaldo and the provisions
    ''' (15 and 12 days a year, 15 days at 365), and the aguinaldo is exempt only for the 100 the year has left.
    ''' </summary>
    <Fact>
    Public Sub CrystalInsPremiumAndAguinaldoExemptNoMoreThanTheyPayAndTakeTheYearOfService()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim Antes As Object() = {gPARAMS02.Frecuencia_PrimaVac, gPARAMS02.TipoPrimaVacacional}
        Dim F As New CLS_CRYSTAL_INS
        Try
            gPARAMS02.Frecuencia_PrimaVac = "PA"
            For Each vacaciones As Integer In {12, 20}
                Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .ClaveCompania = "001", .CategoriaFactor = "S", .SueldoDiario = 400, .f_pvaca = 25, .f_vaca = vacaciones, .FechaIngreso = #3/3/2020#}
                Dim R As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
                F.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(T, New CLS_PERIODO With {.FechaInicial = #3/1/2024#, .FechaFinal = #3/15/2024#, .Ejercicio = 2024}, R, Nothing)
                Assert.Equal(vacaciones * 100.0, R.Item("21").Total)
                Assert.Equal(Math.Min(vacaciones * 100.0, 1500.0), R.Item("21").Exento)
                Assert.Equal(Math.Min(vacaciones * 100.0, 1500.0), R.Item("EX21").Total)
            Next

            gPARAMS02.TipoPrimaVacacional = "C"
            Dim Z As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
            F.p_21_PRIMA_VACACIONAL_(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO, Z, Nothing)
            Assert.Equal(0.0, Z.Item("21").Exento)
            Assert.Equal(0.0, Z.Item("EX21").Total)
            Assert.Equal(0.0, Z.Item("EXEN").Total)
        Finally
            gPARAMS02.Frecuencia_PrimaVac = Antes(0)
            gPARAMS02.TipoPrimaVacacional = Antes(1)
        End Try

        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Previa As Object = Tablas.GetField("dbTIPOSINTEGRACION").GetValue(Nothing)
        Dim Tipos As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            Tipos.Columns.Add(columna)
        Next
        Tipos.Rows.Add("A", "1", 15, 12, 25)
        Tipos.Rows.Add("A", "2", 30, 14, 50)
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("EX30", "", "")
        A.Item("EX30").AcumuladoAnual = 2900
        Try
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Tipos)
            Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #12/1/2023#}
            Dim P As New CLS_PERIODO With {.FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#, .Categoria = "Q"}
            Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM DPEND 20A 21 30 EX30 AGUI PVAC PROPV", "20A 21 30", "")
            V.Item("DNOM").Total = 15
            F.p_20A_VacacionesProporcionNom(T, P, V)
            F.p_30_AGUINALDONOM_(T, P, V, A)
            F.c_AGUI_PROVISION_AGUINALDO_(T, P, V)
            F.c_PVAC_PROVISION_VACACIONES_(T, P, V)
            F.c_PROPV_PROVISION_PRIMA_VACACIONES_(T, P, V)
            Assert.Equal(180.0, V.Item("20A").Total, 2)
            Assert.Equal(225.0, V.Item("30").Total, 2)
            Assert.Equal(100.0, V.Item("30").Exento, 2)
            Assert.Equal(125.0, V.Item("30").Gravado, 2)
            Assert.Equal(225.0, V.Item("AGUI").Total, 2)
            Assert.Equal(180.0, V.Item("PVAC").Total, 2)
            Assert.Equal(45.0, V.Item("PROPV").Total, 2)
        Finally
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Previa)
        End Try
    End Sub

    ''' <summary>
    ''' CRYSTAL_INS: the 2% payroll tax and the IETU base take the listed keys whole, typed with spaces (2 is not
    ''' 02); a week paid at the same daily rate as the month's week before is taxed as that week alone; a trust worker's
    ''' fixed housing credit of 3000 is charged the 31st day of January (3000 / 30 x 16); and payroll type 6, which pays
    ''' no savings fund, taxes none of it.
    ''' </summary>
    <Fact>
    Public Sub CrystalInsMatchesWholeKeysProjectsTheMonthChargesTheTrustDayAndTaxesNoUnpaidFund()
        Dim F As New CLS_CRYSTAL_INS
        Dim Antes As Object() = {gPARAMS02.Conceptos2pSn, gPARAMS02.ConceptosIETU, gPARAMS02.DiasProyecta, gPARAMS02.PagoConfianza, gPARAMS02.FondoAhorroCp}
        Try
            gPARAMS02.Conceptos2pSn = "01, 02,"
            gPARAMS02.ConceptosIETU = "01, 02"
            gPARAMS02._2PorcientoSobreNomina = 0.02
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("2%SN B2%N BIETU 02 2", "02 2", "")
            C.Item("02").Total = 1000
            C.Item("2").Total = 500
            F.c_DOS_POR_CIENTO_SN_(New CLS_TRABAJADORc With {.Clave = "1001"}, New CLS_PERIODO, C)
            Assert.Equal(1000.0, C.Item("B2%N").Total)
            Assert.Equal(20.0, C.Item("2%SN").Total, 6)
            Assert.Equal(1000.0, C.Item("BIETU").Total)

            gPARAMS02.DiasProyecta = 30.4
            Dim Impuesto As New List(Of Double)
            For Each acumulado As Double In {0, 2800}
                Dim I As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG SEPD DPEND DVAC DIASC DAUS DINCAP PGR1 PSGR IMP1 SUBS CRED 51 51A 800 PERC", "", "")
                Dim M As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG SEPD DPEND DVAC DIASC DAUS DINCAP PGR1 PSGR IMP1 CRED", "", "")
                I.Item("DVIG").Total = 7
                I.Item("PGR1").Total = 2800
                M.Item("DVIG").AcumuladoMensual = If(acumulado = 0, 0, 7)
                M.Item("PGR1").AcumuladoMensual = acumulado
                F.d_51_ISPT_(New CLS_TRABAJADORc With {.Clave = "1001"}, New CLS_PERIODO, I, M)
                Impuesto.Add(I.Item("IMP1").Total)
            Next
            Assert.NotEqual(0.0, Impuesto(0))
            Assert.Equal(Impuesto(0), Impuesto(1), 6)

            gPARAMS02.PagoConfianza = True
            Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("56 DNOM DVAC DIASC DPEND SEPD", "", "56")
            D.Item("DNOM").Total = 15
            F.d_56_CreditoInfonavit(New CLS_TRABAJADORc With {.Clave = "1001", .CategoriaFactor = "C", .TipoCredito = 2, .ValorCredito = 3000},
                                    New CLS_PERIODO With {.FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#, .Categoria = "QUINCENAL", .MesFin = True},
                                    D, Conceptos("56", "", ""), New CLS_SALDOS_COLLECTION, New CLS_TIEMPoEXTRA_COLLECTION)
            Assert.Equal(1600.0, D.Item("56").Total, 6)

            gPARAMS02.SalarioMinimoDf = 100
            gPARAMS02.FondoAhorroCp = 0.13
            For Each tipo As Integer In {1, 6}
                Dim X As CLS_COLLECTION_CONCEPTOS = Conceptos("42 EX42 PSGR DVIG DNOM DVAC SEPD DPEND DIASO DIASC DAUS 13", "42", "")
                X.Item("DVIG").Total = 15
                X.Item("DNOM").Total = 15
                Dim Y As CLS_COLLECTION_CONCEPTOS = Conceptos("EX42", "", "")
                Y.Item("EX42").AcumuladoMensual = 3900
                F.p_42_FondoAhorro(New CLS_TRABAJADORc With {.Clave = "1001", .ClaveCompania = "002", .SueldoDiario = 400, .TipoTrabajador = "A", .ClaveDepartamento = "D1", .ClavePuesto = "P1"},
                                   New CLS_PERIODO With {.TipoNomina = tipo}, X, Y, New CLS_SALDOS_COLLECTION, New CLS_TIEMPoEXTRA_COLLECTION, "N")
                ' 15 days at 400 and 13%, none of it left exempt this month.
                Assert.Equal(If(tipo = 6, 0.0, 780.0), X.Item("42").Total, 6)
                Assert.Equal(If(tipo = 6, 0.0, 780.0), X.Item("PSGR").Total, 6)
            Next
        Finally
            gPARAMS02.Conceptos2pSn = Antes(0)
            gPARAMS02.ConceptosIETU = Antes(1)
            gPARAMS02.DiasProyecta = Antes(2)
            gPARAMS02.PagoConfianza = Antes(3)
            gPARAMS02.FondoAhorroCp = Antes(4)
        End Try
    End Sub
    ''' <summary>
    ''' CRYSTAL_DRANORO_550: overtime skips a week marked truncated and pays a week given in two rows once (6 hours
    ''' at 400 / 8 x 2) beside a week of 4 hours; a week's holiday of 2 days at 400 (half of 1600) exempts no more than
    ''' the week's 5 wages of 100; and a half rest day (400, 200 exempt) after 4 double hours (200 exempt) exempts its own
    ''' 200, not the 300 left of the week's budget.
    ''' </summary>
    <Fact>
    Public Sub CrystalDranoro550OvertimePaysAWeekInTwoRowsOnceSkipsATruncatedWeekAndCapsTheHolidayAndRestDay()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 10C 11 17 EX17 18 EX18 PGR1 EXEN", "10 10C 11 17 18", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 3, .FestivoActual = 2})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 4, .HorasExtraActuales = 4, .DescansoActuales = 0.5})
        Call New CLS_CRYSTAL_DRANORO_550().p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400}, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)
        Assert.Equal(10.0, C.Item("10").Cap1)
        Assert.Equal(1000.0, C.Item("10").Total)
        Assert.Equal(1600.0, C.Item("17").Total)
        Assert.Equal(500.0, C.Item("17").Exento)
        Assert.Equal(400.0, C.Item("18").Total)
        Assert.Equal(200.0, C.Item("18").Exento)
    End Sub

    ''' <summary>
    ''' CRYSTAL_DRANORO_550: a worker hired on 20 December takes his first year's row in a period ending on 15
    ''' January (aguinaldo 15 days, vacations 6 and their 25% premium, 15 days at 365) in the provisions, the weekly
    ''' aguinaldo and the weekly vacations; the 2% payroll tax and the IETU base take the listed keys whole, so 5 is not
    ''' taken for 15; the executive pay's excluded departments are taken whole, so department 1 is paid beside "10, 11";
    ''' and without pay by validity the seventh day follows the payroll days (12 / 6).
    ''' </summary>
    <Fact>
    Public Sub CrystalDranoro550TakesCompletedYearsWholeKeysAndTheSeventhDayOfThePayrollDays()
        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Factores As Object = Tablas.GetField("dbTIPOSINTEGRACION").GetValue(Nothing)
        Dim Extras As Object = Tablas.GetField("gdtDATOsEXTRAS").GetValue(Nothing)
        Dim Antes As Object() = {gPARAMS02.NoPagaFondoDepto, gPARAMS02.NoPagaFondoPuesto, gPARAMS02.Conceptos2pSn, gPARAMS02.ConceptosIETU, gPARAMS02.PagoVigencia}
        Dim F As New CLS_CRYSTAL_DRANORO_550
        Try
            Dim tabla As New DataTable
            tabla.Columns.Add("CLAVE_FACTOR")
            For Each columna As String In {"antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
                tabla.Columns.Add(columna, GetType(Integer))
            Next
            tabla.Rows.Add("A", 1, 15, 6, 25)
            tabla.Rows.Add("A", 2, 18, 8, 25)
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, tabla)
            Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .ClaveCompania = "001", .SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #12/20/2023#,
                                               .ClaveDepartamento = "1", .ClavePuesto = "1"}
            Dim P As New CLS_PERIODO With {.FechaInicial = #1/1/2024#, .FechaFinal = #1/15/2024#, .Categoria = "QUINCENAL"}
            Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM DPEND AGUI PVAC PROPV 30 EX30 20A 21", "30 20A 21", "")
            D.Item("DNOM").Total = 15
            F.c_AGUI_PROVISION_AGUINALDO_(T, P, D)
            F.c_PVAC_PROVISION_VACACIONES_(T, P, D)
            F.c_PROPV_PROVISION_PRIMA_VACACIONES_(T, P, D)
            F.p_30_AGUINALDONOM_(T, P, D, Nothing)
            F.p_20A_VacacionesProporcionNom(T, P, D)
            Assert.Equal(225.0, D.Item("AGUI").Total, 6)
            Assert.Equal(90.0, D.Item("PVAC").Total, 6)
            Assert.Equal(22.5, D.Item("PROPV").Total, 6)
            Assert.Equal(225.0, D.Item("30").Total, 6)
            Assert.Equal(90.0, D.Item("20A").Total, 6)

            gPARAMS02.Conceptos2pSn = "15, 27,"
            gPARAMS02.ConceptosIETU = "15, 27"
            gPARAMS02._2PorcientoSobreNomina = 0.02
            Dim L As CLS_COLLECTION_CONCEPTOS = Conceptos("5 15 27 2%SN B2%N BIETU", "5 15 27", "")
            L.Item("5").Total = 100
            L.Item("15").Total = 1000
            L.Item("27").Total = 800
            F.c_DOS_POR_CIENTO_SN_(T, P, L)
            Assert.Equal(1800.0, L.Item("B2%N").Total)
            Assert.Equal(36.0, L.Item("2%SN").Total, 6)
            Assert.Equal(1800.0, L.Item("BIETU").Total)

            Dim extra As New DataTable
            extra.Columns.Add("CLAVE_TRABAJADOR")
            extra.Columns.Add("COMP_EJECUTIVA", GetType(Boolean))
            extra.Rows.Add("1001", True)
            Tablas.GetField("gdtDATOsEXTRAS").SetValue(Nothing, extra)
            gPARAMS02.NoPagaFondoDepto = "10, 11"
            gPARAMS02.NoPagaFondoPuesto = "10, 11"
            gPARAMS02.SalarioMinimoDf = 100
            Dim E As CLS_COLLECTION_CONCEPTOS = Conceptos("13 DVIG DVAC SEPD DIASC DPEND DAUS DIASO", "13", "")
            E.Item("DVIG").Total = 15
            F.p_13_COMPENSACION_EJECUTIVA_(T, P, E, Nothing, Nothing, Nothing)
            ' 365 x 0.13 x 15 days, under the cap of 1.3 wages of 100 a day (1950).
            Assert.Equal(711.75, E.Item("13").Total, 6)

            gPARAMS02.PagoVigencia = "NO"
            Dim S As CLS_COLLECTION_CONCEPTOS = Conceptos("SEPD DNOM DVIG DAUS DIASF DINCAP DIASM DIAST DIASO DIASP DIASR DIASS", "", "")
            S.Item("DNOM").Total = 12
            S.Item("DVIG").Total = 6
            F.c_SEPD_SeptimoDia(T, P, S)
            Assert.Equal(2.0, S.Item("SEPD").Total)
        Finally
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Factores)
            Tablas.GetField("gdtDATOsEXTRAS").SetValue(Nothing, Extras)
            gPARAMS02.NoPagaFondoDepto = Antes(0)
            gPARAMS02.NoPagaFondoPuesto = Antes(1)
            gPARAMS02.Conceptos2pSn = Antes(2)
            gPARAMS02.ConceptosIETU = Antes(3)
            gPARAMS02.PagoVigencia = Antes(4)
        End Try
    End Sub

    ''' <summary>
    ''' CRYSTAL_DRANORO_550: company 005's branch 005 pays its union dues (200) at the month's end only; a period
    ''' charges no union insurance past the month's 69 and 5; the company's savings fund pays from its balance 54A; a
    ''' captured IMSS amount adds nothing to the payroll days; a category C worker's fixed Infonavit credit of 1500 a
    ''' month takes the 31st day in the fortnight that closes January (16 days at 1500 / 30); and company 006's month-end
    ''' vouchers prorate the DIASO days with the month's days ((250 - 100) / 30 x (22 + 2)).
    ''' </summary>
    <Fact>
    Public Sub CrystalDranoro550ChargesDuesAtTheMonthsEndKeepsThePaidDaysAndPaysTheTrustDayAndTheFunds()
        Dim Antes As Object() = {gPARAMS02.CuotaSindicalMonto, gPARAMS02.PagoConfianza}
        Try
            gPARAMS02.CuotaSindicalMonto = 200
            Dim F As New CLS_CRYSTAL_DRANORO_550
            Dim T As New CLS_TRABAJADORc With {.ClaveCompania = "005", .ClaveSucursal = "005", .CategoriaFactor = "S", .TipoTrabajador = "S", .SueldoDiario = 400}
            Dim U As CLS_COLLECTION_CONCEPTOS = Conceptos("58 DNOM DVAC DPEND", "", "58")
            F.d_58_CUOTA_SINDICAL_(T, New CLS_PERIODO, U, Conceptos("58", "", "58"))
            Assert.Equal(0.0, U.Item("58").Total)
            F.d_58_CUOTA_SINDICAL_(T, New CLS_PERIODO With {.MesFin = True}, U, Conceptos("58", "", "58"))
            Assert.Equal(200.0, U.Item("58").Total)

            Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("58A 58B", "", "58A 58B")
            Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("58A 58B", "", "58A 58B")
            A.Item("58A").AcumuladoMensual = 69
            A.Item("58B").AcumuladoMensual = 5
            Dim T9 As New CLS_TRABAJADORc With {.ClaveCompania = "009", .CategoriaFactor = "S"}
            F.d_58A_SEGURO_VIDA_CROC_(T9, New CLS_PERIODO, V, A)
            F.d_58B_OTROS_DESCUENTOS_SINDICAL_(T9, New CLS_PERIODO, V, A)
            Assert.Equal(0.0, V.Item("58A").Total)
            Assert.Equal(0.0, V.Item("58B").Total)

            Dim S As CLS_COLLECTION_CONCEPTOS = Conceptos("43A 54 54A 71", "43A", "71")
            S.Item("54").AcumuladoAnual = 10000
            S.Item("54A").AcumuladoAnual = 8000
            S.Item("71").Total = 2000
            F.p_43A_LiquidacionFondoAhorroEmpresa(T, New CLS_PERIODO, S, Nothing, Nothing, Nothing)
            Assert.Equal(7000.0, S.Item("43A").Total)

            Dim I As CLS_COLLECTION_CONCEPTOS = Conceptos("52 DAUS DINCAP DIASM DIAST DVIG DPEND DNOM", "", "52")
            I.Item("52").Capturado = True
            I.Item("52").Cap1 = 250
            I.Item("DNOM").Total = 15
            F.d_52_Imss(T, New CLS_PERIODO, I, Conceptos("DAUS DINCAP DIASM DIAST", "", ""), Nothing, Nothing, "N")
            Assert.Equal(250.0, I.Item("52").Total)
            Assert.Equal(15.0, I.Item("DNOM").Total)

            gPARAMS02.PagoConfianza = True
            Dim N As CLS_COLLECTION_CONCEPTOS = Conceptos("56 DNOM DVAC DIASC DPEND SEPD", "", "56")
            N.Item("DNOM").Total = 15
            F.d_56_CreditoInfonavit(New CLS_TRABAJADORc With {.CategoriaFactor = "C", .TipoCredito = 2, .ValorCredito = 1500},
                                    New CLS_PERIODO With {.Categoria = "QUINCENAL", .FechaInicial = #1/16/2024#, .MesFin = True}, N, Nothing, Nothing, Nothing)
            Assert.Equal(800.0, N.Item("56").Total, 6)

            Dim M As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG DVAC SEPD DPEND DAUS DIASO 45 EX49", "", "")
            M.Item("DVIG").AcumuladoMensual = 10
            M.Item("DIASO").AcumuladoMensual = 1
            M.Item("45").AcumuladoMensual = 100
            Dim W As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG DVAC SEPD DPEND DAUS DIASO 45 49 EX49 PSGR", "45 49", "")
            W.Item("DVIG").Total = 10
            W.Item("DIASO").Total = 1
            F.p_45_ValesDespensa(New CLS_TRABAJADORc With {.Clave = "1006", .ClaveCompania = "006", .CategoriaFactor = "S", .TipoFactor = ""},
                                 New CLS_PERIODO With {.FechaInicial = #4/16/2024#, .FechaFinal = #4/30/2024#, .MesFin = True}, W, M, Nothing, Nothing)
            Assert.Equal(120.0, W.Item("45").Total, 6)
        Finally
            gPARAMS02.CuotaSindicalMonto = Antes(0)
            gPARAMS02.PagoConfianza = Antes(1)
        End Try
    End Sub

    ''' <summary>
    ''' CRYSTAL_DRANORO_550's settlement (CLS_CRYSTAL_DRANORO_550_fin): the aguinaldo of a leave on 31 January 2024
    ''' runs from 1 January of the leave year (15 / 365 x 31 at 365), and the savings box pays the balance of its
    ''' deduction 64.
    ''' </summary>
    <Fact>
    Public Sub CrystalDranoro550SettlementPaysTheLeaveYearsAguinaldoAndTheSavingsBox()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_DRANORO_550_fin
        Dim T As New CLS_TRABAJADORc With {.Clave = "7778", .SueldoDiario = 365, .PrestacionAguinaldo = 15}
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 49Y", "30 49Y", "")
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, A, Conceptos("EX30", "", ""),
                                   New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = #1/1/2015#, .FechaBaja = #1/31/2024#})
        Assert.Equal(465.0, A.Item("30").Total, 6)

        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
        F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, A, Nothing, S)
        Assert.Equal(1500.0, A.Item("49Y").Total)
    End Sub
    ''' <summary>
    ''' CRYSTAL_DRANORO_027: without the year's accumulations, an anniversary premium under its cap (15 minimum wages
    ''' of 100) is exempt as it is and one above it only up to the cap, and no premium, proportional or of the captured
    ''' mode, exempts nothing; and a worker hired in December, in a period ending the next January, is in his first year,
    ''' so the weekly vacations and the provisions take the first row of his factor (12 and 15 days a year, 25%).
    ''' </summary>
    <Fact>
    Public Sub CrystalDranoro027ExemptsNoMoreThanThePremiumAndTakesTheYearOfService()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        gPARAMS02.Frecuencia_PrimaVac = "PA"
        Dim F As New CLS_CRYSTAL_DRANORO_027
        Dim P As New CLS_PERIODO With {.FechaInicial = #3/1/2024#, .FechaFinal = #3/15/2024#, .Ejercicio = 2024, .IsBisiesto = True}
        For Each Caso As Double() In {New Double() {400, 1200, 1200}, New Double() {1000, 3000, 1500}}
            Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
            Dim T As New CLS_TRABAJADORc With {.ClaveCompania = "001", .CategoriaFactor = "S", .FechaIngreso = #3/3/2020#, .SueldoDiario = Caso(0), .f_vaca = 12, .f_pvaca = 25}
            F.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(T, P, V, Nothing)
            Assert.Equal(Caso(1), V.Item("21").Total)
            Assert.Equal(Caso(2), V.Item("21").Exento)
            Assert.Equal(Caso(1) - Caso(2), V.Item("21").Gravado)
        Next
        Dim Z As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 PGR1 EXEN", "20 20A 21", "")
        F.p_21_PRIMA_VACACIONAL_PROPORCIONAL_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .f_pvaca = 25}, P, Z, Nothing)
        Assert.Equal(0.0, Z.Item("EX21").Total)
        Assert.Equal(0.0, Z.Item("21").Gravado)
        F.p_21_PRIMA_VACACIONAL_CAPTURADA_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .f_pvaca = 25}, P, Z, Nothing)
        Assert.Equal(0.0, Z.Item("EX21").Total)
        Assert.Equal(0.0, Z.Item("21").Gravado)

        Dim tabla As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            tabla.Columns.Add(columna)
        Next
        tabla.Rows.Add("A", "1", 15, 12, 25)
        tabla.Rows.Add("A", "2", 30, 14, 50)
        Dim campo = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS").GetField("dbTIPOSINTEGRACION")
        Dim antes As Object = campo.GetValue(Nothing)
        Dim A As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #12/1/2023#}
        Dim S As New CLS_PERIODO With {.Categoria = "SEMANAL", .FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#}
        Try
            campo.SetValue(Nothing, tabla)
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG DVAC DPEND DNOM AGUI PVAC PROPV 20A 21", "20A 21", "")
            C.Item("DNOM").Total = 15
            F.c_AGUI_PROVISION_AGUINALDO_(A, S, C)
            F.c_PVAC_PROVISION_VACACIONES_(A, S, C)
            F.c_PROPV_PROVISION_PRIMA_VACACIONES_(A, S, C)
            F.p_20A_VacacionesProporcionNom(A, S, C)
            Assert.Equal(225.0, C.Item("AGUI").Total, 2)
            Assert.Equal(180.0, C.Item("PVAC").Total, 2)
            Assert.Equal(45.0, C.Item("PROPV").Total, 2)
            Assert.Equal(180.0, C.Item("20A").Total, 2)
        Finally
            campo.SetValue(Nothing, antes)
        End Try
    End Sub

    ''' <summary>
    ''' CRYSTAL_DRANORO_027: a trust worker's fixed housing credit of 3000 a month is charged for the 31st day of
    ''' January too (3000 / 30 x 16); a captured social security amount adds no days; a worker not calculated and paid by
    ''' card keeps no net on TARJ; the 2% payroll tax and IETU base take the listed keys whole, so concept 1 is not taken
    ''' for 21; and the month's second week, paid at the rate of the first, is taxed as that week alone.
    ''' </summary>
    <Fact>
    Public Sub CrystalDranoro027ChargesTheTrustDayKeepsTheDaysClearsTheCardMatchesWholeKeysAndProjectsTheMonth()
        Dim F As New CLS_CRYSTAL_DRANORO_027
        Dim antes As Boolean = gPARAMS02.PagoConfianza
        gPARAMS02.PagoConfianza = True
        Try
            Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .CategoriaFactor = "C", .TipoCredito = 2, .ValorCredito = 3000, .TipoPago = "TARJETA"}
            Dim P As New CLS_PERIODO With {.FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#, .Categoria = "QUINCENAL", .MesFin = True}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("52 56 DNOM DVIG DVAC DIASC DPEND SEPD DINCAP DIASM DIAST DAUS CHEQ TARJ TOTA", "", "52 56")
            C.Item("DNOM").Total = 15
            C.Item("52").Capturado = True
            C.Item("52").Cap1 = 500
            F.d_52_Imss(T, P, C, Conceptos("DAUS DINCAP DIASM DIAST", "", ""), New CLS_SALDOS_COLLECTION, New CLS_TIEMPoEXTRA_COLLECTION, "N")
            Assert.Equal(500.0, C.Item("52").Total)
            Assert.Equal(15.0, C.Item("DNOM").Total)
            F.d_56_CreditoInfonavit(T, P, C, Conceptos("56", "", ""), New CLS_SALDOS_COLLECTION, New CLS_TIEMPoEXTRA_COLLECTION)
            Assert.Equal(1600.0, C.Item("56").Total, 6)
            C.Item("TARJ").Total = 7000
            F.c_NO_CALCULADO_INCAPACITADO(T, P, C)
            Assert.Equal(0.0, C.Item("TARJ").Total)
        Finally
            gPARAMS02.PagoConfianza = antes
        End Try

        Dim Listas As Object() = {gPARAMS02.Conceptos2pSn, gPARAMS02.ConceptosIETU}
        Try
            gPARAMS02.Conceptos2pSn = "21, 27,"
            gPARAMS02.ConceptosIETU = "21, 27"
            gPARAMS02._2PorcientoSobreNomina = 0.02
            Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("1 21 27 2%SN B2%N BIETU", "1 21 27", "")
            D.Item("1").Total = 100
            D.Item("21").Total = 1000
            D.Item("27").Total = 800
            F.c_DOS_POR_CIENTO_SN_(New CLS_TRABAJADORc, New CLS_PERIODO, D)
            Assert.Equal(1800.0, D.Item("B2%N").Total)
            Assert.Equal(36.0, D.Item("2%SN").Total, 6)
            Assert.Equal(1800.0, D.Item("BIETU").Total)
        Finally
            gPARAMS02.Conceptos2pSn = Listas(0)
            gPARAMS02.ConceptosIETU = Listas(1)
        End Try

        Dim dias As Double = gPARAMS02.DiasProyecta
        gPARAMS02.DiasProyecta = 30.4
        Try
            Dim Impuesto As New List(Of Double)
            For Each acumulado As Double In {0, 2800}
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG SEPD DPEND DVAC DIASC DAUS DINCAP PGR1 PSGR IMP1 SUBS CRED 51 51A 800 PERC", "", "")
                Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG SEPD DPEND DVAC DIASC DAUS DINCAP PGR1 PSGR IMP1 CRED", "", "")
                C.Item("DVIG").Total = 7
                C.Item("PGR1").Total = 2800
                A.Item("DVIG").AcumuladoMensual = If(acumulado = 0, 0, 7)
                A.Item("PGR1").AcumuladoMensual = acumulado
                F.d_51_ISPT_(New CLS_TRABAJADORc With {.Clave = "1001"}, New CLS_PERIODO, C, A)
                Impuesto.Add(C.Item("IMP1").Total)
            Next
            Assert.NotEqual(0.0, Impuesto(0))
            Assert.Equal(Impuesto(0), Impuesto(1), 6)
        Finally
            gPARAMS02.DiasProyecta = dias
        End Try
    End Sub

    ''' <summary>
    ''' CRYSTAL_DRANORO_027's settlement (CLS_CRYSTAL_DRANORO_027_fin): the aguinaldo of a leave on 31 January 2024 runs
    ''' from 1 January of the leave year (15 / 365 x 31 at 365); an aguinaldo of just the cap (30 x 100) is all exempt; a
    ''' captured punctuality premium is kept beside the attendance bonus written to it; the savings box pays the balance of
    ''' its deduction 64; and the fund refund is paid when the worker has no company balance 54A.
    ''' </summary>
    <Fact>
    Public Sub CrystalDranoro027SettlementPaysTheLeaveYearsAguinaldoThePremiumsTheSavingsBoxAndTheFund()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_DRANORO_027_fin
        Dim T As New CLS_TRABAJADORc With {.Clave = "7778", .SueldoDiario = 365, .PrestacionAguinaldo = 15}
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 40B 41C PGR1 49Y 54B 42", "30 40B 41C 49Y 54B", "")
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, A, Conceptos("EX30", "", ""),
                                   New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = #1/1/2015#, .FechaBaja = #1/31/2024#})
        Assert.Equal(465.0, A.Item("30").Total, 6)

        Dim B As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30", "30", "")
        B.Item("30").Capturado = True
        B.Item("30").Cap1 = 3000
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, B, Conceptos("EX30", "", ""), New FINIQUITOS.CLS_FINIQUITO)
        Assert.Equal(3000.0, B.Item("30").Exento)
        Assert.Equal(3000.0, B.Item("EX30").Total)
        Assert.Equal(0.0, B.Item("30").Gravado)

        A.Item("40B").Capturado = True
        A.Item("40B").Cap1 = 200
        A.Item("41C").Capturado = True
        A.Item("41C").Cap1 = 1
        F.p_40B_PREMIO_PUNTUALIDAD_A_FIN_(T, New CLS_PERIODO, A, Nothing, Nothing, Nothing)
        F.p_41C_PREMIO_ASISTENCIA_CC_FIN_(T, New CLS_PERIODO, A, Nothing, Nothing, Nothing)
        Assert.Equal(565.0, A.Item("40B").Total)
        Assert.Equal(565.0, A.Item("40B").Gravado)

        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "54", .Saldo = 2000})
        F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, A, Nothing, S)
        F.d_54B_DevFondoAhorroTrabajador(T, New CLS_PERIODO, A, Conceptos("54B", "", ""), S)
        Assert.Equal(1500.0, A.Item("49Y").Total)
        Assert.Equal(2000.0, A.Item("54B").Total)
    End Sub

    ''' <summary>
    ''' CRYSTAL_LORRITOR_505: overtime pays a week given in two rows once (6 hours at 400 / 8 x 2, half of it
    ''' exempt) and skips a week marked truncated; a week's holiday of 2 days (half of 1600 exempt) exempts no more than
    ''' the week's cap of 5 wages of 100; a rest day exempts its own half (200), not the week's running 400, within the
    ''' 300 left after 200 on the doubles; and captured fixed hours exempt nothing, never less, once 10, 17 and 18 have
    ''' used the cap.
    ''' </summary>
    <Fact>
    Public Sub CrystalLorritor505OvertimePaysAWeekInTwoRowsOnceSkipsATruncatedWeekAndCapsTheHolidayAndRestDays()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_LORRITOR_505
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 10C 11 17 EX17 18 EX18 PGR1 EXEN", "10 10C 11 17 18", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 3, .FestivoActual = 2})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 4, .HorasExtraActuales = 4, .DescansoActuales = 0.5})
        F.p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400}, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)
        Assert.Equal(10.0, C.Item("10").Cap1)
        Assert.Equal(1000.0, C.Item("10").Total)
        Assert.Equal(500.0, C.Item("EX10").Total)
        Assert.Equal(1600.0, C.Item("17").Total)
        Assert.Equal(500.0, C.Item("EX17").Total)
        Assert.Equal(1100.0, C.Item("17").Gravado)
        Assert.Equal(400.0, C.Item("18").Total)
        Assert.Equal(200.0, C.Item("EX18").Total)

        Dim X As CLS_COLLECTION_CONCEPTOS = Conceptos("10 10C 17 18 EX10 EXEN", "10 10C 17 18", "")
        X.Item("10").Exento = 600
        X.Item("10C").Capturado = True
        X.Item("10C").Cap1 = 7
        F.p_10C_HORAS_EXTRAS_FIJAS_(New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 700}, New CLS_PERIODO, X, Nothing)
        Assert.Equal(1400.0, X.Item("10C").Total)
        Assert.Equal(0.0, X.Item("10C").Exento)
        Assert.Equal(1400.0, X.Item("10C").Gravado)
        Assert.Equal(0.0, X.Item("EXEN").Total)
    End Sub

    ''' <summary>
    ''' CRYSTAL_LORRITOR_505: paid leave pays its days, counted (3) or captured (2), at 400; the 2% payroll tax and
    ''' the IETU base take the listed keys whole, typed with spaces, so concept 2 is not taken for 02; company 005's
    ''' branch 005 pays its union dues at the month's end only; and company 006's month-end vouchers prorate the DIASO
    ''' days among the days.
    ''' </summary>
    <Fact>
    Public Sub CrystalLorritor505PaysLeaveMatchesWholeKeysAndChargesDuesAndVouchersAtTheMonthsEnd()
        Dim F As New CLS_CRYSTAL_LORRITOR_505
        Dim L As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC", "02I", "")
        L.Item("DIASC").Total = 3
        F.p_02I_PermisoCSueldo(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO, L, Nothing, Nothing, Nothing)
        Assert.Equal(1200.0, L.Item("02I").Total)
        L.Item("02I").Capturado = True
        L.Item("02I").Cap1 = 2
        F.p_02I_PermisoCSueldo(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO, L, Nothing, Nothing, Nothing)
        Assert.Equal(800.0, L.Item("02I").Total)

        Dim Antes As Object() = {gPARAMS02.Conceptos2pSn, gPARAMS02.ConceptosIETU, gPARAMS02.CuotaSindicalMonto}
        Try
            gPARAMS02.Conceptos2pSn = "01, 02,"
            gPARAMS02.ConceptosIETU = "01, 02"
            gPARAMS02._2PorcientoSobreNomina = 0.02
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("2%SN B2%N BIETU 02 2", "02 2", "")
            C.Item("02").Total = 1000
            C.Item("2").Total = 500
            F.c_DOS_POR_CIENTO_SN_(New CLS_TRABAJADORc With {.Clave = "1001"}, New CLS_PERIODO, C)
            Assert.Equal(1000.0, C.Item("B2%N").Total)
            Assert.Equal(20.0, C.Item("2%SN").Total, 6)
            Assert.Equal(1000.0, C.Item("BIETU").Total)

            gPARAMS02.CuotaSindicalMonto = 200
            For Each MesFin As Boolean In {False, True}
                Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("58 DNOM DVAC DPEND", "", "58")
                F.d_58_CUOTA_SINDICAL_(New CLS_TRABAJADORc With {.Clave = "1001", .CategoriaFactor = "S", .ClaveCompania = "005", .ClaveSucursal = "005", .TipoTrabajador = "S"},
                                       New CLS_PERIODO With {.MesFin = MesFin}, D, Conceptos("58", "", ""))
                Assert.Equal(If(MesFin, 200.0, 0.0), D.Item("58").Total)
            Next
        Finally
            gPARAMS02.Conceptos2pSn = Antes(0)
            gPARAMS02.ConceptosIETU = Antes(1)
            gPARAMS02.CuotaSindicalMonto = Antes(2)
        End Try

        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim M As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG DVAC SEPD DPEND DAUS DIASO 45 EX49", "", "")
        M.Item("DVIG").AcumuladoMensual = 10
        M.Item("DIASO").AcumuladoMensual = 1
        M.Item("45").AcumuladoMensual = 100
        Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG DVAC SEPD DPEND DAUS DIASO 45 49 EX49 PSGR", "45 49", "")
        V.Item("DVIG").Total = 10
        V.Item("DIASO").Total = 1
        F.p_45_ValesDespensa(New CLS_TRABAJADORc With {.Clave = "1006", .ClaveCompania = "006", .CategoriaFactor = "S", .TipoFactor = ""},
                             New CLS_PERIODO With {.FechaInicial = #4/16/2024#, .FechaFinal = #4/30/2024#, .MesFin = True}, V, M, Nothing, Nothing)
        ' (250 - 100) / 30 x (22 days + 2 of DIASO).
        Assert.Equal(120.0, V.Item("45").Total, 6)
    End Sub

    ''' <summary>
    ''' CRYSTAL_LORRITOR_505's settlement (CLS_CRYSTAL_LORRITOR_505_fin): an aguinaldo equal to what the year's
    ''' exempt cap (30 wages of 100) leaves is all exempt, and the savings box pays the balance of its deduction 64.
    ''' </summary>
    <Fact>
    Public Sub CrystalLorritor505SettlementExemptsTheAguinaldoAtTheCapAndPaysTheSavingsBox()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_LORRITOR_505_fin
        Dim T As New CLS_TRABAJADORc With {.Clave = "7778", .SueldoDiario = 365, .PrestacionAguinaldo = 15}
        Dim B As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30", "30", "")
        B.Item("30").Capturado = True
        B.Item("30").Cap1 = 3000
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, B, Conceptos("EX30", "", ""), New FINIQUITOS.CLS_FINIQUITO)
        Assert.Equal(3000.0, B.Item("30").Exento)
        Assert.Equal(0.0, B.Item("30").Gravado)

        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("49Y", "49Y", "")
        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
        F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, A, Nothing, S)
        Assert.Equal(1500.0, A.Item("49Y").Total)
    End Sub

    ''' <summary>
    ''' CRYSTAL_LORRITOR: overtime pays a week given in two rows once (6 hours at 400 / 8 x 2, half of it exempt)
    ''' and skips a week whose first row is truncated; a week's holiday of 2 days at 400 exempts no more than the week's
    ''' cap of 5 wages of 100; and captured fixed hours (7 at 350 / 7 x 2) exempt only what the 400 already exempt on
    ''' 10 leaves of that cap.
    ''' </summary>
    <Fact>
    Public Sub CrystalLorritorOvertimePaysAWeekInTwoRowsOnceSkipsATruncatedWeekAndCapsTheExemption()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_LORRITOR
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 10C 11 17 EX17 18 EX18 PGR1 EXEN", "10 10C 11 17 18", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 3, .FestivoActual = 2})
        F.p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400}, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)
        Assert.Equal(6.0, C.Item("10").Cap1)
        Assert.Equal(600.0, C.Item("10").Total)
        Assert.Equal(300.0, C.Item("EX10").Total)
        Assert.Equal(1600.0, C.Item("17").Total)
        Assert.Equal(500.0, C.Item("EX17").Total)
        Assert.Equal(1100.0, C.Item("17").Gravado)

        Dim X As CLS_COLLECTION_CONCEPTOS = Conceptos("10 10C 17 18 EX10 EXEN", "10 10C 17 18", "")
        X.Item("10").Exento = 400
        X.Item("10C").Capturado = True
        X.Item("10C").Cap1 = 7
        F.p_10C_HORAS_EXTRAS_FIJAS_(New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 350}, New CLS_PERIODO, X, Nothing)
        Assert.Equal(700.0, X.Item("10C").Total)
        Assert.Equal(100.0, X.Item("10C").Exento)
        Assert.Equal(600.0, X.Item("10C").Gravado)
    End Sub

    ''' <summary>
    ''' CRYSTAL_LORRITOR: paid leave pays its days, captured (1) or counted (2), at 400; company 005's branch 005
    ''' pays its union dues at the month's end alone; a month end charges no union insurance past the month's 69 and 5; and the social-welfare, 2% and IETU
    ''' lists take their keys whole, typed with spaces (5 is not 45, 2 is not 02), the welfare exempt up to 5 days of 100.
    ''' </summary>
    <Fact>
    Public Sub CrystalLorritorPaysLeaveChargesDuesWhereItsRulesSayAndMatchesWholeKeys()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_LORRITOR
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .ClaveCompania = "005", .ClaveSucursal = "005", .CategoriaFactor = "S", .TipoTrabajador = "S"}
        For Each Capturado As Boolean In {True, False}
            Dim L As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC", "02I", "")
            L.Item("02I").Capturado = Capturado
            L.Item("02I").Cap1 = 1
            L.Item("DIASC").Total = 2
            F.p_02I_PermisoCSueldo(T, New CLS_PERIODO, L, Nothing, Nothing, Nothing)
            Assert.Equal(If(Capturado, 400.0, 800.0), L.Item("02I").Total)
        Next

        Dim Antes As Object() = {gPARAMS02.CuotaSindicalMonto, gPARAMS02.Conceptos2pSn, gPARAMS02.ConceptosIETU, gPARAMS02.ConceptosPrevisionSocial}
        Try
            gPARAMS02.CuotaSindicalMonto = 150
            For Each MesFin As Boolean In {False, True}
                Dim U As CLS_COLLECTION_CONCEPTOS = Conceptos("58 DNOM", "", "58")
                F.d_58_CUOTA_SINDICAL_(T, New CLS_PERIODO With {.MesFin = MesFin}, U, Conceptos("58", "", ""))
                Assert.Equal(If(MesFin, 150.0, 0.0), U.Item("58").Total)
            Next
            Dim S As New CLS_TRABAJADORc With {.Clave = "1009", .ClaveCompania = "009", .CategoriaFactor = "S"}
            Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("58A 58B", "", "58A 58B")
            Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("58A 58B", "", "58A 58B")
            A.Item("58A").AcumuladoMensual = 69
            A.Item("58B").AcumuladoMensual = 5
            F.d_58A_SEGURO_VIDA_CROC_(S, New CLS_PERIODO With {.MesFin = True}, D, A)
            F.d_58B_OTROS_DESCUENTOS_SINDICAL_(S, New CLS_PERIODO With {.MesFin = True}, D, A)
            Assert.Equal(0.0, D.Item("58A").Total)
            Assert.Equal(0.0, D.Item("58B").Total)

            gPARAMS02.Conceptos2pSn = "01, 02,"
            gPARAMS02.ConceptosIETU = "01, 02"
            gPARAMS02.ConceptosPrevisionSocial = "27, 45,"
            gPARAMS02._2PorcientoSobreNomina = 0.02
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("2%SN B2%N BIETU 02 2", "02 2", "")
            C.Item("02").Total = 1000
            C.Item("2").Total = 500
            F.c_DOS_POR_CIENTO_SN_(T, New CLS_PERIODO, C)
            Assert.Equal(1000.0, C.Item("B2%N").Total)
            Assert.Equal(20.0, C.Item("2%SN").Total, 6)
            Assert.Equal(1000.0, C.Item("BIETU").Total)
            Dim W As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM DPEND 45 5 49 EX49", "45 5", "")
            W.Item("DNOM").Total = 5
            W.Item("45").Total = 1000
            W.Item("5").Total = 300
            F.c_49_PREVISION_SOCIAL_(T, New CLS_PERIODO, W)
            Assert.Equal(1000.0, W.Item("49").Total)
            Assert.Equal(500.0, W.Item("EX49").Total)
        Finally
            gPARAMS02.CuotaSindicalMonto = Antes(0)
            gPARAMS02.Conceptos2pSn = Antes(1)
            gPARAMS02.ConceptosIETU = Antes(2)
            gPARAMS02.ConceptosPrevisionSocial = Antes(3)
        End Try
    End Sub

    ''' <summary>
    ''' CRYSTAL_LORRITOR: without the year's accumulations, an anniversary premium under its cap (15 minimum wages
    ''' of 100) is exempt as it is and one above it only up to the cap, and no premium, proportional or captured, exempts
    ''' nothing; and a worker hired on 1 December is in his first year in January, so the weekly vacations (12 days a year
    ''' over 15 days at 365, with their 25% premium), the weekly aguinaldo and the provisions take his factor's first row.
    ''' </summary>
    <Fact>
    Public Sub CrystalLorritorPremiumsExemptNoMoreThanTheyPayAndTheWeeklyAccrualsTakeTheYearOfService()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        gPARAMS02.Frecuencia_PrimaVac = "PA"
        Dim F As New CLS_CRYSTAL_LORRITOR
        Dim P As New CLS_PERIODO With {.FechaInicial = #3/1/2024#, .FechaFinal = #3/15/2024#, .Ejercicio = 2024, .IsBisiesto = True}
        For Each Caso As Double() In {New Double() {400, 1200, 1200}, New Double() {1000, 3000, 1500}}
            Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
            Dim T As New CLS_TRABAJADORc With {.ClaveCompania = "001", .CategoriaFactor = "S", .FechaIngreso = #3/3/2020#, .SueldoDiario = Caso(0), .f_vaca = 12, .f_pvaca = 25}
            F.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(T, P, V, Nothing)
            Assert.Equal(Caso(1), V.Item("21").Total)
            Assert.Equal(Caso(2), V.Item("21").Exento)
            Assert.Equal(Caso(1) - Caso(2), V.Item("21").Gravado)
        Next
        Dim Z As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 PGR1 EXEN", "20 20A 21", "")
        F.p_21_PRIMA_VACACIONAL_PROPORCIONAL_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .f_pvaca = 25}, P, Z, Nothing)
        Assert.Equal(0.0, Z.Item("EX21").Total)
        Assert.Equal(0.0, Z.Item("21").Gravado)
        Dim K As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
        F.p_21_PRIMA_VACACIONAL_CAPTURADA_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .f_pvaca = 25}, P, K, Nothing)
        Assert.Equal(0.0, K.Item("EX21").Total)
        Assert.Equal(0.0, K.Item("21").Gravado)

        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Previa As Object = Tablas.GetField("dbTIPOSINTEGRACION").GetValue(Nothing)
        Dim Tipos As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            Tipos.Columns.Add(columna)
        Next
        Tipos.Rows.Add("A", "1", 15, 12, 25)
        Tipos.Rows.Add("A", "2", 30, 14, 50)
        Dim A As New CLS_TRABAJADORc With {.Clave = "1001", .ClaveCompania = "001", .SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #12/1/2023#, .f_pvaca = 25}
        Dim S As New CLS_PERIODO With {.Categoria = "SEMANAL", .FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#}
        Try
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Tipos)
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG DVAC DPEND DNOM SEPD AGUI PVAC PROPV 20 20A 21 EX21 30 EX30 PGR1 EXEN", "20 20A 21 30", "")
            C.Item("DNOM").Total = 15
            F.p_20A_VacacionesProporcionNom(A, S, C)
            F.p_21_PRIMA_VACACIONAL_(A, S, C, Nothing)
            F.p_30_AGUINALDONOM_(A, S, C, Conceptos("EX30", "", ""))
            F.c_AGUI_PROVISION_AGUINALDO_(A, S, C)
            F.c_PVAC_PROVISION_VACACIONES_(A, S, C)
            F.c_PROPV_PROVISION_PRIMA_VACACIONES_(A, S, C)
            Assert.Equal(180.0, C.Item("20A").Total, 2)
            ' 0.49 days, as Cap1 keeps them, at 365 and 25%.
            Assert.Equal(44.71, C.Item("21").Total, 2)
            Assert.Equal(225.0, C.Item("30").Total, 2)
            Assert.Equal(225.0, C.Item("AGUI").Total, 2)
            Assert.Equal(180.0, C.Item("PVAC").Total, 2)
            Assert.Equal(45.0, C.Item("PROPV").Total, 2)
        Finally
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Previa)
        End Try
    End Sub

    ''' <summary>
    ''' CRYSTAL_LORRITOR's settlement (CLS_CRYSTAL_LORRITOR_fin): the aguinaldo of a leave on 31 January 2024 runs from
    ''' 1 January of the leave year (15 / 365 x 31 at 365), the savings box pays the balance of its deduction 64, and the
    ''' fund refund is paid when the worker has no company balance 54A.
    ''' </summary>
    <Fact>
    Public Sub CrystalLorritorSettlementPaysTheLeaveYearsAguinaldoTheSavingsBoxAndTheFund()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_LORRITOR_fin
        Dim T As New CLS_TRABAJADORc With {.Clave = "7778", .SueldoDiario = 365, .PrestacionAguinaldo = 15}
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 49Y 54B 42", "30 49Y 54B", "")
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, A, Conceptos("EX30", "", ""),
                                   New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = #1/1/2015#, .FechaBaja = #1/31/2024#})
        Assert.Equal(465.0, A.Item("30").Total, 6)

        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "54", .Saldo = 2000})
        F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, A, Nothing, S)
        F.d_54B_DevFondoAhorroTrabajador(T, New CLS_PERIODO, A, Conceptos("54B", "", ""), S)
        Assert.Equal(1500.0, A.Item("49Y").Total)
        Assert.Equal(2000.0, A.Item("54B").Total)
    End Sub

    ''' <summary>
    ''' CRYSTAL_MOS: overtime pays a week given in two rows once (6 hours at 400 / 8 x 2) and skips a week whose
    ''' first row is truncated; captured paid leave pays its day at 400; company 005's branch 005 pays its union dues at
    ''' the month's end alone; and the welfare list takes its keys whole, typed with spaces (5 is not 45).
    ''' </summary>
    <Fact>
    Public Sub CrystalMosOvertimePaysAWeekInTwoRowsOncePaysLeaveAndChargesDuesAtTheMonthsEnd()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_MOS
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 10C 11 17 EX17 18 EX18 PGR1 EXEN", "10 10C 11 17 18", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
        F.p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400}, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)
        Assert.Equal(6.0, C.Item("10").Cap1)
        Assert.Equal(600.0, C.Item("10").Total)

        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .ClaveCompania = "005", .ClaveSucursal = "005", .CategoriaFactor = "S", .TipoTrabajador = "S"}
        Dim L As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC", "02I", "")
        L.Item("02I").Capturado = True
        L.Item("02I").Cap1 = 1
        F.p_02I_PermisoCSueldo(T, New CLS_PERIODO, L, Nothing, Nothing, Nothing)
        Assert.Equal(400.0, L.Item("02I").Total)

        Dim Antes As Object() = {gPARAMS02.CuotaSindicalMonto, gPARAMS02.ConceptosPrevisionSocial}
        Try
            gPARAMS02.CuotaSindicalMonto = 150
            For Each MesFin As Boolean In {False, True}
                Dim U As CLS_COLLECTION_CONCEPTOS = Conceptos("58 DNOM", "", "58")
                F.d_58_CUOTA_SINDICAL_(T, New CLS_PERIODO With {.MesFin = MesFin}, U, Conceptos("58", "", ""))
                Assert.Equal(If(MesFin, 150.0, 0.0), U.Item("58").Total)
            Next
            gPARAMS02.ConceptosPrevisionSocial = "27, 45,"
            Dim W As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM DPEND 45 5 49 EX49", "45 5", "")
            W.Item("DNOM").Total = 5
            W.Item("45").Total = 1000
            W.Item("5").Total = 300
            F.c_49_PREVISION_SOCIAL_(T, New CLS_PERIODO, W)
            Assert.Equal(1000.0, W.Item("49").Total)
            Assert.Equal(500.0, W.Item("EX49").Total)
        Finally
            gPARAMS02.CuotaSindicalMonto = Antes(0)
            gPARAMS02.ConceptosPrevisionSocial = Antes(1)
        End Try
    End Sub

    ''' <summary>
    ''' CRYSTAL_MOS: without the year's accumulations, an anniversary premium under its cap (15 minimum wages of
    ''' 100) is exempt as it is and one above it only up to the cap, and no captured premium exempts nothing; and a worker
    ''' hired on 1 December is in his first year in January, so the weekly vacations (12 days a year over 15 days at 365),
    ''' their 25% premium on those days, the weekly aguinaldo and the provisions take his first row.
    ''' </summary>
    <Fact>
    Public Sub CrystalMosPremiumsExemptNoMoreThanTheyPayAndTheWeeklyAccrualsTakeTheYearOfService()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        gPARAMS02.Frecuencia_PrimaVac = "PA"
        Dim F As New CLS_CRYSTAL_MOS
        Dim P As New CLS_PERIODO With {.FechaInicial = #3/1/2024#, .FechaFinal = #3/15/2024#, .Ejercicio = 2024, .IsBisiesto = True}
        For Each Caso As Double() In {New Double() {400, 1200, 1200}, New Double() {1000, 3000, 1500}}
            Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
            Dim T As New CLS_TRABAJADORc With {.ClaveCompania = "001", .CategoriaFactor = "S", .FechaIngreso = #3/3/2020#, .SueldoDiario = Caso(0), .f_vaca = 12, .f_pvaca = 25}
            F.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(T, P, V, Nothing)
            Assert.Equal(Caso(1), V.Item("21").Total)
            Assert.Equal(Caso(2), V.Item("21").Exento)
            Assert.Equal(Caso(1) - Caso(2), V.Item("21").Gravado)
        Next
        Dim K As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
        F.p_21_PRIMA_VACACIONAL_CAPTURADA_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .f_pvaca = 25}, P, K, Nothing)
        Assert.Equal(0.0, K.Item("EX21").Total)
        Assert.Equal(0.0, K.Item("21").Gravado)

        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Previa As Object = Tablas.GetField("dbTIPOSINTEGRACION").GetValue(Nothing)
        Dim Tipos As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            Tipos.Columns.Add(columna)
        Next
        Tipos.Rows.Add("A", "1", 15, 12, 25)
        Tipos.Rows.Add("A", "2", 30, 14, 50)
        Dim A As New CLS_TRABAJADORc With {.Clave = "1001", .ClaveCompania = "001", .SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #12/1/2023#, .f_pvaca = 25}
        Dim S As New CLS_PERIODO With {.Categoria = "SEMANAL", .FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#}
        Try
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Tipos)
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG DVAC DPEND DNOM SEPD AGUI PVAC PROPV 20 20A 21 EX21 30 EX30 PGR1 EXEN", "20 20A 21 30", "")
            C.Item("DNOM").Total = 15
            F.p_20A_VacacionesProporcionNom(A, S, C)
            F.p_21_PRIMA_VACACIONAL_(A, S, C, Nothing)
            F.p_30_AGUINALDONOM_(A, S, C, Conceptos("EX30", "", ""))
            F.c_AGUI_PROVISION_AGUINALDO_(A, S, C)
            F.c_PVAC_PROVISION_VACACIONES_(A, S, C)
            F.c_PROPV_PROVISION_PRIMA_VACACIONES_(A, S, C)
            Assert.Equal(180.0, C.Item("20A").Total, 2)
            ' 0.49 days, as Cap1 keeps them, at 365 and 25%.
            Assert.Equal(44.71, C.Item("21").Total, 2)
            Assert.Equal(225.0, C.Item("30").Total, 2)
            Assert.Equal(225.0, C.Item("AGUI").Total, 2)
            Assert.Equal(180.0, C.Item("PVAC").Total, 2)
            Assert.Equal(45.0, C.Item("PROPV").Total, 2)
        Finally
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Previa)
        End Try
    End Sub

    ''' <summary>
    ''' CRYSTAL_MOS's settlement (CLS_CRYSTAL_MOS_fin): the aguinaldo of a leave on 31 January 2024 runs from 1 January
    ''' of the leave year (15 / 365 x 31 at 365), indemnity months pay 30 days a month, a captured 41C adds to 40B, and the
    ''' savings box pays the balance of its deduction 64.
    ''' </summary>
    <Fact>
    Public Sub CrystalMosSettlementPaysTheLeaveYearsAguinaldoTheIndemnityMonthsAndTheSavingsBox()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_MOS_fin
        Dim T As New CLS_TRABAJADORc With {.Clave = "7778", .SueldoDiario = 365, .PrestacionAguinaldo = 15}
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 32 49Y 40B 41C PGR1", "30 32 49Y 40B 41C", "")
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, A, Conceptos("EX30", "", ""),
                                   New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = #1/1/2015#, .FechaBaja = #1/31/2024#})
        Assert.Equal(465.0, A.Item("30").Total, 6)
        F.p_32_Indemnizacion(T, New CLS_PERIODO, A, New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .IndemnizacionMeses = 3})
        Assert.Equal(90.0, A.Item("32").Cap1)
        A.Item("40B").Total = 100
        A.Item("41C").Capturado = True
        A.Item("41C").Cap1 = 1
        F.p_41C_PREMIO_ASISTENCIA_CC_FIN_(T, New CLS_PERIODO, A, Nothing, Nothing, Nothing)
        Assert.Equal(465.0, A.Item("40B").Total)

        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
        F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, A, Nothing, S)
        Assert.Equal(1500.0, A.Item("49Y").Total)
    End Sub

    ''' <summary>
    ''' CRYSTAL_MELTANIA: a vacation premium captured for the period is exempt only by what the year's cap (15
    ''' minimum wages of 100) leaves after the EX21 already exempted; an anniversary premium above the cap is exempt by
    ''' the cap alone; and a captured premium of zero exempts nothing.
    ''' </summary>
    <Fact>
    Public Sub CrystalMeltaniaVacationPremiumExemptsWhatTheYearLeavesAndNoMoreThanItPays()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        gPARAMS02.Frecuencia_PrimaVac = "PA"
        Dim F As New CLS_CRYSTAL_MELTANIA
        Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
        V.Item("21").Capturado = True
        V.Item("21").Cap2 = 1000
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("EX21", "", "")
        A.Item("EX21").AcumuladoAnual = 1200
        F.p_21_PRIMA_VACACIONAL_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .f_pvaca = 25}, New CLS_PERIODO, V, A)
        Assert.Equal(300.0, V.Item("21").Exento)
        Assert.Equal(700.0, V.Item("21").Gravado)

        ' 12 days x 1000 x 25% = 3000 on the anniversary, 3 March.
        Dim N As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
        Dim T As New CLS_TRABAJADORc With {.ClaveCompania = "001", .CategoriaFactor = "S", .FechaIngreso = #3/3/2020#, .SueldoDiario = 1000, .f_vaca = 12, .f_pvaca = 25}
        F.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(T, New CLS_PERIODO With {.FechaInicial = #3/1/2024#, .FechaFinal = #3/15/2024#, .Ejercicio = 2024, .IsBisiesto = True}, N, Nothing)
        Assert.Equal(3000.0, N.Item("21").Total)
        Assert.Equal(1500.0, N.Item("21").Exento)
        Assert.Equal(1500.0, N.Item("21").Gravado)

        Dim Z As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
        Z.Item("21").Capturado = True
        F.p_21_PRIMA_VACACIONAL_CAPTURADA_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .f_pvaca = 25}, New CLS_PERIODO, Z, Nothing)
        Assert.Equal(0.0, Z.Item("EX21").Total)
        Assert.Equal(0.0, Z.Item("21").Exento)
    End Sub

    ''' <summary>
    ''' CRYSTAL_MELTANIA: captured paid leave is paid, not deducted; company 005's branch 005 takes its union dues
    ''' only in the period that closes the month, its other branches every period; the life insurance (58A) charges
    ''' nothing at month end once the month's 69 is reached; and company 006's month-end vouchers prorate the rest of 250
    ''' over the month's days with the DIASO days.
    ''' </summary>
    <Fact>
    Public Sub CrystalMeltaniaPaysCapturedLeaveAndChargesDuesAndVouchersAtTheMonthsEnd()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_MELTANIA
        Dim L As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC", "02I", "")
        L.Item("02I").Capturado = True
        L.Item("02I").Cap1 = 2
        F.p_02I_PermisoCSueldo(New CLS_TRABAJADORc With {.SueldoDiario = 350}, New CLS_PERIODO, L, Nothing, Nothing, Nothing)
        Assert.Equal(700.0, L.Item("02I").Total)

        gPARAMS02.CuotaSindicalMonto = 100
        Try
            For Each Caso As Object() In New Object() {New Object() {"005", False, 0.0}, New Object() {"005", True, 100.0}, New Object() {"001", False, 100.0}}
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("58 DNOM DVAC DPEND", "", "58")
                Dim T As New CLS_TRABAJADORc With {.ClaveCompania = "005", .ClaveSucursal = Caso(0), .CategoriaFactor = "S", .TipoTrabajador = ""}
                F.d_58_CUOTA_SINDICAL_(T, New CLS_PERIODO With {.MesFin = Caso(1)}, C, Conceptos("58", "", "58"))
                Assert.Equal(CDbl(Caso(2)), C.Item("58").Total)
            Next
        Finally
            gPARAMS02.CuotaSindicalMonto = 0
        End Try

        Dim S As CLS_COLLECTION_CONCEPTOS = Conceptos("58A", "", "58A")
        Dim SA As CLS_COLLECTION_CONCEPTOS = Conceptos("58A", "", "58A")
        SA.Item("58A").AcumuladoMensual = 69
        F.d_58A_SEGURO_VIDA_CROC_(New CLS_TRABAJADORc With {.ClaveCompania = "009", .CategoriaFactor = "S"}, New CLS_PERIODO With {.MesFin = True}, S, SA)
        Assert.Equal(0.0, S.Item("58A").Total)

        ' 16 days this period (1 absence given back by 1 DIASO day) and 15 before: (250 - 100) / 31 x (31 + 1) = 154.84.
        Dim Claves As String = "DVIG DVAC SEPD DPEND DAUS DIASO 45 49 EX49 PSGR"
        Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos(Claves, "45", "")
        V.Item("DVIG").Total = 16
        V.Item("DAUS").Total = 1
        V.Item("DIASO").Total = 1
        Dim VA As CLS_COLLECTION_CONCEPTOS = Conceptos(Claves, "45", "")
        VA.Item("DVIG").AcumuladoMensual = 15
        VA.Item("45").AcumuladoMensual = 100
        Dim W As New CLS_TRABAJADORc With {.ClaveCompania = "006", .CategoriaFactor = "S", .FechaIngreso = #1/1/2020#, .SueldoDiario = 400}
        F.p_45_ValesDespensa(W, New CLS_PERIODO With {.FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#, .MesFin = True}, V, VA, Nothing, Nothing)
        Assert.Equal(154.84, V.Item("45").Total, 2)
    End Sub

    ''' <summary>
    ''' CRYSTAL_MELTANIA_507: a week given in two rows is paid once and a week with a row marked truncated is not
    ''' paid; a holiday takes as exempt no more than the week's budget leaves (100 after 400 of double hours), not the
    ''' helper's 600.
    ''' </summary>
    <Fact>
    Public Sub CrystalMeltania507OvertimePaysAWeekInTwoRowsOnceSkipsATruncatedWeekAndCapsTheHoliday()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_MELTANIA_507
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 10C 11 17 EX17 18 EX18 PGR1 EXEN", "10 10C 11 17 18", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 1})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 1})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
        F.p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)
        ' Week 1 alone, once for its two rows: 2 hours at 400 / 8 x 2, half of it exempt.
        Assert.Equal(2.0, C.Item("10").Cap1)
        Assert.Equal(200.0, C.Item("10").Total)
        Assert.Equal(100.0, C.Item("EX10").Total)

        Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 10C 11 17 EX17 18 EX18 PGR1 EXEN", "10 10C 11 17 18", "")
        Dim W As New CLS_TIEMPoEXTRA_COLLECTION
        W.Add(New CLS_TIEMPoEXTRA With {.Semana = 3, .HorasExtraActuales = 8, .FestivoActual = 2})
        F.p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO With {.Categoria = "SEMANAL"}, D, W)
        Assert.Equal(400.0, D.Item("EX10").Total)
        Assert.Equal(1600.0, D.Item("17").Total)
        Assert.Equal(100.0, D.Item("17").Exento)
        Assert.Equal(100.0, D.Item("EX17").Total)
    End Sub

    ''' <summary>
    ''' CRYSTAL_MELTANIA_507: paid leave is paid, captured or counted; the 2% payroll tax and the IETU base take the
    ''' listed keys whole (2 is not 02); at the month's end the union's life insurance and other charges stop once the
    ''' month has its 69 and 5; a zero proportional or captured premium books no exemption; and a worker hired on 1
    ''' December takes the first year's row in January for the provisions (15 and 12 days a year, 15 days at 365).
    ''' </summary>
    <Fact>
    Public Sub CrystalMeltania507PaysLeaveMatchesWholeKeysStopsTheDuesAtTheMonthAndTakesCompletedYears()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_MELTANIA_507
        For Each capturado As Boolean In {True, False}
            Dim L As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC", "02I", "")
            L.Item("02I").Capturado = capturado
            L.Item("02I").Cap1 = If(capturado, 2, 0)
            L.Item("DIASC").Total = If(capturado, 0, 2)
            F.p_02I_PermisoCSueldo(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO, L, Nothing, Nothing, Nothing)
            Assert.Equal(800.0, L.Item("02I").Total)
        Next

        Dim Antes As Object() = {gPARAMS02.Conceptos2pSn, gPARAMS02.ConceptosIETU, gPARAMS02.TipoPrimaVacacional}
        Try
            gPARAMS02.Conceptos2pSn = "01, 02,"
            gPARAMS02.ConceptosIETU = "01, 02"
            gPARAMS02._2PorcientoSobreNomina = 0.02
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("2%SN B2%N BIETU 02 2", "02 2", "")
            C.Item("02").Total = 1000
            C.Item("2").Total = 500
            F.c_DOS_POR_CIENTO_SN_(New CLS_TRABAJADORc With {.Clave = "1001"}, New CLS_PERIODO, C)
            Assert.Equal(1000.0, C.Item("B2%N").Total)
            Assert.Equal(20.0, C.Item("2%SN").Total, 6)
            Assert.Equal(1000.0, C.Item("BIETU").Total)

            For Each tipo As String In {"P", "C"}
                gPARAMS02.TipoPrimaVacacional = tipo
                Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 PGR1 EXEN", "20 20A 21", "")
                F.p_21_PRIMA_VACACIONAL_(New CLS_TRABAJADORc With {.ClaveCompania = "001", .SueldoDiario = 400, .f_pvaca = 25}, New CLS_PERIODO, V, Nothing)
                Assert.Equal(0.0, V.Item("EX21").Total)
                Assert.Equal(0.0, V.Item("EXEN").Total)
            Next
        Finally
            gPARAMS02.Conceptos2pSn = Antes(0)
            gPARAMS02.ConceptosIETU = Antes(1)
            gPARAMS02.TipoPrimaVacacional = Antes(2)
        End Try

        Dim Sindicato As CLS_COLLECTION_CONCEPTOS = Conceptos("58A 58B", "", "58A 58B")
        Dim Mes As CLS_COLLECTION_CONCEPTOS = Conceptos("58A 58B", "", "")
        Mes.Item("58A").AcumuladoMensual = 69
        Mes.Item("58B").AcumuladoMensual = 5
        Dim S As New CLS_TRABAJADORc With {.Clave = "1001", .ClaveCompania = "009", .CategoriaFactor = "S"}
        Dim Fin As New CLS_PERIODO With {.FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#, .Categoria = "QUINCENAL", .MesFin = True}
        F.d_58A_SEGURO_VIDA_CROC_(S, Fin, Sindicato, Mes)
        F.d_58B_OTROS_DESCUENTOS_SINDICAL_(S, Fin, Sindicato, Mes)
        Assert.Equal(0.0, Sindicato.Item("58A").Total)
        Assert.Equal(0.0, Sindicato.Item("58B").Total)

        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Previa As Object = Tablas.GetField("dbTIPOSINTEGRACION").GetValue(Nothing)
        Dim Tipos As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            Tipos.Columns.Add(columna)
        Next
        Tipos.Rows.Add("A", "1", 15, 12, 25)
        Tipos.Rows.Add("A", "2", 30, 14, 50)
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #12/1/2023#}
        Dim P As New CLS_PERIODO With {.FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#, .Categoria = "Q"}
        Try
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Tipos)
            Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM DPEND AGUI PVAC PROPV", "", "")
            V.Item("DNOM").Total = 15
            F.c_AGUI_PROVISION_AGUINALDO_(T, P, V)
            F.c_PVAC_PROVISION_VACACIONES_(T, P, V)
            F.c_PROPV_PROVISION_PRIMA_VACACIONES_(T, P, V)
            Assert.Equal(225.0, V.Item("AGUI").Total, 2)
            Assert.Equal(180.0, V.Item("PVAC").Total, 2)
            Assert.Equal(45.0, V.Item("PROPV").Total, 2)
        Finally
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Previa)
        End Try
    End Sub

    ''' <summary>
    ''' CRYSTAL_MELTANIA_507's settlement: the aguinaldo runs from 1 January of the leave year, a bonus equal to
    ''' the exempt left is wholly exempt, and the savings box pays the balance of its deduction 64.
    ''' </summary>
    <Fact>
    Public Sub CrystalMeltania507SettlementPaysTheLeaveYearsAguinaldoExemptsItAtTheCapAndPaysTheSavingsBox()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_MELTANIA_507_fin
        Dim T As New CLS_TRABAJADORc With {.Clave = "7778", .SueldoDiario = 365, .PrestacionAguinaldo = 15}
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 49Y", "30 49Y", "")
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, A, Conceptos("EX30", "", ""),
                                   New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = #1/1/2015#, .FechaBaja = #1/31/2024#})
        ' The 31 days of 2024: 15 / 365 x 31 at 365.
        Assert.Equal(465.0, A.Item("30").Total, 6)
        Dim B As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30", "30", "")
        B.Item("30").Capturado = True
        B.Item("30").Cap1 = 3000
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, B, Conceptos("EX30", "", ""), New FINIQUITOS.CLS_FINIQUITO)
        Assert.Equal(3000.0, B.Item("30").Exento)
        Assert.Equal(0.0, B.Item("30").Gravado)

        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
        F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, A, Nothing, S)
        Assert.Equal(1500.0, A.Item("49Y").Total)
    End Sub

    ''' <summary>
    ''' CRYSTAL_SFO: overtime pays a week given in two rows once (6 hours at 400 / 8 x 2, half of it exempt) and
    ''' skips a week whose first row is truncated; and a week's holiday of 2 days at 400 exempts no more than the week's
    ''' cap of 5 wages of 100.
    ''' </summary>
    <Fact>
    Public Sub CrystalSfoOvertimePaysAWeekInTwoRowsOnceSkipsATruncatedWeekAndCapsTheHoliday()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 10C 11 17 EX17 18 EX18 PGR1 EXEN", "10 10C 11 17 18", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 3, .FestivoActual = 2})
        Call New CLS_CRYSTAL_SFO().p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400}, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)
        Assert.Equal(6.0, C.Item("10").Cap1)
        Assert.Equal(600.0, C.Item("10").Total)
        Assert.Equal(300.0, C.Item("EX10").Total)
        Assert.Equal(1600.0, C.Item("17").Total)
        Assert.Equal(500.0, C.Item("EX17").Total)
        Assert.Equal(1100.0, C.Item("17").Gravado)
    End Sub

    ''' <summary>
    ''' CRYSTAL_SFO: without the year's accumulations, an anniversary premium under its cap (15 minimum wages of
    ''' 100) is exempt as it is and one above it only up to the cap, and a proportional premium of nothing exempts
    ''' nothing; and a worker hired on 1 December is in his first year in January, so the weekly vacations and aguinaldo
    ''' and the provisions take his factor's first row (15 and 12 days a year over 15 days at 365, 25% premium).
    ''' </summary>
    <Fact>
    Public Sub CrystalSfoPremiumsExemptNoMoreThanTheyPayAndTheAccrualsTakeTheYearOfService()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim Antes As Object = gPARAMS02.Frecuencia_PrimaVac
        Dim F As New CLS_CRYSTAL_SFO
        Dim P As New CLS_PERIODO With {.FechaInicial = #3/1/2024#, .FechaFinal = #3/15/2024#, .Ejercicio = 2024, .IsBisiesto = True}
        Try
            gPARAMS02.Frecuencia_PrimaVac = "PA"
            For Each Caso As Double() In {New Double() {400, 1200, 1200}, New Double() {1000, 3000, 1500}}
                Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
                Dim T As New CLS_TRABAJADORc With {.ClaveCompania = "001", .CategoriaFactor = "S", .FechaIngreso = #3/3/2020#, .SueldoDiario = Caso(0), .f_vaca = 12, .f_pvaca = 25}
                F.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(T, P, V, Nothing)
                Assert.Equal(Caso(1), V.Item("21").Total)
                Assert.Equal(Caso(2), V.Item("21").Exento)
                Assert.Equal(Caso(1) - Caso(2), V.Item("21").Gravado)
            Next
        Finally
            gPARAMS02.Frecuencia_PrimaVac = Antes
        End Try
        Dim Z As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 PGR1 EXEN", "20 20A 21", "")
        F.p_21_PRIMA_VACACIONAL_PROPORCIONAL_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .f_pvaca = 25}, P, Z, Nothing)
        Assert.Equal(0.0, Z.Item("EX21").Total)
        Assert.Equal(0.0, Z.Item("21").Gravado)

        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Previa As Object = Tablas.GetField("dbTIPOSINTEGRACION").GetValue(Nothing)
        Dim Tipos As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            Tipos.Columns.Add(columna)
        Next
        Tipos.Rows.Add("A", "1", 15, 12, 25)
        Tipos.Rows.Add("A", "2", 30, 14, 50)
        Dim A As New CLS_TRABAJADORc With {.Clave = "1001", .ClaveCompania = "001", .SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #12/1/2023#}
        Dim S As New CLS_PERIODO With {.Categoria = "SEMANAL", .FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#}
        Try
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Tipos)
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM DPEND AGUI PVAC PROPV 20A 21 30 EX30", "20A 21 30", "")
            C.Item("DNOM").Total = 15
            F.p_20A_VacacionesProporcionNom(A, S, C)
            F.p_30_AGUINALDONOM_(A, S, C, Conceptos("EX30", "", ""))
            F.c_AGUI_PROVISION_AGUINALDO_(A, S, C)
            F.c_PVAC_PROVISION_VACACIONES_(A, S, C)
            F.c_PROPV_PROVISION_PRIMA_VACACIONES_(A, S, C)
            Assert.Equal(180.0, C.Item("20A").Total, 2)
            Assert.Equal(225.0, C.Item("30").Total, 2)
            Assert.Equal(225.0, C.Item("AGUI").Total, 2)
            Assert.Equal(180.0, C.Item("PVAC").Total, 2)
            Assert.Equal(45.0, C.Item("PROPV").Total, 2)
        Finally
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Previa)
        End Try
    End Sub

    ''' <summary>
    ''' CRYSTAL_SFO: the 2% and IETU lists take their keys whole, typed with spaces (2 is not 02); company 005's
    ''' branch 005 pays its union dues at the month's end alone; and company 006's month-end vouchers prorate what is
    ''' left of 250 (150 after 100 paid) over the month's 30 days, the leave days DIASO among them.
    ''' </summary>
    <Fact>
    Public Sub CrystalSfoMatchesWholeKeysChargesDuesAtTheMonthsEndAndProratesTheVouchers()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_SFO
        Dim Antes As Object() = {gPARAMS02.CuotaSindicalMonto, gPARAMS02.Conceptos2pSn, gPARAMS02.ConceptosIETU}
        Try
            gPARAMS02.Conceptos2pSn = "01, 02,"
            gPARAMS02.ConceptosIETU = "01, 02"
            gPARAMS02._2PorcientoSobreNomina = 0.02
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("2%SN B2%N BIETU 02 2", "02 2", "")
            C.Item("02").Total = 1000
            C.Item("2").Total = 500
            F.c_DOS_POR_CIENTO_SN_(New CLS_TRABAJADORc, New CLS_PERIODO, C)
            Assert.Equal(1000.0, C.Item("B2%N").Total)
            Assert.Equal(20.0, C.Item("2%SN").Total, 6)
            Assert.Equal(1000.0, C.Item("BIETU").Total)

            gPARAMS02.CuotaSindicalMonto = 150
            Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .ClaveCompania = "005", .ClaveSucursal = "005", .CategoriaFactor = "S", .TipoTrabajador = "S"}
            For Each MesFin As Boolean In {False, True}
                Dim U As CLS_COLLECTION_CONCEPTOS = Conceptos("58 DNOM", "", "58")
                F.d_58_CUOTA_SINDICAL_(T, New CLS_PERIODO With {.MesFin = MesFin}, U, Conceptos("58", "", ""))
                Assert.Equal(If(MesFin, 150.0, 0.0), U.Item("58").Total)
            Next
        Finally
            gPARAMS02.CuotaSindicalMonto = Antes(0)
            gPARAMS02.Conceptos2pSn = Antes(1)
            gPARAMS02.ConceptosIETU = Antes(2)
        End Try

        Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG DVAC SEPD DPEND DAUS DIASO 45 49 EX49 PSGR", "45", "")
        V.Item("DVIG").Total = 15
        V.Item("DIASO").Total = 2
        Dim M As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG DVAC SEPD DPEND DAUS DIASO 45 EX49", "45", "")
        M.Item("DVIG").AcumuladoMensual = 15
        M.Item("45").AcumuladoMensual = 100
        F.p_45_ValesDespensa(New CLS_TRABAJADORc With {.Clave = "1006", .ClaveCompania = "006", .CategoriaFactor = "S", .SueldoDiario = 400},
                             New CLS_PERIODO With {.FechaInicial = #4/16/2024#, .FechaFinal = #4/30/2024#, .MesFin = True}, V, M, Nothing, Nothing)
        Assert.Equal(150.0, V.Item("45").Total, 6)
    End Sub

    ''' <summary>
    ''' CRYSTAL_PELTENO: overtime pays a week given in two rows once and skips the truncated week; in that week 8
    ''' double hours at 200 exempt 200 of the 5 x 100 cap, and a rest day worked then exempts its own half, 200, not the
    ''' 300 the cap has left.
    ''' </summary>
    <Fact>
    Public Sub PeltenoOvertimePaysAWeekInTwoRowsOnceSkipsTheTruncatedWeekAndExemptsTheRestDaysOwnShare()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 10C 11 17 EX17 18 EX18 PGR1 EXEN", "10 10C 11 17 18", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 4})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 4, .DescansoActuales = 1})

        Call New CLS_CRYSTAL_PELTENO().p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.SueldoDiario = 200}, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)

        ' Week 2 alone: 8 hours at 200 / 8 x 2 = 400, half exempt; the rest day 200 x 2 = 400, half exempt.
        Assert.Equal(8.0, C.Item("10").Cap1)
        Assert.Equal(400.0, C.Item("10").Total)
        Assert.Equal(200.0, C.Item("EX10").Total)
        Assert.Equal(400.0, C.Item("18").Total)
        Assert.Equal(200.0, C.Item("18").Exento)
        Assert.Equal(200.0, C.Item("EX18").Total)
    End Sub

    ''' <summary>
    ''' CRYSTAL_PELTENO: a worker hired in December, in a period ending the next January, is in his first year of
    ''' service, so the aguinaldo provision, the weekly proportional vacations and the weekly aguinaldo take the first
    ''' row of his factor (15 and 12 days a year, not 30 and 14).
    ''' </summary>
    <Fact>
    Public Sub PeltenoProvisionsAndWeeklyAccrualsTakeTheYearOfServiceByCompletedYears()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Antes As Object = Tablas.GetField("dbTIPOSINTEGRACION").GetValue(Nothing)
        Dim Tipos As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            Tipos.Columns.Add(columna)
        Next
        Tipos.Rows.Add("A", "1", 15, 12, 25)
        Tipos.Rows.Add("A", "2", 30, 14, 50)
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #12/1/2023#}
        Dim P As New CLS_PERIODO With {.FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#, .Categoria = "SEMANAL"}
        Try
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Tipos)
            Dim F As New CLS_CRYSTAL_PELTENO
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM DPEND PROAG 20A 21 30 EX30", "20A 21 30", "")
            C.Item("DNOM").Total = 15
            F.c_PROAG_PROVISION_AGUINALDO_(T, P, C)
            F.p_20A_VacacionesProporcionNom(T, P, C)
            F.p_30_AGUINALDONOM_(T, P, C, Conceptos("EX30", "", ""))
            ' 15 and 12 days a year over 15 days at 365.
            Assert.Equal(225.0, C.Item("PROAG").Total, 2)
            Assert.Equal(180.0, C.Item("20A").Total, 2)
            Assert.Equal(225.0, C.Item("30").Total, 2)
        Finally
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Antes)
        End Try
    End Sub

    ''' <summary>
    ''' CRYSTAL_PELTENO: paid leave (02I) is paid, 2 days at 400, whether captured or counted; branch 005 of company
    ''' 005 pays its union dues at month end only; and the company's fund liquidation (43A) is its own balance 54A less
    ''' half of 71.
    ''' </summary>
    <Fact>
    Public Sub PeltenoPaysLeavePositiveChargesBranch005sDuesAtMonthEndAndLiquidatesTheCompanysFund()
        Dim F As New CLS_CRYSTAL_PELTENO
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .ClaveCompania = "005", .ClaveSucursal = "005", .CategoriaFactor = "S", .TipoTrabajador = "S"}
        For Each capturado As Boolean In {True, False}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC", "02I", "")
            C.Item("02I").Capturado = capturado
            C.Item("02I").Cap1 = 2
            C.Item("DIASC").Total = 2
            F.p_02I_PermisoCSueldo(T, New CLS_PERIODO, C, Nothing, Nothing, Nothing)
            Assert.Equal(800.0, C.Item("02I").Total)
        Next

        Dim cuota As Double = gPARAMS02.CuotaSindicalMonto
        gPARAMS02.CuotaSindicalMonto = 50
        Try
            For Each fin As Boolean In {False, True}
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("58 DNOM DVAC DPEND", "", "58")
                F.d_58_CUOTA_SINDICAL_(T, New CLS_PERIODO With {.FechaInicial = #4/16/2024#, .FechaFinal = #4/30/2024#, .MesFin = fin}, C, Conceptos("58", "", ""))
                Assert.Equal(If(fin, 50.0, 0.0), C.Item("58").Total)
            Next
        Finally
            gPARAMS02.CuotaSindicalMonto = cuota
        End Try

        Dim K As CLS_COLLECTION_CONCEPTOS = Conceptos("43A 54 54A 71", "43A", "")
        K.Item("54").AcumuladoAnual = 3000
        K.Item("54A").AcumuladoAnual = 1000
        K.Item("71").Total = 200
        F.p_43A_LiquidacionFondoAhorroEmpresa(T, New CLS_PERIODO, K, Nothing, Nothing, Nothing)
        Assert.Equal(900.0, K.Item("43A").Total)
    End Sub

    ''' <summary>
    ''' CRYSTAL_PELTENO's settlement (CLS_CRYSTAL_PELTENO_fin): an aguinaldo equal to the year's exempt (30 UMA of
    ''' 100) is wholly exempt, the savings box pays the balance of its deduction 64, and a captured 41C of 2 days at 400
    ''' adds to the 100 already in 40B.
    ''' </summary>
    <Fact>
    Public Sub PeltenoSettlementExemptsTheAguinaldoAtTheCapPaysTheSavingsBoxAndAddsA41CTo40B()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_PELTENO_fin
        Dim T As New CLS_TRABAJADORc With {.Clave = "7779", .SueldoDiario = 400}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 49Y 40B 41C PGR1", "30 49Y 40B 41C", "")
        C.Item("30").Capturado = True
        C.Item("30").Cap1 = 3000
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, C, Conceptos("EX30", "", ""), New FINIQUITOS.CLS_FINIQUITO)
        Assert.Equal(3000.0, C.Item("30").Exento)
        Assert.Equal(0.0, C.Item("30").Gravado)
        Assert.Equal(3000.0, C.Item("EX30").Total)

        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
        F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, C, Nothing, S)
        Assert.Equal(1500.0, C.Item("49Y").Total)

        C.Item("40B").Total = 100
        C.Item("41C").Capturado = True
        C.Item("41C").Cap1 = 2
        F.p_41C_PREMIO_ASISTENCIA_CC_FIN_(T, New CLS_PERIODO, C, Nothing, Nothing, Nothing)
        Assert.Equal(900.0, C.Item("40B").Total)
    End Sub

    ''' <summary>
    ''' CRYSTAL_SFO_028: a week given in two rows is paid once and a week with a row marked truncated is not paid;
    ''' fixed overtime whose exempt room 10, 17 and 18 already used up is all taxed, never a negative exempt; and a concept
    ''' 31 above the 16 daily bases leaves compensation 08A at 0, not negative.
    ''' </summary>
    <Fact>
    Public Sub CrystalSfo028OvertimePaysAWeekInTwoRowsOnceSkipsATruncatedWeekAndPaysNoNegativeAmounts()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_SFO_028
        Dim T As New CLS_TRABAJADORc With {.Clave = "9084", .SueldoDiario = 400, .Activo = True, .CategoriaFactor = "S"}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 10C 11 17 EX17 18 EX18 PGR1 EXEN", "10 10C 11 17 18", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 1})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 1})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
        F.p_10_HORAS_EXTRAS_(T, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)
        ' Week 1 alone, once for its two rows: 2 hours at 400 / 8 x 2, half of it exempt.
        Assert.Equal(2.0, C.Item("10").Cap1)
        Assert.Equal(200.0, C.Item("10").Total)
        Assert.Equal(100.0, C.Item("EX10").Total)

        Dim X As CLS_COLLECTION_CONCEPTOS = Conceptos("10 17 18 10C EX10 EXEN", "10 17 18 10C", "")
        X.Item("10").Exento = 600
        X.Item("10C").Capturado = True
        X.Item("10C").Cap1 = 7
        F.p_10C_HORAS_EXTRAS_FIJAS_(T, New CLS_PERIODO, X, Nothing)
        ' 7 units of 400 / 7 x 2, all taxable.
        Assert.Equal(800.0, X.Item("10C").Total, 6)
        Assert.Equal(0.0, X.Item("10C").Exento)
        Assert.Equal(800.0, X.Item("10C").Gravado, 6)
        Assert.Equal(0.0, X.Item("EX10").Total)

        Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("08A 31 PGR2", "08A 31", "")
        V.Item("31").Total = 6000
        F.p_08A_CompensacionCCT(T, New CLS_PERIODO, V, Nothing, Nothing, Nothing)
        Assert.Equal(0.0, V.Item("08A").Total)
        Assert.Equal(0.0, V.Item("PGR2").Total)
    End Sub

    ''' <summary>
    ''' CRYSTAL_SFO_028: without the year's accumulations, no premium, proportional or of the captured mode, exempts
    ''' nothing; a worker hired on 1 December takes the first year's row in January for the weekly vacations, the payroll
    ''' aguinaldo and the provisions (15 and 12 days a year, 25%, 15 days at 365); and the payroll aguinaldo exempts only
    ''' what the year's cap of 30 x 100 has left after 2,900 already exempt.
    ''' </summary>
    <Fact>
    Public Sub CrystalSfo028PremiumAndAguinaldoExemptNoMoreThanTheyPayAndTakeTheYearOfService()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_SFO_028
        Dim Z As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 PGR1 EXEN", "20 20A 21", "")
        F.p_21_PRIMA_VACACIONAL_PROPORCIONAL_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .f_pvaca = 25}, New CLS_PERIODO, Z, Nothing)
        F.p_21_PRIMA_VACACIONAL_CAPTURADA_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .f_pvaca = 25}, New CLS_PERIODO, Z, Nothing)
        Assert.Equal(0.0, Z.Item("21").Total)
        Assert.Equal(0.0, Z.Item("EX21").Total)
        Assert.Equal(0.0, Z.Item("21").Exento)
        Assert.Equal(0.0, Z.Item("EXEN").Total)

        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Previa As Object = Tablas.GetField("dbTIPOSINTEGRACION").GetValue(Nothing)
        Dim Tipos As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            Tipos.Columns.Add(columna)
        Next
        Tipos.Rows.Add("A", "1", 15, 12, 25)
        Tipos.Rows.Add("A", "2", 30, 14, 50)
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #12/1/2023#}
        Dim P As New CLS_PERIODO With {.FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#, .Categoria = "Q"}
        Try
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Tipos)
            Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM SEPD DPEND 20A 21 30 EX30 AGUI PVAC PROPV PGR2", "20A 21 30", "")
            V.Item("DNOM").Total = 15
            Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("EX30", "", "")
            A.Item("EX30").AcumuladoAnual = 2900
            F.p_20A_VacacionesProporcionNom(T, P, V)
            F.p_30_AGUINALDONOM_(T, P, V, A)
            F.c_AGUI_PROVISION_AGUINALDO_(T, P, V)
            F.c_PVAC_PROVISION_VACACIONES_(T, P, V)
            F.c_PROPV_PROVISION_PRIMA_VACACIONES_(T, P, V)
            Assert.Equal(180.0, V.Item("20A").Total, 2)
            Assert.Equal(225.0, V.Item("30").Total, 2)
            Assert.Equal(100.0, V.Item("30").Exento, 2)
            Assert.Equal(125.0, V.Item("30").Gravado, 2)
            Assert.Equal(100.0, V.Item("EX30").Total, 2)
            Assert.Equal(225.0, V.Item("AGUI").Total, 2)
            Assert.Equal(180.0, V.Item("PVAC").Total, 2)
            Assert.Equal(45.0, V.Item("PROPV").Total, 2)
        Finally
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Previa)
        End Try
    End Sub

    ''' <summary>
    ''' CRYSTAL_SFO_028: company 005's branch 005 pays its union dues at the month's end only; a captured IMSS amount
    ''' keeps out of the paid days; a trust worker's housing credit takes the 31st day (1500 / 30 x 16); company 006's
    ''' month-end vouchers prorate the DIASO days within (150 / 30 x 24); and the 2% payroll tax and the IETU base take
    ''' the listed keys whole, typed with spaces (2 is not 02).
    ''' </summary>
    <Fact>
    Public Sub CrystalSfo028ChargesDuesAtTheMonthsEndKeepsThePaidDaysAndMatchesWholeKeys()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim Antes As Object() = {gPARAMS02.CuotaSindicalMonto, gPARAMS02.PagoConfianza, gPARAMS02.Conceptos2pSn, gPARAMS02.ConceptosIETU}
        Try
            gPARAMS02.CuotaSindicalMonto = 200
            Dim F As New CLS_CRYSTAL_SFO_028
            Dim T As New CLS_TRABAJADORc With {.ClaveCompania = "005", .ClaveSucursal = "005", .CategoriaFactor = "S", .TipoTrabajador = "S", .SueldoDiario = 400}
            Dim U As CLS_COLLECTION_CONCEPTOS = Conceptos("58 DNOM DVAC DPEND", "", "58")
            F.d_58_CUOTA_SINDICAL_(T, New CLS_PERIODO, U, Conceptos("58", "", "58"))
            Assert.Equal(0.0, U.Item("58").Total)
            F.d_58_CUOTA_SINDICAL_(T, New CLS_PERIODO With {.MesFin = True}, U, Conceptos("58", "", "58"))
            Assert.Equal(200.0, U.Item("58").Total)

            Dim I As CLS_COLLECTION_CONCEPTOS = Conceptos("52 DAUS DINCAP DIASM DIAST DVIG DPEND DNOM", "", "52")
            I.Item("52").Capturado = True
            I.Item("52").Cap1 = 250
            I.Item("DNOM").Total = 15
            F.d_52_Imss(T, New CLS_PERIODO, I, Conceptos("DAUS DINCAP DIASM DIAST", "", ""), Nothing, Nothing, "N")
            Assert.Equal(250.0, I.Item("52").Total)
            Assert.Equal(15.0, I.Item("DNOM").Total)

            gPARAMS02.PagoConfianza = True
            Dim N As CLS_COLLECTION_CONCEPTOS = Conceptos("56 DNOM DVAC DIASC DPEND SEPD", "", "56")
            N.Item("DNOM").Total = 15
            F.d_56_CreditoInfonavit(New CLS_TRABAJADORc With {.CategoriaFactor = "C", .TipoCredito = 2, .ValorCredito = 1500},
                                    New CLS_PERIODO With {.Categoria = "QUINCENAL", .FechaInicial = #1/16/2024#, .MesFin = True}, N, Nothing, Nothing, Nothing)
            Assert.Equal(800.0, N.Item("56").Total, 6)

            Dim M As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG DVAC SEPD DPEND DAUS DIASO 45 EX49", "", "")
            M.Item("DVIG").AcumuladoMensual = 10
            M.Item("DIASO").AcumuladoMensual = 1
            M.Item("45").AcumuladoMensual = 100
            Dim W As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG DVAC SEPD DPEND DAUS DIASO 45 49 EX49 PSGR", "45 49", "")
            W.Item("DVIG").Total = 10
            W.Item("DIASO").Total = 1
            F.p_45_ValesDespensa(New CLS_TRABAJADORc With {.Clave = "1006", .ClaveCompania = "006", .CategoriaFactor = "S", .TipoFactor = ""},
                                 New CLS_PERIODO With {.FechaInicial = #4/16/2024#, .FechaFinal = #4/30/2024#, .MesFin = True}, W, M, Nothing, Nothing)
            Assert.Equal(120.0, W.Item("45").Total, 6)

            gPARAMS02.Conceptos2pSn = "01, 02,"
            gPARAMS02.ConceptosIETU = "01, 02"
            gPARAMS02._2PorcientoSobreNomina = 0.02
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("2%SN B2%N BIETU 02 2", "02 2", "")
            C.Item("02").Total = 1000
            C.Item("2").Total = 500
            F.c_DOS_POR_CIENTO_SN_(New CLS_TRABAJADORc With {.Clave = "1001"}, New CLS_PERIODO, C)
            Assert.Equal(1000.0, C.Item("B2%N").Total)
            Assert.Equal(20.0, C.Item("2%SN").Total, 6)
            Assert.Equal(1000.0, C.Item("BIETU").Total)
        Finally
            gPARAMS02.CuotaSindicalMonto = Antes(0)
            gPARAMS02.PagoConfianza = Antes(1)
            gPARAMS02.Conceptos2pSn = Antes(2)
            gPARAMS02.ConceptosIETU = Antes(3)
        End Try
    End Sub

    ''' <summary>
    ''' CRYSTAL_SFO_028's settlement (CLS_CRYSTAL_SFO_028_fin): the aguinaldo of a leave on 31 January 2024 runs
    ''' from 1 January of the leave year (15 / 365 x 31 at 365); one of just the year's cap (30 x 100) is all exempt; the
    ''' savings box pays the balance of its deduction 64; and a captured attendance bonus 41C (2 days at 365) adds to a
    ''' captured punctuality premium 40B of 300.
    ''' </summary>
    <Fact>
    Public Sub CrystalSfo028SettlementPaysTheLeaveYearsAguinaldoTheSavingsBoxAndBothPremiums()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_SFO_028_fin
        Dim T As New CLS_TRABAJADORc With {.Clave = "7784", .SueldoDiario = 365, .PrestacionAguinaldo = 15}
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 49Y", "30 49Y", "")
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, A, Conceptos("EX30", "", ""),
                                   New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = #1/1/2015#, .FechaBaja = #1/31/2024#})
        Assert.Equal(465.0, A.Item("30").Total, 6)
        Assert.Equal(465.0, A.Item("30").Exento, 6)

        Dim B As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30", "30", "")
        B.Item("30").Capturado = True
        B.Item("30").Cap1 = 3000
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, B, Conceptos("EX30", "", ""), New FINIQUITOS.CLS_FINIQUITO)
        Assert.Equal(3000.0, B.Item("30").Exento)
        Assert.Equal(3000.0, B.Item("EX30").Total)
        Assert.Equal(0.0, B.Item("30").Gravado)

        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
        F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, A, Nothing, S)
        Assert.Equal(1500.0, A.Item("49Y").Total)

        Dim P As CLS_COLLECTION_CONCEPTOS = Conceptos("40B 41C PGR1", "40B 41C", "")
        P.Item("40B").Capturado = True
        P.Item("40B").Cap1 = 300
        P.Item("41C").Capturado = True
        P.Item("41C").Cap1 = 2
        F.p_40B_PREMIO_PUNTUALIDAD_A_FIN_(T, New CLS_PERIODO, P, Nothing, Nothing, Nothing)
        F.p_41C_PREMIO_ASISTENCIA_CC_FIN_(T, New CLS_PERIODO, P, Nothing, Nothing, Nothing)
        Assert.Equal(730.0, P.Item("41C").Total)
        Assert.Equal(1030.0, P.Item("40B").Total)
    End Sub

    ''' <summary>
    ''' CRYSTAL_MELTANIA_CV: overtime given as two rows of one week is paid once (2 hours at 400 / 8 x 2, half of it
    ''' exempt) and a week with a truncated row is not paid; fixed overtime exempts nothing once 10, 17 and 18 hold the cap;
    ''' paid leave of 2 days at 400 is paid positive whether captured or counted; a zero proportional premium exempts
    ''' nothing; and company 005's branch 005 pays its union dues of 200 at month end only.
    ''' </summary>
    <Fact>
    Public Sub CrystalMeltaniaCvOvertimePaysAWeekInTwoRowsOncePaysLeaveExemptsNoPremiumAndChargesDuesAtTheMonthsEnd()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_MELTANIA_CV
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 10C 11 17 EX17 18 EX18 PGR1 EXEN", "10 10C 11 17 18", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 1})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 1})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
        F.p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)
        Assert.Equal(2.0, C.Item("10").Cap1)
        Assert.Equal(200.0, C.Item("10").Total)
        Assert.Equal(100.0, C.Item("EX10").Total)

        ' 7 captured fixed hours at 400 / 7 x 2 = 800; double hours already hold 600 of the cap of 500.
        Dim X As CLS_COLLECTION_CONCEPTOS = Conceptos("10 17 18 10C EX10 EXEN", "10 17 18 10C", "")
        X.Item("10").Exento = 600
        X.Item("10C").Capturado = True
        X.Item("10C").Cap1 = 7
        F.p_10C_HORAS_EXTRAS_FIJAS_(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO, X, Nothing)
        Assert.Equal(0.0, X.Item("10C").Exento)
        Assert.Equal(800.0, X.Item("10C").Gravado, 6)
        Assert.Equal(0.0, X.Item("EXEN").Total)

        For Each Capturado As Boolean In {True, False}
            Dim L As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC", "02I", "")
            L.Item("02I").Capturado = Capturado
            L.Item("02I").Cap1 = If(Capturado, 2, 0)
            L.Item("DIASC").Total = If(Capturado, 0, 2)
            F.p_02I_PermisoCSueldo(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO, L, Nothing, Nothing, Nothing)
            Assert.Equal(800.0, L.Item("02I").Total)
        Next

        Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 PGR1 EXEN", "20 20A 21", "")
        F.p_21_PRIMA_VACACIONAL_PROPORCIONAL_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .f_pvaca = 25}, New CLS_PERIODO, V, Nothing)
        Assert.Equal(0.0, V.Item("EX21").Total)
        Assert.Equal(0.0, V.Item("21").Gravado)

        Dim Antes As Double = gPARAMS02.CuotaSindicalMonto
        Try
            gPARAMS02.CuotaSindicalMonto = 200
            For Each MesFin As Boolean In {False, True}
                Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .CategoriaFactor = "S", .SueldoDiario = 300, .ClaveCompania = "005", .ClaveSucursal = "005", .TipoTrabajador = "S"}
                Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("58 DNOM DVAC DPEND", "", "58")
                D.Item("DNOM").Total = 15
                F.d_58_CUOTA_SINDICAL_(T, New CLS_PERIODO With {.MesFin = MesFin}, D, Conceptos("58", "", ""))
                Assert.Equal(If(MesFin, 200.0, 0.0), D.Item("58").Total)
            Next
        Finally
            gPARAMS02.CuotaSindicalMonto = Antes
        End Try
    End Sub

    ''' <summary>
    ''' CRYSTAL_MELTANIA_CV's settlement (CLS_CRYSTAL_MELTANIA_CV_fin): the aguinaldo of a leave on 31 January 2024
    ''' runs from 1 January of the leave year (15 / 365 x 31 at 365); an aguinaldo of exactly the 3,000 the cap leaves is
    ''' wholly exempt; a captured 41C adds to a captured 40B; and the savings box pays the balance of its deduction 64.
    ''' </summary>
    <Fact>
    Public Sub CrystalMeltaniaCvSettlementPaysTheLeaveYearsAguinaldoExemptsItAtTheCapAndPaysTheSavingsBox()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_MELTANIA_CV_fin
        Dim T As New CLS_TRABAJADORc With {.Clave = "7778", .SueldoDiario = 365, .PrestacionAguinaldo = 15}
        Dim Baja As New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = #1/1/2015#, .FechaBaja = #1/31/2024#}
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 49Y 40B 41C PGR1", "30 49Y 40B 41C", "")
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, A, Conceptos("EX30", "", ""), Baja)
        Assert.Equal(465.0, A.Item("30").Total, 6)

        Dim B As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30", "30", "")
        B.Item("30").Capturado = True
        B.Item("30").Cap1 = 3000
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, B, Conceptos("EX30", "", ""), Baja)
        Assert.Equal(3000.0, B.Item("EX30").Total)
        Assert.Equal(0.0, B.Item("30").Gravado)

        A.Item("40B").Capturado = True
        A.Item("40B").Cap1 = 100
        A.Item("41C").Capturado = True
        A.Item("41C").Cap1 = 1
        F.p_40B_PREMIO_PUNTUALIDAD_A_FIN_(T, New CLS_PERIODO, A, Nothing, Nothing, Nothing)
        F.p_41C_PREMIO_ASISTENCIA_CC_FIN_(T, New CLS_PERIODO, A, Nothing, Nothing, Nothing)
        Assert.Equal(465.0, A.Item("40B").Total)

        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
        F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, A, Nothing, S)
        Assert.Equal(1500.0, A.Item("49Y").Total)
    End Sub

    ''' <summary>
    ''' CRYSTAL_NORVALIX_032: overtime pays a week given in two rows once (6 hours at 400 / 8 x 2, half of it
    ''' exempt) and skips a week whose first row is truncated; paid leave pays its days, captured (1) or counted (2), at
    ''' 400; and the 2%, IETU and social-welfare lists take their keys whole, typed with spaces (2 is not 02, 5 is not 45).
    ''' </summary>
    <Fact>
    Public Sub CrystalNorvalix032OvertimePaysAWeekInTwoRowsOncePaysLeaveAndMatchesWholeKeys()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_NORVALIX_032
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 10C 11 17 EX17 18 EX18 PGR1 EXEN", "10 10C 11 17 18", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
        F.p_10_HORAS_EXTRAS_(T, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)
        Assert.Equal(6.0, C.Item("10").Cap1)
        Assert.Equal(600.0, C.Item("10").Total)
        Assert.Equal(300.0, C.Item("EX10").Total)

        For Each Capturado As Boolean In {True, False}
            Dim L As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC", "02I", "")
            L.Item("02I").Capturado = Capturado
            L.Item("02I").Cap1 = 1
            L.Item("DIASC").Total = 2
            F.p_02I_PermisoCSueldo(T, New CLS_PERIODO, L, Nothing, Nothing, Nothing)
            Assert.Equal(If(Capturado, 400.0, 800.0), L.Item("02I").Total)
        Next

        Dim Antes As Object() = {gPARAMS02.Conceptos2pSn, gPARAMS02.ConceptosIETU, gPARAMS02.ConceptosPrevisionSocial, gPARAMS02._2PorcientoSobreNomina}
        Try
            gPARAMS02.Conceptos2pSn = "01, 02,"
            gPARAMS02.ConceptosIETU = "01, 02"
            gPARAMS02.ConceptosPrevisionSocial = "27, 45,"
            gPARAMS02._2PorcientoSobreNomina = 0.02
            Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("2%SN B2%N BIETU 02 2", "02 2", "")
            D.Item("02").Total = 1000
            D.Item("2").Total = 500
            F.c_DOS_POR_CIENTO_SN_(T, New CLS_PERIODO, D)
            Assert.Equal(1000.0, D.Item("B2%N").Total)
            Assert.Equal(20.0, D.Item("2%SN").Total, 6)
            Assert.Equal(1000.0, D.Item("BIETU").Total)
            Dim W As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM DPEND 45 5 49 EX49", "45 5", "")
            W.Item("DNOM").Total = 5
            W.Item("45").Total = 1000
            W.Item("5").Total = 300
            F.c_49_PREVISION_SOCIAL_(T, New CLS_PERIODO, W)
            Assert.Equal(1000.0, W.Item("49").Total)
        Finally
            gPARAMS02.Conceptos2pSn = Antes(0)
            gPARAMS02.ConceptosIETU = Antes(1)
            gPARAMS02.ConceptosPrevisionSocial = Antes(2)
            gPARAMS02._2PorcientoSobreNomina = Antes(3)
        End Try
    End Sub

    ''' <summary>
    ''' CRYSTAL_NORVALIX_032: without the year's accumulations, an anniversary premium under its cap (15 minimum
    ''' wages of 100) is exempt as it is and one above it only up to the cap, and no premium, proportional or captured,
    ''' exempts nothing; and a worker hired on 1 December is in his first year in January, so the proportional vacations
    ''' and the aguinaldo, vacation and premium provisions take his factor's first row (15 / 12 days, 25%) over 15 days at 365.
    ''' </summary>
    <Fact>
    Public Sub CrystalNorvalix032PremiumsExemptNoMoreThanTheyPayAndProvisionsTakeTheYearOfService()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        gPARAMS02.Frecuencia_PrimaVac = "PA"
        Dim F As New CLS_CRYSTAL_NORVALIX_032
        Dim P As New CLS_PERIODO With {.FechaInicial = #3/1/2024#, .FechaFinal = #3/15/2024#, .Ejercicio = 2024, .IsBisiesto = True}
        For Each Caso As Double() In {New Double() {400, 1200, 1200}, New Double() {1000, 3000, 1500}}
            Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
            Dim T As New CLS_TRABAJADORc With {.ClaveCompania = "001", .CategoriaFactor = "S", .FechaIngreso = #3/3/2020#, .SueldoDiario = Caso(0), .f_vaca = 12, .f_pvaca = 25}
            F.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(T, P, V, Nothing)
            Assert.Equal(Caso(1), V.Item("21").Total)
            Assert.Equal(Caso(2), V.Item("21").Exento)
            Assert.Equal(Caso(1) - Caso(2), V.Item("21").Gravado)
        Next
        Dim Z As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 PGR1 EXEN", "20 20A 21", "")
        F.p_21_PRIMA_VACACIONAL_PROPORCIONAL_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .f_pvaca = 25}, P, Z, Nothing)
        Assert.Equal(0.0, Z.Item("EX21").Total)
        Assert.Equal(0.0, Z.Item("21").Gravado)
        Dim K As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
        F.p_21_PRIMA_VACACIONAL_CAPTURADA_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .f_pvaca = 25}, P, K, Nothing)
        Assert.Equal(0.0, K.Item("EX21").Total)
        Assert.Equal(0.0, K.Item("21").Gravado)

        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Previa As Object = Tablas.GetField("dbTIPOSINTEGRACION").GetValue(Nothing)
        Dim Tipos As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            Tipos.Columns.Add(columna)
        Next
        Tipos.Rows.Add("A", "1", 15, 12, 25)
        Tipos.Rows.Add("A", "2", 30, 14, 50)
        Dim A As New CLS_TRABAJADORc With {.Clave = "1001", .ClaveCompania = "001", .SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #12/1/2023#}
        Dim S As New CLS_PERIODO With {.Categoria = "SEMANAL", .FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#}
        Try
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Tipos)
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM DPEND AGUI PVAC PROPV 20A 21", "20A 21", "")
            C.Item("DNOM").Total = 15
            F.p_20A_VacacionesProporcionNom(A, S, C)
            F.c_AGUI_PROVISION_AGUINALDO_(A, S, C)
            F.c_PVAC_PROVISION_VACACIONES_(A, S, C)
            F.c_PROPV_PROVISION_PRIMA_VACACIONES_(A, S, C)
            Assert.Equal(180.0, C.Item("20A").Total, 2)
            Assert.Equal(225.0, C.Item("AGUI").Total, 2)
            Assert.Equal(180.0, C.Item("PVAC").Total, 2)
            Assert.Equal(45.0, C.Item("PROPV").Total, 2)
        Finally
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Previa)
        End Try
    End Sub

    ''' <summary>
    ''' CRYSTAL_NORVALIX_032's settlement (CLS_CRYSTAL_NORVALIX_032_fin): the aguinaldo of a leave on 31 January 2024
    ''' runs from 1 January of the leave year (15 / 365 x 31 at 365); the indemnity takes its 3 months (90 days), not the 5
    ''' of seniority; the savings box pays the balance of its deduction 64; and a captured 41C (2 days) adds to a captured 40B.
    ''' </summary>
    <Fact>
    Public Sub CrystalNorvalix032SettlementPaysTheLeaveYearsAguinaldoTheIndemnityMonthsTheSavingsBoxAndBoth40BAnd41C()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_NORVALIX_032_fin
        Dim T As New CLS_TRABAJADORc With {.Clave = "7778", .SueldoDiario = 365, .PrestacionAguinaldo = 15}
        Dim N As New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = #1/1/2015#, .FechaBaja = #1/31/2024#, .IndemnizacionMeses = 3, .AntiguedadMeses = 5}
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 32 49Y 40B 41C PGR1", "30 32 49Y 40B 41C", "")
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, A, Conceptos("EX30", "", ""), N)
        Assert.Equal(465.0, A.Item("30").Total, 6)
        F.p_32_Indemnizacion(T, New CLS_PERIODO, A, N)
        Assert.Equal(90.0, A.Item("32").Cap1)
        Assert.Equal(32850.0, A.Item("32").Total, 6)

        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
        F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, A, Nothing, S)
        Assert.Equal(1500.0, A.Item("49Y").Total)

        A.Item("40B").Capturado = True
        A.Item("40B").Cap1 = 300
        A.Item("41C").Capturado = True
        A.Item("41C").Cap1 = 2
        F.p_40B_PREMIO_PUNTUALIDAD_A_FIN_(T, New CLS_PERIODO, A, Nothing, Nothing, Nothing)
        F.p_41C_PREMIO_ASISTENCIA_CC_FIN_(T, New CLS_PERIODO, A, Nothing, Nothing, Nothing)
        Assert.Equal(730.0, A.Item("41C").Total)
        Assert.Equal(1030.0, A.Item("40B").Total)
    End Sub

    ''' <summary>
    ''' CRYSTAL_VTA_030: overtime skips a week whose first row is truncated and pays a week given in two rows once;
    ''' in that week 8 double hours at 200 exempt 200 of the 5 x 100 cap, and a rest day worked then exempts its own half,
    ''' 200, not the 300 the cap has left; and fixed overtime whose exempt room 10, 17 and 18 already used up is all taxed,
    ''' never a negative exempt.
    ''' </summary>
    <Fact>
    Public Sub CrystalVta030OvertimePaysAWeekInTwoRowsOnceSkipsATruncatedWeekAndExemptsTheRestDaysOwnShare()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_VTA_030
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 10C 11 17 EX17 18 EX18 PGR1 EXEN", "10 10C 11 17 18", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 4})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 4, .DescansoActuales = 1})
        F.p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 200}, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)
        ' Week 2 alone: 8 hours at 200 / 8 x 2 = 400, half exempt; the rest day 200 x 2 = 400, half exempt.
        Assert.Equal(8.0, C.Item("10").Cap1)
        Assert.Equal(400.0, C.Item("10").Total)
        Assert.Equal(200.0, C.Item("EX10").Total)
        Assert.Equal(400.0, C.Item("18").Total)
        Assert.Equal(200.0, C.Item("18").Exento)
        Assert.Equal(200.0, C.Item("EX18").Total)

        Dim X As CLS_COLLECTION_CONCEPTOS = Conceptos("10 17 18 10C EX10 EXEN", "10 17 18 10C", "")
        X.Item("10").Exento = 600
        X.Item("10C").Capturado = True
        X.Item("10C").Cap1 = 3
        F.p_10C_HORAS_EXTRAS_FIJAS_(New CLS_TRABAJADORc With {.SueldoDiario = 700}, New CLS_PERIODO, X, Nothing)
        ' 3 units of 700 / 7 x 2, all taxable.
        Assert.Equal(600.0, X.Item("10C").Total, 6)
        Assert.Equal(0.0, X.Item("10C").Exento)
        Assert.Equal(600.0, X.Item("10C").Gravado, 6)
        Assert.Equal(0.0, X.Item("EX10").Total)
    End Sub

    ''' <summary>
    ''' CRYSTAL_VTA_030: without the year's accumulations, an anniversary premium under its cap (15 minimum wages of
    ''' 100) is exempt as it is, one above it only up to the cap, and a 12.5% premium keeps its half; a captured premium of
    ''' 2000 is split at the cap; a proportional or captured-mode premium of nothing exempts nothing; and a worker hired on
    ''' 1 December is in his first year in January, so the weekly vacations and aguinaldo and their provisions take his
    ''' factor's first row (12
    ''' and 15 days a year over 15 days at 365).
    ''' </summary>
    <Fact>
    Public Sub CrystalVta030PremiumsExemptNoMoreThanTheyPayAndTheWeeklyAccrualsTakeTheYearOfService()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_VTA_030
        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Previa As Object = Tablas.GetField("dbTIPOSINTEGRACION").GetValue(Nothing)
        Dim Antes As Object = gPARAMS02.Frecuencia_PrimaVac
        Dim Tipos As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            Tipos.Columns.Add(columna)
        Next
        Tipos.Rows.Add("A", "1", 15, 12, 25)
        Tipos.Rows.Add("A", "2", 30, 14, 50)
        Try
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Tipos)
            gPARAMS02.Frecuencia_PrimaVac = "PA"
            Dim P As New CLS_PERIODO With {.FechaInicial = #3/1/2024#, .FechaFinal = #3/15/2024#, .Ejercicio = 2024, .IsBisiesto = True}
            For Each Caso As Double() In {New Double() {400, 25, 1200, 1200}, New Double() {1000, 25, 3000, 1500}, New Double() {400, 12.5, 600, 600}}
                Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
                Dim T As New CLS_TRABAJADORc With {.TipoTrabajador = "A", .FechaIngreso = #3/3/2020#, .SueldoDiario = Caso(0), .f_vaca = 12, .f_pvaca = Caso(1)}
                F.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(T, P, V, Nothing)
                Assert.Equal(Caso(2), V.Item("21").Total, 6)
                Assert.Equal(Caso(3), V.Item("21").Exento, 6)
                Assert.Equal(Caso(2) - Caso(3), V.Item("21").Gravado, 6)
            Next

            Dim K As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
            K.Item("21").Capturado = True
            K.Item("21").Cap2 = 2000
            F.p_21_PRIMA_VACACIONAL_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .f_pvaca = 25}, P, K, Nothing)
            Assert.Equal(1500.0, K.Item("21").Exento)
            Assert.Equal(500.0, K.Item("21").Gravado)

            Dim Z As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 PGR1 EXEN", "20 20A 21", "")
            F.p_21_PRIMA_VACACIONAL_PROPORCIONAL_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .f_pvaca = 25}, P, Z, Nothing)
            F.p_21_PRIMA_VACACIONAL_CAPTURADA_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .f_pvaca = 25}, P, Z, Nothing)
            Assert.Equal(0.0, Z.Item("21").Total)
            Assert.Equal(0.0, Z.Item("EX21").Total)
            Assert.Equal(0.0, Z.Item("21").Exento)
            Assert.Equal(0.0, Z.Item("EXEN").Total)

            Dim A As New CLS_TRABAJADORc With {.Clave = "1001", .ClaveCompania = "001", .SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #12/1/2023#}
            Dim S As New CLS_PERIODO With {.Categoria = "SEMANAL", .FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM DPEND AGUI PVAC PROPV 20A 21 30 EX30", "20A 21 30", "")
            C.Item("DNOM").Total = 15
            F.p_20A_VacacionesProporcionNom(A, S, C)
            F.p_30_AGUINALDONOM_(A, S, C, Conceptos("EX30", "", ""))
            F.c_AGUI_PROVISION_AGUINALDO_(A, S, C)
            F.c_PVAC_PROVISION_VACACIONES_(A, S, C)
            F.c_PROPV_PROVISION_PRIMA_VACACIONES_(A, S, C)
            Assert.Equal(180.0, C.Item("20A").Total, 2)
            Assert.Equal(225.0, C.Item("30").Total, 2)
            Assert.Equal(225.0, C.Item("AGUI").Total, 2)
            Assert.Equal(180.0, C.Item("PVAC").Total, 2)
            Assert.Equal(45.0, C.Item("PROPV").Total, 2)
        Finally
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Previa)
            gPARAMS02.Frecuencia_PrimaVac = Antes
        End Try
    End Sub

    ''' <summary>
    ''' CRYSTAL_VTA_030: the 2% and IETU lists and the social-welfare list take their keys whole, typed with spaces
    ''' (2 is not 02, 9 is not 19), and the social welfare (49) exempts no more than 15 days of the minimum wage of 100;
    ''' the executive pay's excluded departments and positions are taken whole, so department 1 is paid beside "10, 11";
    ''' and the company's fund liquidation (43A) is its own balance 54A less half of 71.
    ''' </summary>
    <Fact>
    Public Sub CrystalVta030MatchesWholeKeysCapsTheSocialWelfareAndLiquidatesTheCompanysFund()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_VTA_030
        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Extras As Object = Tablas.GetField("gdtDATOsEXTRAS").GetValue(Nothing)
        Dim Antes As Object() = {gPARAMS02.Conceptos2pSn, gPARAMS02.ConceptosIETU, gPARAMS02.ConceptosPrevisionSocial, gPARAMS02.NoPagaFondoDepto, gPARAMS02.NoPagaFondoPuesto}
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .ClaveCompania = "001", .SueldoDiario = 365, .ClaveDepartamento = "1", .ClavePuesto = "1"}
        Try
            gPARAMS02.Conceptos2pSn = "01, 02,"
            gPARAMS02.ConceptosIETU = "01, 02"
            gPARAMS02._2PorcientoSobreNomina = 0.02
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("2%SN B2%N BIETU 02 2", "02 2", "")
            C.Item("02").Total = 1000
            C.Item("2").Total = 500
            F.c_DOS_POR_CIENTO_SN_(T, New CLS_PERIODO, C)
            Assert.Equal(1000.0, C.Item("B2%N").Total)
            Assert.Equal(20.0, C.Item("2%SN").Total, 6)
            Assert.Equal(1000.0, C.Item("BIETU").Total)

            gPARAMS02.ConceptosPrevisionSocial = "19, 45,"
            Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM DPEND 49 EX49 9 45", "9 45", "")
            V.Item("DNOM").Total = 15
            V.Item("9").Total = 300
            V.Item("45").Total = 2000
            F.c_49_PREVISION_SOCIAL_(T, New CLS_PERIODO, V)
            Assert.Equal(2000.0, V.Item("49").Total)
            Assert.Equal(1500.0, V.Item("EX49").Total)

            Dim extra As New DataTable
            extra.Columns.Add("CLAVE_TRABAJADOR")
            extra.Columns.Add("COMP_EJECUTIVA", GetType(Boolean))
            extra.Rows.Add("1001", True)
            Tablas.GetField("gdtDATOsEXTRAS").SetValue(Nothing, extra)
            gPARAMS02.NoPagaFondoDepto = "10, 11"
            gPARAMS02.NoPagaFondoPuesto = "10, 11"
            Dim E As CLS_COLLECTION_CONCEPTOS = Conceptos("13 DVIG DVAC SEPD DIASC DPEND DAUS DIASO", "13", "")
            E.Item("DVIG").Total = 15
            F.p_13_COMPENSACION_EJECUTIVA_(T, New CLS_PERIODO, E, Nothing, Nothing, Nothing)
            ' 365 x 0.13 x 15 days, under the cap of 1.3 wages of 100 a day (1950).
            Assert.Equal(711.75, E.Item("13").Total, 6)
        Finally
            Tablas.GetField("gdtDATOsEXTRAS").SetValue(Nothing, Extras)
            gPARAMS02.Conceptos2pSn = Antes(0)
            gPARAMS02.ConceptosIETU = Antes(1)
            gPARAMS02.ConceptosPrevisionSocial = Antes(2)
            gPARAMS02.NoPagaFondoDepto = Antes(3)
            gPARAMS02.NoPagaFondoPuesto = Antes(4)
        End Try

        Dim K As CLS_COLLECTION_CONCEPTOS = Conceptos("43A 54 54A 71", "43A", "")
        K.Item("54").AcumuladoAnual = 3000
        K.Item("54A").AcumuladoAnual = 1000
        K.Item("71").Total = 200
        F.p_43A_LiquidacionFondoAhorroEmpresa(T, New CLS_PERIODO, K, Nothing, Nothing, Nothing)
        Assert.Equal(900.0, K.Item("43A").Total)
    End Sub

    ''' <summary>
    ''' CRYSTAL_VTA_030: a worker with no payroll days in the period is withheld no tax, subsidy or credit, not a
    ''' figure that is not a number.
    ''' </summary>
    <Fact>
    Public Sub CrystalVta030WithholdsNothingForNoDays()
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM DPEND PGR1 IMP1 SUBS SUBN CRED 51 51A", "", "51")
        C.Item("PGR1").Total = 1000
        Call New CLS_CRYSTAL_VTA_030().d_51_ISPT_SA_(New CLS_TRABAJADORc With {.Clave = "1001"}, New CLS_PERIODO, C)
        For Each clave As String In {"IMP1", "SUBS", "CRED", "51", "51A"}
            Assert.Equal(0.0, C.Item(clave).Total)
        Next
    End Sub

    ''' <summary>
    ''' CRYSTAL_TORTANOR: overtime pays a week given in two rows once (6 hours at 400 / 8 x 2, half of it exempt) and
    ''' skips a week whose first row is truncated; in a fortnight's week 2 rest days worked exempt the 5 x 100 cap once, not
    ''' once per row; paid leave pays its days, captured (1) or counted (2), at 400; and the 2%, IETU and social-welfare
    ''' lists take their keys whole, typed with spaces (2 is not 12 or 02, 5 is not 45).
    ''' </summary>
    <Fact>
    Public Sub CrystalTortanorOvertimePaysAWeekInTwoRowsOncePaysLeaveAndMatchesWholeKeys()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_TORTANOR
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 10C 11 17 EX17 18 EX18 PGR1 EXEN", "10 10C 11 17 18", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3, .DescansoActuales = 2})
        F.p_10_HORAS_EXTRAS_(T, New CLS_PERIODO With {.Categoria = "QUINCENAL"}, C, H)
        Assert.Equal(6.0, C.Item("10").Cap1)
        Assert.Equal(600.0, C.Item("10").Total)
        Assert.Equal(300.0, C.Item("EX10").Total)
        ' 2 rest days at 400 x 2 = 1600, half of it above the 500 cap.
        Assert.Equal(1600.0, C.Item("18").Total)
        Assert.Equal(500.0, C.Item("EX18").Total)

        For Each Capturado As Boolean In {True, False}
            Dim L As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC", "02I", "")
            L.Item("02I").Capturado = Capturado
            L.Item("02I").Cap1 = 1
            L.Item("DIASC").Total = 2
            F.p_02I_PermisoCSueldo(T, New CLS_PERIODO, L, Nothing, Nothing, Nothing)
            Assert.Equal(If(Capturado, 400.0, 800.0), L.Item("02I").Total)
        Next

        Dim Antes As Object() = {gPARAMS02.Conceptos2pSn, gPARAMS02.ConceptosIETU, gPARAMS02.ConceptosPrevisionSocial, gPARAMS02._2PorcientoSobreNomina}
        Try
            gPARAMS02.Conceptos2pSn = "01, 12,"
            gPARAMS02.ConceptosIETU = "01, 02"
            gPARAMS02.ConceptosPrevisionSocial = "27, 45,"
            gPARAMS02._2PorcientoSobreNomina = 0.02
            Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("2%SN B2%N BIETU 02 2 12", "02 2 12", "")
            D.Item("02").Total = 1000
            D.Item("2").Total = 500
            D.Item("12").Total = 300
            F.c_DOS_POR_CIENTO_SN_(T, New CLS_PERIODO, D)
            Assert.Equal(300.0, D.Item("B2%N").Total)
            Assert.Equal(6.0, D.Item("2%SN").Total, 6)
            Assert.Equal(1000.0, D.Item("BIETU").Total)
            Dim W As CLS_COLLECTION_CONCEPTOS = Conceptos("45 5 49 EX49", "45 5", "")
            W.Item("45").Total = 1000
            W.Item("5").Total = 300
            F.c_49_PREVISION_SOCIAL_(T, New CLS_PERIODO, W)
            Assert.Equal(1000.0, W.Item("49").Total)
        Finally
            gPARAMS02.Conceptos2pSn = Antes(0)
            gPARAMS02.ConceptosIETU = Antes(1)
            gPARAMS02.ConceptosPrevisionSocial = Antes(2)
            gPARAMS02._2PorcientoSobreNomina = Antes(3)
        End Try
    End Sub

    ''' <summary>
    ''' CRYSTAL_TORTANOR: without the year's accumulations, an anniversary premium under its cap (15 minimum wages of
    ''' 100) is exempt as it is and one above it only up to the cap, and no premium, proportional or captured, exempts
    ''' nothing; and a worker hired on 1 December is in his first year in January, so the aguinaldo, vacation and premium
    ''' provisions take his factor's first row (15 / 12 days, 25%) over 15 days at 365.
    ''' </summary>
    <Fact>
    Public Sub CrystalTortanorPremiumsExemptNoMoreThanTheyPayAndProvisionsTakeTheYearOfService()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        gPARAMS02.Frecuencia_PrimaVac = "PA"
        Dim F As New CLS_CRYSTAL_TORTANOR
        Dim P As New CLS_PERIODO With {.FechaInicial = #3/1/2024#, .FechaFinal = #3/15/2024#, .Ejercicio = 2024, .IsBisiesto = True}
        For Each Caso As Double() In {New Double() {400, 1200, 1200}, New Double() {1000, 3000, 1500}}
            Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
            Dim T As New CLS_TRABAJADORc With {.FechaIngreso = #3/3/2020#, .SueldoDiario = Caso(0), .f_vaca = 12, .f_pvaca = 25}
            F.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(T, P, V, Nothing)
            Assert.Equal(Caso(1), V.Item("21").Total)
            Assert.Equal(Caso(2), V.Item("21").Exento)
            Assert.Equal(Caso(1) - Caso(2), V.Item("21").Gravado)
        Next
        Dim Z As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 PGR1 EXEN", "20 20A 21", "")
        F.p_21_PRIMA_VACACIONAL_PROPORCIONAL_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .f_pvaca = 25}, P, Z, Nothing)
        Assert.Equal(0.0, Z.Item("EX21").Total)
        Assert.Equal(0.0, Z.Item("21").Gravado)
        Dim K As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
        F.p_21_PRIMA_VACACIONAL_CAPTURADA_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .f_pvaca = 25}, P, K, Nothing)
        Assert.Equal(0.0, K.Item("EX21").Total)
        Assert.Equal(0.0, K.Item("21").Gravado)

        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Previa As Object = Tablas.GetField("dbTIPOSINTEGRACION").GetValue(Nothing)
        Dim Tipos As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            Tipos.Columns.Add(columna)
        Next
        Tipos.Rows.Add("A", "1", 15, 12, 25)
        Tipos.Rows.Add("A", "2", 30, 14, 50)
        Dim A As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #12/1/2023#}
        Dim S As New CLS_PERIODO With {.Categoria = "SEMANAL", .FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#}
        Try
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Tipos)
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM DPEND SEPD AGUI PVAC PROPV", "", "")
            C.Item("DNOM").Total = 15
            F.c_AGUI_PROVISION_AGUINALDO_(A, S, C)
            F.c_PVAC_PROVISION_VACACIONES_(A, S, C)
            F.c_PROPV_PROVISION_PRIMA_VACACIONES_(A, S, C)
            Assert.Equal(225.0, C.Item("AGUI").Total, 2)
            Assert.Equal(180.0, C.Item("PVAC").Total, 2)
            Assert.Equal(45.0, C.Item("PROPV").Total, 2)
        Finally
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Previa)
        End Try
    End Sub

    ''' <summary>
    ''' CRYSTAL_TORTANOR's settlement (CLS_CRYSTAL_TORTANOR_fin): the aguinaldo of a leave on 31 January 2024 runs
    ''' from 1 January of the leave year (15 / 365 x 31 at 365), and one equal to the year's exempt (30 minimum wages of
    ''' 100) is wholly exempt; the indemnity takes its 3 months (90 days), not the 5 of seniority, at the wage or, for F05,
    ''' at Cap3; and the savings box pays the balance of its deduction 64.
    ''' </summary>
    <Fact>
    Public Sub CrystalTortanorSettlementPaysTheLeaveYearsAguinaldoTheIndemnityMonthsAndTheSavingsBox()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_TORTANOR_fin
        Dim T As New CLS_TRABAJADORc With {.Clave = "7780", .SueldoDiario = 365, .PrestacionAguinaldo = 15}
        Dim N As New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = #1/1/2015#, .FechaBaja = #1/31/2024#, .IndemnizacionMeses = 3, .AntiguedadMeses = 5}
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 32 49Y", "30 32 49Y", "")
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, A, Conceptos("EX30", "", ""), N)
        Assert.Equal(465.0, A.Item("30").Total, 6)
        Dim G As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30", "30", "")
        G.Item("30").Capturado = True
        G.Item("30").Cap2 = 3000
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, G, Conceptos("EX30", "", ""), N)
        Assert.Equal(3000.0, G.Item("30").Exento)
        Assert.Equal(0.0, G.Item("30").Gravado)
        Assert.Equal(3000.0, G.Item("EX30").Total)

        F.p_32_Indemnizacion(T, New CLS_PERIODO, A, N)
        Assert.Equal(90.0, A.Item("32").Cap1)
        Assert.Equal(32850.0, A.Item("32").Total, 6)
        N.ClaveFiniquito = "F05"
        A.Item("32").Cap3 = 400
        F.p_32_Indemnizacion(T, New CLS_PERIODO, A, N)
        Assert.Equal(36000.0, A.Item("32").Total, 6)

        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
        F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, A, Nothing, S)
        Assert.Equal(1500.0, A.Item("49Y").Total)
    End Sub

    ''' <summary>
    ''' CRYSTAL_SFO_504: overtime given as two rows of one week is paid once (2 hours at 400 / 8 x 2, half of it
    ''' exempt) and a week with a truncated row is not paid; fixed overtime whose exempt room 10 already used up is all
    ''' taxed; and a PTU of 6,000 over the minimum of 16 wages of 100 tops up no compensation.
    ''' </summary>
    <Fact>
    Public Sub CrystalSfo504OvertimePaysAWeekInTwoRowsOnceSkipsATruncatedWeekAndTopsUpNothingPastTheMinimum()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_SFO_504
        Dim T As New CLS_TRABAJADORc With {.Clave = "9086", .SueldoDiario = 400, .Activo = True, .CategoriaFactor = "S"}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 10C 11 17 EX17 18 EX18 PGR1 EXEN", "10 10C 11 17 18", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 1})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 1})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
        F.p_10_HORAS_EXTRAS_(T, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)
        Assert.Equal(2.0, C.Item("10").Cap1)
        Assert.Equal(200.0, C.Item("10").Total)
        Assert.Equal(100.0, C.Item("EX10").Total)

        Dim X As CLS_COLLECTION_CONCEPTOS = Conceptos("10 17 18 10C EX10 EXEN", "10 17 18 10C", "")
        X.Item("10").Exento = 600
        X.Item("10C").Capturado = True
        X.Item("10C").Cap1 = 7
        F.p_10C_HORAS_EXTRAS_FIJAS_(T, New CLS_PERIODO, X, Nothing)
        Assert.Equal(800.0, X.Item("10C").Total, 6)
        Assert.Equal(0.0, X.Item("10C").Exento)
        Assert.Equal(800.0, X.Item("10C").Gravado, 6)

        Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("08A 31 PGR2", "08A 31", "")
        V.Item("31").Total = 6000
        F.p_08A_CompensacionCCT(T, New CLS_PERIODO, V, Nothing, Nothing, Nothing)
        Assert.Equal(0.0, V.Item("08A").Total)
        Assert.Equal(0.0, V.Item("PGR2").Total)
    End Sub

    ''' <summary>
    ''' CRYSTAL_SFO_504: without the year's accumulations, an anniversary premium under its cap (15 wages of 100)
    ''' is exempt as it is and one above it only up to the cap, and a proportional or captured-mode premium of nothing
    ''' exempts nothing; and a worker hired on 1 December is in his first year in January, so the weekly vacations and
    ''' aguinaldo and the provisions take his factor's first row (15 and 12 days a year over 15 days at 365, 25%).
    ''' </summary>
    <Fact>
    Public Sub CrystalSfo504PremiumsExemptNoMoreThanTheyPayAndTheAccrualsTakeTheYearOfService()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim Antes As Object = gPARAMS02.Frecuencia_PrimaVac
        Dim F As New CLS_CRYSTAL_SFO_504
        Dim P As New CLS_PERIODO With {.FechaInicial = #3/1/2024#, .FechaFinal = #3/15/2024#, .Ejercicio = 2024, .IsBisiesto = True}
        Try
            gPARAMS02.Frecuencia_PrimaVac = "PA"
            For Each Caso As Double() In {New Double() {400, 1200, 1200}, New Double() {1000, 3000, 1500}}
                Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
                Dim T As New CLS_TRABAJADORc With {.ClaveCompania = "001", .CategoriaFactor = "S", .FechaIngreso = #3/3/2020#, .SueldoDiario = Caso(0), .f_vaca = 12, .f_pvaca = 25}
                F.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(T, P, V, Nothing)
                Assert.Equal(Caso(1), V.Item("21").Total)
                Assert.Equal(Caso(2), V.Item("21").Exento)
                Assert.Equal(Caso(1) - Caso(2), V.Item("21").Gravado)
            Next
        Finally
            gPARAMS02.Frecuencia_PrimaVac = Antes
        End Try
        Dim Z As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 PGR1 EXEN", "20 20A 21", "")
        F.p_21_PRIMA_VACACIONAL_PROPORCIONAL_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .f_pvaca = 25}, P, Z, Nothing)
        Assert.Equal(0.0, Z.Item("EX21").Total)
        Assert.Equal(0.0, Z.Item("21").Gravado)
        Dim K As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
        F.p_21_PRIMA_VACACIONAL_CAPTURADA_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .f_pvaca = 25}, P, K, Nothing)
        Assert.Equal(0.0, K.Item("EX21").Total)
        Assert.Equal(0.0, K.Item("EXEN").Total)

        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Previa As Object = Tablas.GetField("dbTIPOSINTEGRACION").GetValue(Nothing)
        Dim Tipos As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            Tipos.Columns.Add(columna)
        Next
        Tipos.Rows.Add("A", "1", 15, 12, 25)
        Tipos.Rows.Add("A", "2", 30, 14, 50)
        Dim A As New CLS_TRABAJADORc With {.Clave = "1001", .ClaveCompania = "001", .SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #12/1/2023#}
        Dim S As New CLS_PERIODO With {.Categoria = "SEMANAL", .FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#}
        Try
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Tipos)
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM DPEND AGUI PVAC PROPV 20A 21 30 EX30", "20A 21 30", "")
            C.Item("DNOM").Total = 15
            F.p_20A_VacacionesProporcionNom(A, S, C)
            F.p_30_AGUINALDONOM_(A, S, C, Conceptos("EX30", "", ""))
            F.c_AGUI_PROVISION_AGUINALDO_(A, S, C)
            F.c_PVAC_PROVISION_VACACIONES_(A, S, C)
            F.c_PROPV_PROVISION_PRIMA_VACACIONES_(A, S, C)
            Assert.Equal(180.0, C.Item("20A").Total, 2)
            Assert.Equal(225.0, C.Item("30").Total, 2)
            Assert.Equal(225.0, C.Item("AGUI").Total, 2)
            Assert.Equal(180.0, C.Item("PVAC").Total, 2)
            Assert.Equal(45.0, C.Item("PROPV").Total, 2)
        Finally
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Previa)
        End Try
    End Sub

    ''' <summary>
    ''' CRYSTAL_SFO_504: company 005's branch 005 pays its union dues at the month's end alone; and a weekly type-6
    ''' payroll, which pays no savings fund, keeps none of the fund's taxable part (1,950 at 13% of 15 days at 1,000,
    ''' 900 of it exempt after 3,000 the month exempted) in the taxable base PSGR.
    ''' </summary>
    <Fact>
    Public Sub CrystalSfo504ChargesBranch005AtTheMonthsEndAndTaxesNoUnpaidFund()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_SFO_504
        Dim Antes As Object() = {gPARAMS02.CuotaSindicalMonto, gPARAMS02.FondoAhorroSp}
        Try
            gPARAMS02.CuotaSindicalMonto = 150
            Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .ClaveCompania = "005", .ClaveSucursal = "005", .CategoriaFactor = "S", .TipoTrabajador = "S"}
            For Each MesFin As Boolean In {False, True}
                Dim U As CLS_COLLECTION_CONCEPTOS = Conceptos("58 DNOM", "", "58")
                F.d_58_CUOTA_SINDICAL_(T, New CLS_PERIODO With {.MesFin = MesFin}, U, Conceptos("58", "", ""))
                Assert.Equal(If(MesFin, 150.0, 0.0), U.Item("58").Total)
            Next

            gPARAMS02.FondoAhorroSp = 0.13
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("42 EX42 PSGR DVIG DNOM DVAC SEPD DPEND DIASO DIASC DAUS", "42", "")
            C.Item("DVIG").Total = 15
            C.Item("DNOM").Total = 20
            Dim M As CLS_COLLECTION_CONCEPTOS = Conceptos("EX42", "", "")
            M.Item("EX42").AcumuladoMensual = 3000
            F.p_42_FondoAhorro(New CLS_TRABAJADORc With {.Clave = "1002", .ClaveCompania = "002", .TipoTrabajador = "S", .SueldoDiario = 1000, .ClaveDepartamento = "", .ClavePuesto = ""},
                               New CLS_PERIODO With {.TipoNomina = 6}, C, M, Nothing, Nothing, "N")
            Assert.Equal(0.0, C.Item("42").Total)
            Assert.Equal(0.0, C.Item("PSGR").Total, 6)
        Finally
            gPARAMS02.CuotaSindicalMonto = Antes(0)
            gPARAMS02.FondoAhorroSp = Antes(1)
        End Try
    End Sub

    ''' <summary>
    ''' CRYSTAL_SFO_504's and CRYSTAL_SFO's settlements: CRYSTAL_SFO's aguinaldo of a leave on 31 January 2024 runs
    ''' from 1 January of the leave year (15 / 365 x 31 at 365); in both, one of just the year's cap (30 x 100) is all
    ''' exempt, the savings box pays the balance of its deduction 64, and a worker with a savings balance 54 and no
    ''' company balance 54A gets his own balance back with twice this period's contribution, less the year's refunds.
    ''' </summary>
    <Fact>
    Public Sub CrystalSfo504AndSfoSettlementsPayTheLeaveYearsAguinaldoTheSavingsBoxAndTheFund()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim T As New CLS_TRABAJADORc With {.Clave = "7786", .SueldoDiario = 365, .PrestacionAguinaldo = 15}
        Dim G As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30", "30", "")
        Call New CLS_CRYSTAL_SFO_fin().p_30_AguinaldoProporcion(T, New CLS_PERIODO, G, Conceptos("EX30", "", ""),
                                   New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = #1/1/2015#, .FechaBaja = #1/31/2024#})
        Assert.Equal(465.0, G.Item("30").Total, 6)
        Assert.Equal(465.0, G.Item("30").Exento, 6)

        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "54", .Saldo = 5000})
        Dim Anuales As CLS_COLLECTION_CONCEPTOS = Conceptos("54B", "", "")
        Anuales.Item("54B").AcumuladoAnual = 1000
        For Each F As Object In New Object() {New CLS_CRYSTAL_SFO_504_fin, New CLS_CRYSTAL_SFO_fin}
            Dim B As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30", "30", "")
            B.Item("30").Capturado = True
            B.Item("30").Cap1 = 3000
            F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, B, Conceptos("EX30", "", ""), New FINIQUITOS.CLS_FINIQUITO)
            Assert.Equal(3000.0, B.Item("30").Exento)
            Assert.Equal(3000.0, B.Item("EX30").Total)
            Assert.Equal(0.0, B.Item("30").Gravado)

            Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("49Y 42 54B", "49Y", "54B")
            A.Item("42").Total = 200
            F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, A, Nothing, S)
            Assert.Equal(1500.0, A.Item("49Y").Total)
            ' A failure's message is closed so that it shows as a wrong total.
            Using Mensajes As New Timer With {.Interval = 200, .Enabled = True}
                AddHandler Mensajes.Tick, Sub() Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList().ForEach(Sub(M) M.Close())
                F.d_54B_DevFondoAhorroTrabajador(T, New CLS_PERIODO, A, Anuales, S)
            End Using
            Assert.Equal(4400.0, A.Item("54B").Total)
        Next
    End Sub

    ''' <summary>
    ''' CRYSTAL_SHAM: overtime skips a week when any of its rows is marked truncated, pays a week given in two rows
    ''' once, and takes a holiday's exempt part only up to what the week's budget (5 minimum wages of 100) still holds
    ''' after the double hours.
    ''' </summary>
    <Fact>
    Public Sub ShamOvertimePaysEachWeekOnceSkipsTruncatedWeeksAndKeepsTheHolidayInTheBudget()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 10C PGR1 EXEN", "10 11 17 18 10C", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 2, .IsSemanaTrunca = True})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 4, .FestivoActual = 2})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 4})

        Call New CLS_CRYSTAL_SHAM().p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)

        ' Week 2 alone: 8 hours at 400 / 8 x 2 = 800, half (400) exempt, leaving 100 of the 500 for the 1600 holiday.
        Assert.Equal(8.0, C.Item("10").Cap1)
        Assert.Equal(800.0, C.Item("10").Total)
        Assert.Equal(400.0, C.Item("10").Exento)
        Assert.Equal(100.0, C.Item("17").Exento)
        Assert.Equal(1500.0, C.Item("17").Gravado)
        Assert.Equal(500.0, C.Item("EXEN").Total)
    End Sub

    ''' <summary>
    ''' CRYSTAL_SHAM: a worker hired on 20 December 2023 is in his first year in January 2024, so the weekly
    ''' proportional vacation and bonus and the provisions the run calls read the type's first-year row; a captured weekly
    ''' bonus is exempt only up to what the year's 30 minimum wages still leave.
    ''' </summary>
    <Fact>
    Public Sub ShamTakesCompletedYearsAndTheYearsRemainingBonusExemption()
        gPARAMS02.SalarioMinimoDf = 100
        gPARAMS02.PagoConfianza = False
        Dim tipos As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            tipos.Columns.Add(columna)
        Next
        tipos.Rows.Add("T", "1", "15", "12", "25")
        tipos.Rows.Add("T", "2", "20", "24", "50")
        Dim campo = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS").GetField("dbTIPOSINTEGRACION")
        Dim antes As Object = campo.GetValue(Nothing)
        campo.SetValue(Nothing, tipos)
        Try
            Dim F As New CLS_CRYSTAL_SHAM
            Dim T As New CLS_TRABAJADORc With {.SueldoDiario = 365, .TipoTrabajador = "T", .FechaIngreso = #12/20/2023#}
            Dim P As New CLS_PERIODO With {.Categoria = "SEMANAL", .FechaInicial = #1/1/2024#, .FechaFinal = #1/7/2024#}
            Dim anuales As CLS_COLLECTION_CONCEPTOS = Conceptos("EX30", "", "")
            anuales.Item("EX30").AcumuladoAnual = 1000
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("20A 21 30 EX30 DNOM DPEND AGUI PVAC PROPV", "20A 21 30", "")
            C.Item("DNOM").Total = 7

            ' 7 days at 365 a day by the first year's 15 bonus days, 12 vacation days and 25% premium, over 365.
            F.p_20A_VacacionesProporcionNom(T, P, C)
            Assert.Equal(84.0, C.Item("20A").Total, 6)
            F.p_30_AGUINALDONOM_(T, P, C, anuales)
            Assert.Equal(105.0, C.Item("30").Total, 6)
            F.c_AGUI_PROVISION_AGUINALDO_(T, P, C)
            Assert.Equal(105.0, C.Item("AGUI").Total, 6)
            F.c_PVAC_PROVISION_VACACIONES_(T, P, C)
            Assert.Equal(84.0, C.Item("PVAC").Total, 6)
            F.c_PROPV_PROVISION_PRIMA_VACACIONES_(T, P, C)
            Assert.Equal(21.0, C.Item("PROPV").Total, 6)

            C.Item("30").Capturado = True
            C.Item("30").Cap1 = 3000
            F.p_30_AGUINALDONOM_(T, P, C, anuales)
            Assert.Equal(2000.0, C.Item("30").Exento)
            Assert.Equal(1000.0, C.Item("30").Gravado)
        Finally
            campo.SetValue(Nothing, antes)
        End Try
    End Sub

    ''' <summary>
    ''' CRYSTAL_SHAM: the social welfare, 2% payroll tax and IETU lists take a key only as a whole entry (key 1 is
    ''' not in "21,"), and the social welfare exemption stops at the minimum wage times the days; fixed overtime gets no
    ''' exemption, never a negative one, once the other overtime has used the week's cap; a vacation premium under its
    ''' cap is exempt as it is, and no premium exempts nothing; company 009's union charges stop at the month's amount.
    ''' </summary>
    <Fact>
    Public Sub ShamCapsExemptionsAndChargesAndMatchesWholeListedKeys()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        gPARAMS02.ConceptosPrevisionSocial = "21, 27,"
        gPARAMS02.Conceptos2pSn = "21,"
        gPARAMS02.ConceptosIETU = "21"
        gPARAMS02._2PorcientoSobreNomina = 0.02
        gPARAMS02.Frecuencia_PrimaVac = "PA"
        Dim F As New CLS_CRYSTAL_SHAM
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("1 21 27 49 EX49 DNOM DPEND 2%SN B2%N BIETU", "1 21 27", "")
        C.Item("1").Total = 100
        C.Item("21").Total = 1000
        C.Item("27").Total = 800
        C.Item("DNOM").Total = 15
        F.c_49_PREVISION_SOCIAL_(New CLS_TRABAJADORc, New CLS_PERIODO, C)
        F.c_DOS_POR_CIENTO_SN_(New CLS_TRABAJADORc, New CLS_PERIODO, C)
        ' 49 sums 21 and 27; 15 days at 100 cap its exemption at 1500.
        Assert.Equal(1800.0, C.Item("49").Total)
        Assert.Equal(1500.0, C.Item("EX49").Total)
        Assert.Equal(1000.0, C.Item("B2%N").Total)
        Assert.Equal(1000.0, C.Item("BIETU").Total)

        ' 7 captured fixed hours at 700 / 7 x 2 = 1400; double hours already hold 600 of the cap of 500.
        Dim X As CLS_COLLECTION_CONCEPTOS = Conceptos("10 17 18 10C EX10 EXEN", "10 17 18 10C", "")
        X.Item("10").Exento = 600
        X.Item("10C").Capturado = True
        X.Item("10C").Cap1 = 7
        F.p_10C_HORAS_EXTRAS_FIJAS_(New CLS_TRABAJADORc With {.SueldoDiario = 700}, New CLS_PERIODO, X, Nothing)
        Assert.Equal(0.0, X.Item("10C").Exento)
        Assert.Equal(1400.0, X.Item("10C").Gravado)
        Assert.Equal(0.0, X.Item("EXEN").Total)

        ' 12 x 400 x 25% = 1200, under 15 x 100.
        Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 PGR1 EXEN", "20 20A 21", "")
        Dim T As New CLS_TRABAJADORc With {.ClaveCompania = "001", .CategoriaFactor = "S", .FechaIngreso = #3/3/2020#, .SueldoDiario = 400, .f_vaca = 12, .f_pvaca = 25}
        F.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(T, New CLS_PERIODO With {.FechaInicial = #3/1/2024#, .FechaFinal = #3/15/2024#, .Ejercicio = 2024, .IsBisiesto = True}, V, Nothing)
        Assert.Equal(1200.0, V.Item("21").Exento)
        Assert.Equal(0.0, V.Item("21").Gravado)
        Dim Z As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 PGR1 EXEN", "20 20A 21", "")
        F.p_21_PRIMA_VACACIONAL_PROPORCIONAL_(T, New CLS_PERIODO, Z, Nothing)
        Assert.Equal(0.0, Z.Item("EX21").Total)
        Assert.Equal(0.0, Z.Item("21").Gravado)

        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("58A 58B", "", "")
        A.Item("58A").AcumuladoMensual = 69
        A.Item("58B").AcumuladoMensual = 5
        Dim U As CLS_COLLECTION_CONCEPTOS = Conceptos("58A 58B", "", "58A 58B")
        T.ClaveCompania = "009"
        F.d_58A_SEGURO_VIDA_CROC_(T, New CLS_PERIODO With {.MesFin = True}, U, A)
        F.d_58B_OTROS_DESCUENTOS_SINDICAL_(T, New CLS_PERIODO With {.MesFin = True}, U, A)
        Assert.Equal(0.0, U.Item("58A").Total)
        Assert.Equal(0.0, U.Item("58B").Total)
    End Sub

    ''' <summary>
    ''' CRYSTAL_SHAM's settlement (CLS_CRYSTAL_SHAM_fin): a settlement run in a later year than the leave pays the
    ''' aguinaldo of the leave year, from the hire date (20 October) to the leave date (31 December); an aguinaldo equal to
    ''' the 30 minimum wages is wholly exempt; the savings box pays the balance of its deduction 64.
    ''' </summary>
    <Fact>
    Public Sub ShamSettlementPaysTheLeaveYearsAguinaldoExemptAtTheCapAndTheSavingsBox()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_SHAM_fin
        Dim T As New CLS_TRABAJADORc With {.Clave = "7777", .SueldoDiario = 400, .PrestacionAguinaldo = 15}
        Dim N As New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = #10/20/2023#, .FechaBaja = #12/31/2023#}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 49Y", "30 49Y", "")
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, C, Conceptos("EX30", "", ""), N)
        ' 73 days of 15 / 365 = 3 days at 400.
        Assert.Equal(1200.0, C.Item("30").Total, 6)

        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30", "30", "")
        A.Item("30").Capturado = True
        A.Item("30").Cap1 = 3000
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, A, Conceptos("EX30", "", ""), N)
        Assert.Equal(3000.0, A.Item("EX30").Total)
        Assert.Equal(0.0, A.Item("30").Gravado)

        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
        F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, C, Nothing, S)
        Assert.Equal(1500.0, C.Item("49Y").Total)
    End Sub

    ''' <summary>
    ''' CRYSTAL_VTA: a week whose first row is truncated is skipped and a week given in two rows is paid once;
    ''' a week's holiday of 1 day at 150 exempts its 150 and leaves the rest of the week's cap (5 wages
    ''' of 100) to the week's fixed overtime (7 hours at 150 / 7 x 2, half of it exempt); fixed overtime whose exempt room
    ''' 10, 17 and 18 already used up is all taxed, never a negative exempt; paid leave of 2 days at 400 is paid positive
    ''' whether captured or counted; and company 005's branch 005 pays its union dues of 200 at month end only.
    ''' </summary>
    <Fact>
    Public Sub CrystalVtaOvertimeLeavesTheCapAfterAHolidayTaxesSpentFixedOvertimePaysLeaveAndChargesDuesAtTheMonthsEnd()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_VTA
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 10C 11 17 EX17 18 EX18 PGR1 EXEN", "10 10C 11 17 18", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .FestivoActual = 1, .HorasExtra_fijas = 7})
        F.p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.SueldoDiario = 150}, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)
        Assert.Equal(150.0, C.Item("EX17").Total, 6)
        Assert.Equal(300.0, C.Item("10C").Total, 6)
        Assert.Equal(150.0, C.Item("10C").Exento, 6)
        Assert.Equal(150.0, C.Item("EX10").Total, 6)
        Dim W As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 10C 11 17 EX17 18 EX18 PGR1 EXEN", "10 10C 11 17 18", "")
        Dim S As New CLS_TIEMPoEXTRA_COLLECTION
        S.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        S.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3})
        S.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 4})
        S.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 4})
        F.p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 200}, New CLS_PERIODO With {.Categoria = "SEMANAL"}, W, S)
        ' Week 2 alone, once: 8 double hours at 200 / 8 x 2.
        Assert.Equal(8.0, W.Item("10").Cap1)
        Assert.Equal(400.0, W.Item("10").Total, 6)


        Dim X As CLS_COLLECTION_CONCEPTOS = Conceptos("10 17 18 10C EX10 EXEN", "10 17 18 10C", "")
        X.Item("10").Exento = 600
        X.Item("10C").Capturado = True
        X.Item("10C").Cap1 = 7
        F.p_10C_HORAS_EXTRAS_FIJAS_(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO, X, Nothing)
        Assert.Equal(800.0, X.Item("10C").Total, 6)
        Assert.Equal(0.0, X.Item("10C").Exento)
        Assert.Equal(800.0, X.Item("10C").Gravado, 6)
        Assert.Equal(0.0, X.Item("EX10").Total)

        For Each Capturado As Boolean In {True, False}
            Dim L As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC", "02I", "")
            L.Item("02I").Capturado = Capturado
            L.Item("02I").Cap1 = If(Capturado, 2, 0)
            L.Item("DIASC").Total = If(Capturado, 0, 2)
            F.p_02I_PermisoCSueldo(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO, L, Nothing, Nothing, Nothing)
            Assert.Equal(800.0, L.Item("02I").Total)
        Next

        Dim Antes As Double = gPARAMS02.CuotaSindicalMonto
        Try
            gPARAMS02.CuotaSindicalMonto = 200
            For Each MesFin As Boolean In {False, True}
                Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .CategoriaFactor = "S", .SueldoDiario = 300, .ClaveCompania = "005", .ClaveSucursal = "005", .TipoTrabajador = "S"}
                Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("58 DNOM DVAC DPEND", "", "58")
                D.Item("DNOM").Total = 15
                F.d_58_CUOTA_SINDICAL_(T, New CLS_PERIODO With {.MesFin = MesFin}, D, Conceptos("58", "", ""))
                Assert.Equal(If(MesFin, 200.0, 0.0), D.Item("58").Total)
            Next
        Finally
            gPARAMS02.CuotaSindicalMonto = Antes
        End Try
    End Sub

    ''' <summary>
    ''' CRYSTAL_VTA: without the year's accumulations, an anniversary premium (12 days, 25% or 12.5%) under its cap
    ''' of 15 wages of 100 is exempt as it is and one above it only up to the cap, a captured premium of 1,000 is exempt
    ''' as it is, and a proportional or captured-mode premium of nothing exempts nothing; and a worker hired on 1 December
    ''' is in his first year in January, so the weekly vacations and aguinaldo and the provisions take his factor's first
    ''' row (15 and 12 days a year over 15 days at 365, 25% premium).
    ''' </summary>
    <Fact>
    Public Sub CrystalVtaPremiumsExemptNoMoreThanTheyPayAndTheAccrualsTakeTheYearOfService()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_VTA
        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Previa As Object = Tablas.GetField("dbTIPOSINTEGRACION").GetValue(Nothing)
        Dim Tipos As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            Tipos.Columns.Add(columna)
        Next
        Tipos.Rows.Add("A", "1", 15, 12, 25)
        Tipos.Rows.Add("A", "2", 30, 14, 50)
        Dim AntesFrecuencia As Object = gPARAMS02.Frecuencia_PrimaVac
        Try
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Tipos)
            gPARAMS02.Frecuencia_PrimaVac = "PA"
            Dim P As New CLS_PERIODO With {.FechaInicial = #3/1/2024#, .FechaFinal = #3/15/2024#, .Ejercicio = 2024, .IsBisiesto = True}
            For Each Caso As Double() In {New Double() {400, 25, 1200, 1200}, New Double() {1000, 25, 3000, 1500}, New Double() {400, 12.5, 600, 600}}
                Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
                Dim T As New CLS_TRABAJADORc With {.TipoTrabajador = "Z", .FechaIngreso = #3/3/2020#, .SueldoDiario = Caso(0), .f_vaca = 12, .f_pvaca = Caso(1)}
                F.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(T, P, V, Nothing)
                Assert.Equal(Caso(2), V.Item("21").Total, 6)
                Assert.Equal(Caso(3), V.Item("21").Exento, 6)
                Assert.Equal(Caso(2) - Caso(3), V.Item("21").Gravado, 6)
            Next

            Dim K As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
            K.Item("21").Capturado = True
            K.Item("21").Cap2 = 1000
            F.p_21_PRIMA_VACACIONAL_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .f_pvaca = 25}, P, K, Nothing)
            Assert.Equal(1000.0, K.Item("EX21").Total)
            Assert.Equal(1000.0, K.Item("21").Exento)
            Assert.Equal(0.0, K.Item("21").Gravado)

            Dim Z As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 PGR1 EXEN", "20 20A 21", "")
            F.p_21_PRIMA_VACACIONAL_PROPORCIONAL_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .f_pvaca = 25}, P, Z, Nothing)
            F.p_21_PRIMA_VACACIONAL_CAPTURADA_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .f_pvaca = 25}, P, Z, Nothing)
            Assert.Equal(0.0, Z.Item("EX21").Total)
            Assert.Equal(0.0, Z.Item("21").Gravado)
            Assert.Equal(0.0, Z.Item("EXEN").Total)

            Dim A As New CLS_TRABAJADORc With {.Clave = "1001", .ClaveCompania = "001", .SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #12/1/2023#}
            Dim S As New CLS_PERIODO With {.Categoria = "SEMANAL", .FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM DPEND AGUI PVAC PROPV 20A 21 30 EX30", "20A 21 30", "")
            C.Item("DNOM").Total = 15
            F.p_20A_VacacionesProporcionNom(A, S, C)
            F.p_30_AGUINALDONOM_(A, S, C, Conceptos("EX30", "", ""))
            F.c_AGUI_PROVISION_AGUINALDO_(A, S, C)
            F.c_PVAC_PROVISION_VACACIONES_(A, S, C)
            F.c_PROPV_PROVISION_PRIMA_VACACIONES_(A, S, C)
            Assert.Equal(180.0, C.Item("20A").Total, 2)
            Assert.Equal(225.0, C.Item("30").Total, 2)
            Assert.Equal(225.0, C.Item("AGUI").Total, 2)
            Assert.Equal(180.0, C.Item("PVAC").Total, 2)
            Assert.Equal(45.0, C.Item("PROPV").Total, 2)
        Finally
            gPARAMS02.Frecuencia_PrimaVac = AntesFrecuencia
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Previa)
        End Try
    End Sub

    ''' <summary>
    ''' CRYSTAL_VTA: the 2% and IETU lists take their keys whole, typed with spaces and the last without its comma
    ''' (2 is not 02); a payroll of type 6 pays no savings fund and taxes none; and a trust worker's housing credit takes
    ''' the 31st day (1500 / 30 x 16).
    ''' </summary>
    <Fact>
    Public Sub CrystalVtaMatchesWholeKeysTaxesNoUnpaidFundAndTakesTheMonthsLastDay()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_VTA
        Dim Antes As Object() = {gPARAMS02.Conceptos2pSn, gPARAMS02.ConceptosIETU, gPARAMS02.PagoConfianza, gPARAMS02.FondoAhorroCp}
        Try
            gPARAMS02.Conceptos2pSn = "01, 02"
            gPARAMS02.ConceptosIETU = "01, 02"
            gPARAMS02._2PorcientoSobreNomina = 0.02
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("2%SN B2%N BIETU 02 2", "02 2", "")
            C.Item("02").Total = 1000
            C.Item("2").Total = 500
            F.c_DOS_POR_CIENTO_SN_(New CLS_TRABAJADORc With {.Clave = "1001"}, New CLS_PERIODO, C)
            Assert.Equal(1000.0, C.Item("B2%N").Total)
            Assert.Equal(20.0, C.Item("2%SN").Total, 6)
            Assert.Equal(1000.0, C.Item("BIETU").Total)

            gPARAMS02.FondoAhorroCp = 0.13
            For Each tipo As Integer In {1, 6}
                Dim X As CLS_COLLECTION_CONCEPTOS = Conceptos("42 EX42 PSGR DVIG DNOM DVAC SEPD DPEND DIASO DIASC DAUS 13", "42", "")
                X.Item("DVIG").Total = 15
                X.Item("DNOM").Total = 15
                Dim Y As CLS_COLLECTION_CONCEPTOS = Conceptos("EX42", "", "")
                Y.Item("EX42").AcumuladoMensual = 3900
                F.p_42_FondoAhorro(New CLS_TRABAJADORc With {.Clave = "1001", .ClaveCompania = "002", .SueldoDiario = 400, .TipoTrabajador = "A", .ClaveDepartamento = "D1", .ClavePuesto = "P1"},
                                   New CLS_PERIODO With {.TipoNomina = tipo}, X, Y, New CLS_SALDOS_COLLECTION, New CLS_TIEMPoEXTRA_COLLECTION, "N")
                ' 15 days at 400 and 13%, none of it left exempt this month.
                Assert.Equal(If(tipo = 6, 0.0, 780.0), X.Item("42").Total, 6)
                Assert.Equal(If(tipo = 6, 0.0, 780.0), X.Item("PSGR").Total, 6)
            Next

            gPARAMS02.PagoConfianza = True
            Dim N As CLS_COLLECTION_CONCEPTOS = Conceptos("56 DNOM DVAC DIASC DPEND SEPD", "", "56")
            N.Item("DNOM").Total = 15
            F.d_56_CreditoInfonavit(New CLS_TRABAJADORc With {.Clave = "1001", .CategoriaFactor = "C", .TipoCredito = 2, .ValorCredito = 1500},
                                    New CLS_PERIODO With {.Categoria = "QUINCENAL", .FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#, .MesFin = True},
                                    N, Conceptos("56", "", ""), New CLS_SALDOS_COLLECTION, New CLS_TIEMPoEXTRA_COLLECTION)
            Assert.Equal(800.0, N.Item("56").Total, 6)
        Finally
            gPARAMS02.Conceptos2pSn = Antes(0)
            gPARAMS02.ConceptosIETU = Antes(1)
            gPARAMS02.PagoConfianza = Antes(2)
            gPARAMS02.FondoAhorroCp = Antes(3)
        End Try
    End Sub

    ''' <summary>
    ''' CRYSTAL_VTA and CRYSTAL_VTA_030: vouchers not captured pay a category S worker the month's amount of 1550
    ''' over January's 31 days for his 15 days (750), exempt only for the 500 that the month's 30 wages of 100 leave
    ''' after 2500, the rest taxable.
    ''' </summary>
    <Fact>
    Public Sub CrystalVtaAndVta030PayVouchersNotCapturedByTheDaysWorked()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim Antes As Double = gPARAMS02.ValesDespensaSc
        gPARAMS02.ValesDespensaSc = 1550
        Try
            For Each F As Object In {New CLS_CRYSTAL_VTA, New CLS_CRYSTAL_VTA_030}
                Dim Claves As String = "DVIG DVAC SEPD DPEND DIASO DAUS 45 49 EX49 PSGR"
                Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos(Claves, "45", "")
                V.Item("DVIG").Total = 15
                Dim M As CLS_COLLECTION_CONCEPTOS = Conceptos(Claves, "45", "")
                M.Item("EX49").AcumuladoMensual = 2500
                F.p_45_ValesDespensa(New CLS_TRABAJADORc With {.Clave = "1001", .CategoriaFactor = "S"},
                                     New CLS_PERIODO With {.FechaInicial = #1/1/2024#, .FechaFinal = #1/15/2024#}, V, M, Nothing, Nothing)
                Assert.Equal(750.0, V.Item("45").Total, 6)
                Assert.Equal(500.0, V.Item("EX49").Total, 6)
                Assert.Equal(250.0, V.Item("PSGR").Total, 6)
            Next
        Finally
            gPARAMS02.ValesDespensaSc = Antes
        End Try
    End Sub

    ''' <summary>
    ''' CRYSTAL_VTA's settlement (CLS_CRYSTAL_VTA_fin): the aguinaldo of a leave on 31 January 2024 runs from 1 January
    ''' of the leave year (15 / 365 x 31 at 365); an aguinaldo of exactly the 3,000 the cap leaves is wholly exempt; the
    ''' savings box pays the balance of its deduction 64; and the vacations' last anniversary of a 15 March hire is a
    ''' 15 March under a culture that reads the month first.
    ''' </summary>
    <Fact>
    Public Sub CrystalVtaSettlementPaysTheLeaveYearsAguinaldoExemptsItAtTheCapPaysTheSavingsBoxAndReadsTheAnniversaryDayFirst()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_VTA_fin
        Dim T As New CLS_TRABAJADORc With {.Clave = "7786", .SueldoDiario = 365, .PrestacionAguinaldo = 15}
        Dim Baja As New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = #1/1/2015#, .FechaBaja = #1/31/2024#}
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 49Y", "30 49Y", "")
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, A, Conceptos("EX30", "", ""), Baja)
        Assert.Equal(465.0, A.Item("30").Total, 6)

        Dim B As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30", "30", "")
        B.Item("30").Capturado = True
        B.Item("30").Cap1 = 3000
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, B, Conceptos("EX30", "", ""), Baja)
        Assert.Equal(3000.0, B.Item("EX30").Total)
        Assert.Equal(3000.0, B.Item("30").Exento)
        Assert.Equal(0.0, B.Item("30").Gravado)

        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
        F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, A, Nothing, S)
        Assert.Equal(1500.0, A.Item("49Y").Total)

        Dim Cultura As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Try
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
            Dim Aniversario As Date = F.fnUltimoAniversario(New Date(2000, 3, 15))
            Assert.Equal(15, Aniversario.Day)
            Assert.Equal(3, Aniversario.Month)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = Cultura
        End Try
    End Sub
    ''' <summary>
    ''' CRYSTAL_TALBEVIO: overtime pays a week given in two rows once (6 hours at 400 / 8 x 2, half exempt) and skips
    ''' a week whose first row is truncated; a holiday worked exempts only the 100 the week's 5 x 100 budget has left after
    ''' 8 double hours; the 2% and IETU lists take their keys whole, typed with spaces (2 is not 02); branch 005 of company
    ''' 005 pays its union dues at month end only; and the company's fund liquidation (43A) is its balance 54A less half of 71.
    ''' </summary>
    <Fact>
    Public Sub CrystalTalbevioOvertimePaysAWeekInTwoRowsOnceCapsTheHolidayMatchesWholeKeysAndChargesDuesAtTheMonthsEnd()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_TALBEVIO
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .ClaveCompania = "005", .ClaveSucursal = "005", .CategoriaFactor = "S", .TipoTrabajador = "S"}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 10C 11 17 EX17 18 EX18 PGR1 EXEN", "10 10C 11 17 18", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
        F.p_10_HORAS_EXTRAS_(T, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)
        Assert.Equal(6.0, C.Item("10").Cap1)
        Assert.Equal(600.0, C.Item("10").Total)
        Assert.Equal(300.0, C.Item("EX10").Total)

        Dim Y As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 10C 11 17 EX17 18 EX18 PGR1 EXEN", "10 10C 11 17 18", "")
        Dim G As New CLS_TIEMPoEXTRA_COLLECTION
        G.Add(New CLS_TIEMPoEXTRA With {.Semana = 3, .HorasExtraActuales = 8, .FestivoActual = 2})
        F.p_10_HORAS_EXTRAS_(T, New CLS_PERIODO With {.Categoria = "SEMANAL"}, Y, G)
        Assert.Equal(400.0, Y.Item("EX10").Total)
        Assert.Equal(1600.0, Y.Item("17").Total)
        Assert.Equal(100.0, Y.Item("17").Exento)
        Assert.Equal(100.0, Y.Item("EX17").Total)

        Dim Antes As Object() = {gPARAMS02.Conceptos2pSn, gPARAMS02.ConceptosIETU, gPARAMS02._2PorcientoSobreNomina, gPARAMS02.CuotaSindicalMonto}
        Try
            gPARAMS02.Conceptos2pSn = "01, 02,"
            gPARAMS02.ConceptosIETU = "01, 02"
            gPARAMS02._2PorcientoSobreNomina = 0.02
            Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("2%SN B2%N BIETU 02 2", "02 2", "")
            D.Item("02").Total = 1000
            D.Item("2").Total = 500
            F.c_DOS_POR_CIENTO_SN_(T, New CLS_PERIODO, D)
            Assert.Equal(1000.0, D.Item("B2%N").Total)
            Assert.Equal(20.0, D.Item("2%SN").Total, 6)
            Assert.Equal(1000.0, D.Item("BIETU").Total)

            gPARAMS02.CuotaSindicalMonto = 50
            For Each fin As Boolean In {False, True}
                Dim S As CLS_COLLECTION_CONCEPTOS = Conceptos("58 DNOM DVAC DPEND", "", "58")
                F.d_58_CUOTA_SINDICAL_(T, New CLS_PERIODO With {.FechaInicial = #4/16/2024#, .FechaFinal = #4/30/2024#, .MesFin = fin}, S, Conceptos("58", "", ""))
                Assert.Equal(If(fin, 50.0, 0.0), S.Item("58").Total)
            Next
        Finally
            gPARAMS02.Conceptos2pSn = Antes(0)
            gPARAMS02.ConceptosIETU = Antes(1)
            gPARAMS02._2PorcientoSobreNomina = Antes(2)
            gPARAMS02.CuotaSindicalMonto = Antes(3)
        End Try

        Dim K As CLS_COLLECTION_CONCEPTOS = Conceptos("43A 54 54A 71", "43A", "")
        K.Item("54").AcumuladoAnual = 3000
        K.Item("54A").AcumuladoAnual = 1000
        K.Item("71").Total = 200
        F.p_43A_LiquidacionFondoAhorroEmpresa(T, New CLS_PERIODO, K, Nothing, Nothing, Nothing)
        Assert.Equal(900.0, K.Item("43A").Total)
    End Sub

    ''' <summary>
    ''' CRYSTAL_TALBEVIO: a worker hired on 1 December is in his first year in January, so the aguinaldo, vacation
    ''' and premium provisions and the payroll's proportional vacation and aguinaldo take his factor's first row (15 / 12 days, 25%) over
    ''' 15 days at 365; and that aguinaldo exempts only the 100 that the year's 30 minimum wages of 100 have left.
    ''' </summary>
    <Fact>
    Public Sub CrystalTalbevioProvisionsAndTheAguinaldoTakeTheYearOfServiceAndTheExemptTheYearLeaves()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Previa As Object = Tablas.GetField("dbTIPOSINTEGRACION").GetValue(Nothing)
        Dim Tipos As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            Tipos.Columns.Add(columna)
        Next
        Tipos.Rows.Add("A", "1", 15, 12, 25)
        Tipos.Rows.Add("A", "2", 30, 14, 50)
        Dim A As New CLS_TRABAJADORc With {.Clave = "1001", .ClaveCompania = "001", .SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #12/1/2023#}
        Dim S As New CLS_PERIODO With {.Categoria = "SEMANAL", .FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#}
        Try
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Tipos)
            Dim F As New CLS_CRYSTAL_TALBEVIO
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM DPEND AGUI PVAC PROPV 20A 21 30 EX30", "20A 21 30", "")
            C.Item("DNOM").Total = 15
            F.c_AGUI_PROVISION_AGUINALDO_(A, S, C)
            F.c_PVAC_PROVISION_VACACIONES_(A, S, C)
            F.c_PROPV_PROVISION_PRIMA_VACACIONES_(A, S, C)
            F.p_20A_VacacionesProporcionNom(A, S, C)
            Assert.Equal(225.0, C.Item("AGUI").Total, 2)
            Assert.Equal(180.0, C.Item("PVAC").Total, 2)
            Assert.Equal(45.0, C.Item("PROPV").Total, 2)
            Assert.Equal(180.0, C.Item("20A").Total, 2)
            Dim M As CLS_COLLECTION_CONCEPTOS = Conceptos("EX30", "", "")
            M.Item("EX30").AcumuladoAnual = 2900
            F.p_30_AGUINALDONOM_(A, S, C, M)
            Assert.Equal(225.0, C.Item("30").Total, 2)
            Assert.Equal(100.0, C.Item("30").Exento, 2)
            Assert.Equal(125.0, C.Item("30").Gravado, 2)
        Finally
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Previa)
        End Try
    End Sub

    ''' <summary>
    ''' CRYSTAL_TALBEVIO's settlement (CLS_CRYSTAL_TALBEVIO_fin): the aguinaldo of a leave on 31 January 2024 runs from
    ''' 1 January of the leave year (15 / 365 x 31 at 365); one equal to the year's exempt (30 x 100) is wholly exempt; the
    ''' indemnity takes its 3 months (90 days), not the 5 of seniority; the savings box pays the balance of its deduction 64;
    ''' and a captured 41C (2 days) adds to a captured 40B.
    ''' </summary>
    <Fact>
    Public Sub CrystalTalbevioSettlementPaysTheLeaveYearsAguinaldoTheIndemnityMonthsTheSavingsBoxAndBoth40BAnd41C()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_TALBEVIO_fin
        Dim T As New CLS_TRABAJADORc With {.Clave = "7778", .SueldoDiario = 365, .PrestacionAguinaldo = 15}
        Dim N As New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = #1/1/2015#, .FechaBaja = #1/31/2024#, .IndemnizacionMeses = 3, .AntiguedadMeses = 5}
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 32 49Y 40B 41C PGR1", "30 32 49Y 40B 41C", "")
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, A, Conceptos("EX30", "", ""), N)
        Assert.Equal(465.0, A.Item("30").Total, 6)
        F.p_32_Indemnizacion(T, New CLS_PERIODO, A, N)
        Assert.Equal(90.0, A.Item("32").Cap1)
        Assert.Equal(32850.0, A.Item("32").Total, 6)

        Dim K As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30", "30", "")
        K.Item("30").Capturado = True
        K.Item("30").Cap1 = 3000
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, K, Conceptos("EX30", "", ""), N)
        Assert.Equal(3000.0, K.Item("30").Exento)
        Assert.Equal(0.0, K.Item("30").Gravado)
        Assert.Equal(3000.0, K.Item("EX30").Total)

        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
        F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, A, Nothing, S)
        Assert.Equal(1500.0, A.Item("49Y").Total)

        A.Item("40B").Capturado = True
        A.Item("40B").Cap1 = 300
        A.Item("41C").Capturado = True
        A.Item("41C").Cap1 = 2
        F.p_40B_PREMIO_PUNTUALIDAD_A_FIN_(T, New CLS_PERIODO, A, Nothing, Nothing, Nothing)
        F.p_41C_PREMIO_ASISTENCIA_CC_FIN_(T, New CLS_PERIODO, A, Nothing, Nothing, Nothing)
        Assert.Equal(730.0, A.Item("41C").Total)
        Assert.Equal(1030.0, A.Item("40B").Total)
    End Sub

    ''' <summary>
    ''' CRYSTAL_TORTANOR_523: a week given in two rows is paid once and a week with a row marked truncated is not
    ''' paid; a holiday takes as exempt no more than the week's budget leaves (100 after 400 of double hours), not the
    ''' helper's 600.
    ''' </summary>
    <Fact>
    Public Sub CrystalTortanor523OvertimePaysAWeekInTwoRowsOnceSkipsATruncatedWeekAndCapsTheHoliday()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_TORTANOR_523
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 10C 11 17 EX17 18 EX18 PGR1 EXEN", "10 10C 11 17 18", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 1})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 1})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
        F.p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)
        ' Week 1 alone, once for its two rows: 2 hours at 400 / 8 x 2, half of it exempt.
        Assert.Equal(2.0, C.Item("10").Cap1)
        Assert.Equal(200.0, C.Item("10").Total)
        Assert.Equal(100.0, C.Item("EX10").Total)

        Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 10C 11 17 EX17 18 EX18 PGR1 EXEN", "10 10C 11 17 18", "")
        Dim W As New CLS_TIEMPoEXTRA_COLLECTION
        W.Add(New CLS_TIEMPoEXTRA With {.Semana = 3, .HorasExtraActuales = 8, .FestivoActual = 2})
        F.p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO With {.Categoria = "SEMANAL"}, D, W)
        Assert.Equal(400.0, D.Item("EX10").Total)
        Assert.Equal(1600.0, D.Item("17").Total)
        Assert.Equal(100.0, D.Item("17").Exento)
        Assert.Equal(100.0, D.Item("EX17").Total)
    End Sub

    ''' <summary>
    ''' CRYSTAL_TORTANOR_523: without the year's accumulations, an anniversary premium under its cap (15 minimum
    ''' wages of 100) is exempt as it is and one above it only up to the cap, and a premium of nothing, proportional or
    ''' captured, exempts nothing; and a worker hired on 1 December is in his first year in January, so the aguinaldo,
    ''' vacation and premium provisions take his factor's first row (15 / 12 days, 25%) over 15 days at 365.
    ''' </summary>
    <Fact>
    Public Sub CrystalTortanor523PremiumsExemptNoMoreThanTheyPayAndTheAguinaldoProvisionTakesTheYearOfService()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        gPARAMS02.Frecuencia_PrimaVac = "PA"
        Dim F As New CLS_CRYSTAL_TORTANOR_523
        Dim P As New CLS_PERIODO With {.FechaInicial = #3/1/2024#, .FechaFinal = #3/15/2024#, .Ejercicio = 2024, .IsBisiesto = True}
        For Each Caso As Double() In {New Double() {400, 1200, 1200}, New Double() {1000, 3000, 1500}}
            Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
            Dim T As New CLS_TRABAJADORc With {.FechaIngreso = #3/3/2020#, .SueldoDiario = Caso(0), .f_vaca = 12, .f_pvaca = 25}
            F.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(T, P, V, Nothing)
            Assert.Equal(Caso(1), V.Item("21").Total)
            Assert.Equal(Caso(2), V.Item("21").Exento)
            Assert.Equal(Caso(1) - Caso(2), V.Item("21").Gravado)
        Next
        Dim Z As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 PGR1 EXEN", "20 20A 21", "")
        F.p_21_PRIMA_VACACIONAL_PROPORCIONAL_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .f_pvaca = 25}, P, Z, Nothing)
        Assert.Equal(0.0, Z.Item("EX21").Total)
        Assert.Equal(0.0, Z.Item("21").Gravado)
        Dim K As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
        F.p_21_PRIMA_VACACIONAL_CAPTURADA_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .f_pvaca = 25}, P, K, Nothing)
        Assert.Equal(0.0, K.Item("EX21").Total)
        Assert.Equal(0.0, K.Item("21").Gravado)

        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Previa As Object = Tablas.GetField("dbTIPOSINTEGRACION").GetValue(Nothing)
        Dim Tipos As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            Tipos.Columns.Add(columna)
        Next
        Tipos.Rows.Add("A", "1", 15, 12, 25)
        Tipos.Rows.Add("A", "2", 30, 14, 50)
        Try
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Tipos)
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM SEPD DPEND AGUI PVAC PROPV", "", "")
            C.Item("DNOM").Total = 15
            Dim A As New CLS_TRABAJADORc With {.SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #12/1/2023#}
            Dim S As New CLS_PERIODO With {.Categoria = "SEMANAL", .FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#}
            F.c_AGUI_PROVISION_AGUINALDO_(A, S, C)
            F.c_PVAC_PROVISION_VACACIONES_(A, S, C)
            F.c_PROPV_PROVISION_PRIMA_VACACIONES_(A, S, C)
            Assert.Equal(225.0, C.Item("AGUI").Total, 2)
            Assert.Equal(180.0, C.Item("PVAC").Total, 2)
            Assert.Equal(45.0, C.Item("PROPV").Total, 2)
        Finally
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Previa)
        End Try
    End Sub

    ''' <summary>
    ''' CRYSTAL_TORTANOR_523: paid leave is paid, captured (1 day) or counted (2) at 400; a suspension captured as
    ''' an amount is deducted; the punctuality and attendance premiums (10% of the wage of 100 a day) and the meal charge
    ''' go to the listed worker types whole, not to a blank or partial type; the fund of a payroll of type 6 leaves no
    ''' taxable part in PSGR; and the social-welfare list takes its keys whole, typed with spaces (5 is not 45).
    ''' </summary>
    <Fact>
    Public Sub CrystalTortanor523PaysLeaveChargesSuspensionsMatchesWholeTypesAndKeysAndTaxesNoUnpaidFund()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_TORTANOR_523
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .TipoTrabajador = ""}
        For Each Capturado As Boolean In {True, False}
            Dim L As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC", "02I", "")
            L.Item("02I").Capturado = Capturado
            L.Item("02I").Cap1 = 1
            L.Item("DIASC").Total = 2
            F.p_02I_PermisoCSueldo(T, New CLS_PERIODO, L, Nothing, Nothing, Nothing)
            Assert.Equal(If(Capturado, 400.0, 800.0), L.Item("02I").Total)
        Next
        Dim U As CLS_COLLECTION_CONCEPTOS = Conceptos("02H DIASS", "02H", "")
        U.Item("02H").Capturado = True
        U.Item("02H").Cap2 = 300
        F.p_02H_Suspendido(T, New CLS_PERIODO, U, Nothing, Nothing, Nothing)
        Assert.Equal(-300.0, U.Item("02H").Total)

        For Each Tipo As String In {"", "CA", "CES"}
            T.TipoTrabajador = Tipo
            Dim B As CLS_COLLECTION_CONCEPTOS = Conceptos("40 41 DNOM DVIG SEPD DPEND DAUS", "40 41", "")
            B.Item("DNOM").Total = 15
            B.Item("DVIG").Total = 15
            F.p_40_PremioPuntualidad(T, New CLS_PERIODO, B, Nothing, Nothing, Nothing)
            F.p_41_PremioAsistencia(T, New CLS_PERIODO, B, Nothing, Nothing, Nothing)
            Assert.Equal(If(Tipo = "CES", 150.0, 0.0), B.Item("40").Total, 6)
            Assert.Equal(If(Tipo = "CES", 150.0, 0.0), B.Item("41").Total, 6)
            Dim G As CLS_COLLECTION_CONCEPTOS = Conceptos("40 41 59", "40 41", "59")
            G.Item("40").Total = 150
            G.Item("41").Total = 150
            F.d_59_COMEDOREMPLEADOS_(T, New CLS_PERIODO, G)
            Assert.Equal(If(Tipo = "CES", 300.0, 0.0), G.Item("59").Total)
        Next

        Dim Antes As Object() = {gPARAMS02.FondoAhorroCp, gPARAMS02.ConceptosPrevisionSocial}
        Try
            gPARAMS02.FondoAhorroCp = 0.13
            Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("42 EX42 PSGR DVAC DNOM DVIG SEPD DPEND DIASO DIASC DAUS", "42", "")
            A.Item("DNOM").Total = 15
            A.Item("DVIG").Total = 15
            Dim M As CLS_COLLECTION_CONCEPTOS = Conceptos("EX42", "", "")
            M.Item("EX42").AcumuladoMensual = 3500
            F.p_42_FondoAhorro(New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 1000, .TipoTrabajador = "C", .ClaveCompania = "", .ClaveDepartamento = "", .ClavePuesto = ""},
                               New CLS_PERIODO With {.TipoNomina = 6}, A, M, Nothing, Nothing, "N")
            Assert.Equal(0.0, A.Item("42").Total)
            Assert.Equal(0.0, A.Item("PSGR").Total)

            gPARAMS02.ConceptosPrevisionSocial = "27, 45,"
            Dim W As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM DPEND 45 5 49 EX49", "45 5", "")
            W.Item("DNOM").Total = 5
            W.Item("45").Total = 1000
            W.Item("5").Total = 300
            F.c_49_PREVISION_SOCIAL_(T, New CLS_PERIODO, W)
            Assert.Equal(1000.0, W.Item("49").Total)
        Finally
            gPARAMS02.FondoAhorroCp = Antes(0)
            gPARAMS02.ConceptosPrevisionSocial = Antes(1)
        End Try
    End Sub

    ''' <summary>
    ''' CRYSTAL_TORTANOR_523's settlement (CLS_CRYSTAL_TORTANOR_523_fin): the aguinaldo of a leave on 31 January 2024
    ''' runs from 1 January of the leave year (15 / 365 x 31 at 365); an aguinaldo of exactly the 3,000 the cap leaves is
    ''' wholly exempt; and the savings box pays the balance of its deduction 64.
    ''' </summary>
    <Fact>
    Public Sub CrystalTortanor523SettlementPaysTheLeaveYearsAguinaldoExemptsItAtTheCapAndPaysTheSavingsBox()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_TORTANOR_523_fin
        Dim T As New CLS_TRABAJADORc With {.Clave = "7778", .SueldoDiario = 365, .PrestacionAguinaldo = 15}
        Dim Baja As New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = #1/1/2015#, .FechaBaja = #1/31/2024#}
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 49Y", "30 49Y", "")
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, A, Conceptos("EX30", "", ""), Baja)
        Assert.Equal(465.0, A.Item("30").Total, 6)

        Dim B As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30", "30", "")
        B.Item("30").Capturado = True
        B.Item("30").Cap2 = 3000
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, B, Conceptos("EX30", "", ""), Baja)
        Assert.Equal(3000.0, B.Item("EX30").Total)
        Assert.Equal(0.0, B.Item("30").Gravado)

        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
        F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, A, Nothing, S)
        Assert.Equal(1500.0, A.Item("49Y").Total)
    End Sub
    ''' <summary>
    ''' CRYSTAL_SFO_504, CRYSTAL_SHAM and CRYSTAL_VTA: the executive pay's excluded departments and positions are
    ''' taken whole, so department and position 1 are paid beside a list "10, 11".
    ''' </summary>
    <Fact>
    Public Sub CrystalSfo504ShamAndVtaPayTheExecutivePayToADepartmentThatIsPartOfAnExcludedOne()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Extras As Object = Tablas.GetField("gdtDATOsEXTRAS").GetValue(Nothing)
        Dim Antes As Object() = {gPARAMS02.NoPagaFondoDepto, gPARAMS02.NoPagaFondoPuesto}
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .ClaveCompania = "001", .SueldoDiario = 365, .ClaveDepartamento = "1", .ClavePuesto = "1"}
        Try
            Dim extra As New DataTable
            extra.Columns.Add("CLAVE_TRABAJADOR")
            extra.Columns.Add("COMP_EJECUTIVA", GetType(Boolean))
            extra.Rows.Add("1001", True)
            Tablas.GetField("gdtDATOsEXTRAS").SetValue(Nothing, extra)
            gPARAMS02.NoPagaFondoDepto = "10, 11"
            gPARAMS02.NoPagaFondoPuesto = "10, 11"
            Dim Pagos As New List(Of Double)
            For Each Clase As Integer In {1, 2, 3}
                Dim E As CLS_COLLECTION_CONCEPTOS = Conceptos("13 DVIG DVAC SEPD DIASC DPEND DAUS DIASO", "13", "")
                E.Item("DVIG").Total = 15
                Select Case Clase
                    Case 1 : Call New CLS_CRYSTAL_SFO_504().p_13_COMPENSACION_EJECUTIVA_(T, New CLS_PERIODO, E, Nothing, Nothing, Nothing)
                    Case 2 : Call New CLS_CRYSTAL_SHAM().p_13_COMPENSACION_EJECUTIVA_(T, New CLS_PERIODO, E, Nothing, Nothing, Nothing)
                    Case 3 : Call New CLS_CRYSTAL_VTA().p_13_COMPENSACION_EJECUTIVA_(T, New CLS_PERIODO, E, Nothing, Nothing, Nothing)
                End Select
                Pagos.Add(E.Item("13").Total)
            Next
            Assert.Equal({711.75, 711.75, 711.75}, Pagos.ToArray())
        Finally
            Tablas.GetField("gdtDATOsEXTRAS").SetValue(Nothing, Extras)
            gPARAMS02.NoPagaFondoDepto = Antes(0)
            gPARAMS02.NoPagaFondoPuesto = Antes(1)
        End Try
    End Sub


    ''' <summary>
    ''' CRYSTAL_SYTEFEN: overtime pays a week given in two rows once (6 hours at 400 / 8 x 2, half of it exempt) and
    ''' skips a week whose first row is truncated; a week with no rest day worked, after one with a rest day, keeps its cap
    ''' for the fixed overtime (7 hours at 400 / 7 x 2, 400 of it exempt); and paid leave pays its days, captured (1) or
    ''' counted (2), at 400.
    ''' </summary>
    <Fact>
    Public Sub CrystalSytefenOvertimePaysAWeekInTwoRowsOnceKeepsTheCapAfterARestDayWeekAndPaysLeave()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_SYTEFEN
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400}
        Dim P As New CLS_PERIODO With {.Categoria = "SEMANAL"}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 10C 11 17 EX17 18 EX18 PGR1 EXEN", "10 10C 11 17 18", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
        F.p_10_HORAS_EXTRAS_(T, P, C, H)
        Assert.Equal(6.0, C.Item("10").Cap1)
        Assert.Equal(600.0, C.Item("10").Total)
        Assert.Equal(300.0, C.Item("EX10").Total)

        Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 10C 11 17 EX17 18 EX18 PGR1 EXEN", "10 10C 11 17 18", "")
        Dim R As New CLS_TIEMPoEXTRA_COLLECTION
        R.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .DescansoActuales = 1})
        R.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtra_fijas = 7})
        F.p_10_HORAS_EXTRAS_(T, P, D, R)
        Assert.Equal(800.0, D.Item("10C").Total, 6)
        Assert.Equal(400.0, D.Item("10C").Exento, 6)
        Assert.Equal(400.0, D.Item("EX10").Total, 6)

        For Each Capturado As Boolean In {True, False}
            Dim L As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC", "02I", "")
            L.Item("02I").Capturado = Capturado
            L.Item("02I").Cap1 = 1
            L.Item("DIASC").Total = 2
            F.p_02I_PermisoCSueldo(T, New CLS_PERIODO, L, Nothing, Nothing, Nothing)
            Assert.Equal(If(Capturado, 400.0, 800.0), L.Item("02I").Total)
        Next
    End Sub

    ''' <summary>
    ''' CRYSTAL_SYTEFEN: the punctuality and attendance premiums and the canteen take a worker of type CA or ES as
    ''' none of CAR, CES, CJM; the 2%, IETU and social-welfare lists take their keys whole, typed with spaces (2 is not 02,
    ''' 5 is not 45); a fund of payroll type 6, zeroed, leaves nothing of its taxed part (580 over the month's exempt room
    ''' of 200) in PSGR; and no taxed pay clears 51 and 51A, by the table and by the projection.
    ''' </summary>
    <Fact>
    Public Sub CrystalSytefenMatchesWholeKeysTakesAZeroedFundOutOfPsgrAndClearsTheTaxAtNoTaxedPay()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_SYTEFEN
        For Each Tipo As String In {"CA", "ES"}
            Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .TipoTrabajador = Tipo}
            Dim B As CLS_COLLECTION_CONCEPTOS = Conceptos("40 41 59 DNOM DVIG SEPD DPEND DAUS", "40 41", "59")
            B.Item("DNOM").Total = 15
            B.Item("DVIG").Total = 15
            F.p_40_PremioPuntualidad(T, New CLS_PERIODO, B, Nothing, Nothing, Nothing)
            F.p_41_PremioAsistencia(T, New CLS_PERIODO, B, Nothing, Nothing, Nothing)
            Assert.Equal(0.0, B.Item("40").Total)
            Assert.Equal(0.0, B.Item("41").Total)
            B.Item("40").Total = 100
            B.Item("41").Total = 50
            F.d_59_COMEDOREMPLEADOS_(T, New CLS_PERIODO, B)
            Assert.Equal(0.0, B.Item("59").Total)
        Next

        Dim Antes As Object() = {gPARAMS02.Conceptos2pSn, gPARAMS02.ConceptosIETU, gPARAMS02.ConceptosPrevisionSocial, gPARAMS02._2PorcientoSobreNomina,
                                 gPARAMS02.FondoAhorroCp}
        Try
            gPARAMS02.Conceptos2pSn = "01, 02,"
            gPARAMS02.ConceptosIETU = "01, 02"
            gPARAMS02.ConceptosPrevisionSocial = "27, 45,"
            gPARAMS02._2PorcientoSobreNomina = 0.02
            Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("2%SN B2%N BIETU 02 2", "02 2", "")
            D.Item("02").Total = 1000
            D.Item("2").Total = 500
            F.c_DOS_POR_CIENTO_SN_(New CLS_TRABAJADORc, New CLS_PERIODO, D)
            Assert.Equal(1000.0, D.Item("B2%N").Total)
            Assert.Equal(20.0, D.Item("2%SN").Total, 6)
            Assert.Equal(1000.0, D.Item("BIETU").Total)
            Dim W As CLS_COLLECTION_CONCEPTOS = Conceptos("45 5 49 EX49", "45 5", "")
            W.Item("45").Total = 1000
            W.Item("5").Total = 300
            F.c_49_PREVISION_SOCIAL_(New CLS_TRABAJADORc, New CLS_PERIODO, W)
            Assert.Equal(1000.0, W.Item("49").Total)

            gPARAMS02.FondoAhorroCp = 0.13
            Dim A As New CLS_TRABAJADORc With {.Clave = "1001", .ClaveCompania = "002", .ClaveDepartamento = "10", .ClavePuesto = "20", .TipoTrabajador = "A", .SueldoDiario = 400}
            Dim N As CLS_COLLECTION_CONCEPTOS = Conceptos("42 EX42 PSGR DVAC DNOM SEPD DPEND DIASO DVIG DIASC DAUS", "42", "")
            N.Item("DNOM").Total = 15
            N.Item("DVIG").Total = 15
            Dim M As CLS_COLLECTION_CONCEPTOS = Conceptos("EX42", "", "")
            M.Item("EX42").AcumuladoMensual = 3700
            F.p_42_FondoAhorro(A, New CLS_PERIODO With {.TipoNomina = 6}, N, M, Nothing, Nothing, "N")
            Assert.Equal(0.0, N.Item("42").Total)
            Assert.Equal(0.0, N.Item("PSGR").Total, 6)

            For Each Proyecta As Boolean In {False, True}
                Dim Z As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG SEPD DPEND DVAC DIASC DAUS DINCAP PGR1 PSGR IMP1 SUBS CRED 51 51A 800 PERC", "", "")
                Dim Y As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG SEPD DPEND DVAC DIASC DAUS DINCAP PGR1 PSGR IMP1 CRED", "", "")
                Z.Item("DVIG").Total = 7
                Z.Item("51").Total = 100
                Z.Item("51A").Total = -50
                If Proyecta Then
                    F.d_51_ISPT_Proyecta(New CLS_TRABAJADORc With {.Clave = "1001"}, New CLS_PERIODO, Z, Y)
                Else
                    F.d_51_ISPT_(New CLS_TRABAJADORc With {.Clave = "1001"}, New CLS_PERIODO, Z, Y)
                End If
                Assert.Equal(0.0, Z.Item("51").Total)
                Assert.Equal(0.0, Z.Item("51A").Total)
            Next
        Finally
            gPARAMS02.Conceptos2pSn = Antes(0)
            gPARAMS02.ConceptosIETU = Antes(1)
            gPARAMS02.ConceptosPrevisionSocial = Antes(2)
            gPARAMS02._2PorcientoSobreNomina = Antes(3)
            gPARAMS02.FondoAhorroCp = Antes(4)
        End Try
    End Sub

    ''' <summary>
    ''' CRYSTAL_SYTEFEN: without the year's accumulations, an anniversary premium under its cap (15 minimum wages of
    ''' 100) is exempt as it is and one above it only up to the cap, and no premium, proportional or captured, exempts
    ''' nothing; and a worker hired on 1 December is in his first year in January, so the aguinaldo, vacation and premium
    ''' provisions take his factor's first row (15 / 12 days, 25%) over 15 days at 365.
    ''' </summary>
    <Fact>
    Public Sub CrystalSytefenPremiumsExemptNoMoreThanTheyPayAndProvisionsTakeTheYearOfService()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        gPARAMS02.Frecuencia_PrimaVac = "PA"
        Dim F As New CLS_CRYSTAL_SYTEFEN
        Dim P As New CLS_PERIODO With {.FechaInicial = #3/1/2024#, .FechaFinal = #3/15/2024#, .Ejercicio = 2024, .IsBisiesto = True}
        For Each Caso As Double() In {New Double() {400, 1200, 1200}, New Double() {1000, 3000, 1500}}
            Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
            Dim T As New CLS_TRABAJADORc With {.FechaIngreso = #3/3/2020#, .SueldoDiario = Caso(0), .f_vaca = 12, .f_pvaca = 25}
            F.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(T, P, V, Nothing)
            Assert.Equal(Caso(1), V.Item("21").Total)
            Assert.Equal(Caso(2), V.Item("21").Exento)
            Assert.Equal(Caso(1) - Caso(2), V.Item("21").Gravado)
        Next
        Dim Z As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 PGR1 EXEN", "20 20A 21", "")
        F.p_21_PRIMA_VACACIONAL_PROPORCIONAL_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .f_pvaca = 25}, P, Z, Nothing)
        Assert.Equal(0.0, Z.Item("EX21").Total)
        Assert.Equal(0.0, Z.Item("21").Gravado)
        Dim K As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
        F.p_21_PRIMA_VACACIONAL_CAPTURADA_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .f_pvaca = 25}, P, K, Nothing)
        Assert.Equal(0.0, K.Item("EX21").Total)
        Assert.Equal(0.0, K.Item("21").Gravado)

        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Previa As Object = Tablas.GetField("dbTIPOSINTEGRACION").GetValue(Nothing)
        Dim Tipos As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            Tipos.Columns.Add(columna)
        Next
        Tipos.Rows.Add("A", "1", 15, 12, 25)
        Tipos.Rows.Add("A", "2", 30, 14, 50)
        Dim A As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #12/1/2023#}
        Dim S As New CLS_PERIODO With {.Categoria = "SEMANAL", .FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#}
        Try
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Tipos)
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM SEPD DPEND AGUI PVAC PROPV", "", "")
            C.Item("DNOM").Total = 15
            F.c_AGUI_PROVISION_AGUINALDO_(A, S, C)
            F.c_PVAC_PROVISION_VACACIONES_(A, S, C)
            F.c_PROPV_PROVISION_PRIMA_VACACIONES_(A, S, C)
            Assert.Equal(225.0, C.Item("AGUI").Total, 2)
            Assert.Equal(180.0, C.Item("PVAC").Total, 2)
            Assert.Equal(45.0, C.Item("PROPV").Total, 2)
        Finally
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Previa)
        End Try
    End Sub

    ''' <summary>
    ''' CRYSTAL_SYTEFEN's settlement (CLS_CRYSTAL_SYTEFEN_fin): the aguinaldo of a leave on 31 January 2024 runs from
    ''' 1 January of the leave year (15 / 365 x 31 at 365) and, equal to the 30 minimum wages of 15.50 left, is wholly
    ''' exempt; the indemnity takes its 3 months (90 days), not the 5 of seniority; the savings box pays the balance of its
    ''' deduction 64; and the worker's fund refund counts a missing company balance (54A) as 0.
    ''' </summary>
    <Fact>
    Public Sub CrystalSytefenSettlementPaysTheLeaveYearsAguinaldoTheIndemnityMonthsTheSavingsBoxAndAFundWithout54A()
        gPARAMS02.UMA_Diario = 15.5
        gPARAMS02.SalarioMinimoDf = 15.5
        Dim F As New CLS_CRYSTAL_SYTEFEN_fin
        Dim T As New CLS_TRABAJADORc With {.Clave = "7778", .SueldoDiario = 365, .PrestacionAguinaldo = 15}
        Dim N As New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = #1/1/2015#, .FechaBaja = #1/31/2024#, .IndemnizacionMeses = 3, .AntiguedadMeses = 5}
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 32 49Y 54B 42", "30 32 49Y 54B", "")
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, A, Conceptos("EX30", "", ""), N)
        Assert.Equal(465.0, A.Item("30").Total, 6)
        Assert.Equal(465.0, A.Item("30").Exento, 6)
        Assert.Equal(0.0, A.Item("30").Gravado, 6)
        F.p_32_Indemnizacion(T, New CLS_PERIODO, A, N)
        Assert.Equal(90.0, A.Item("32").Cap1)
        Assert.Equal(32850.0, A.Item("32").Total, 6)

        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "54", .Saldo = 5000})
        A.Item("42").Total = 200
        F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, A, Nothing, S)
        F.d_54B_DevFondoAhorroTrabajador(T, New CLS_PERIODO, A, Conceptos("54B", "", ""), S)
        Assert.Equal(1500.0, A.Item("49Y").Total)
        Assert.Equal(5400.0, A.Item("54B").Total)
    End Sub
    ''' <summary>
    ''' The settlements of CRYSTAL_SFO_504, CRYSTAL_SFO, CRYSTAL_SHAM and CRYSTAL_VTA: a captured 41C (2 days at 365)
    ''' adds to a captured 40B of 300.
    ''' </summary>
    <Fact>
    Public Sub CrystalSfo504SfoShamAndVtaSettlementsAddACaptured41CTo40B()
        Dim T As New CLS_TRABAJADORc With {.Clave = "7778", .SueldoDiario = 365}
        Dim Premios As New List(Of Double)
        For Each Clase As Integer In {1, 2, 3, 4}
            Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("40B 41C PGR1", "40B 41C", "")
            A.Item("40B").Capturado = True
            A.Item("40B").Cap1 = 300
            A.Item("41C").Capturado = True
            A.Item("41C").Cap1 = 2
            Select Case Clase
                Case 1
                    Dim F As New CLS_CRYSTAL_SFO_504_fin
                    F.p_40B_PREMIO_PUNTUALIDAD_A_FIN_(T, New CLS_PERIODO, A, Nothing, Nothing, Nothing)
                    F.p_41C_PREMIO_ASISTENCIA_CC_FIN_(T, New CLS_PERIODO, A, Nothing, Nothing, Nothing)
                Case 2
                    Dim F As New CLS_CRYSTAL_SFO_fin
                    F.p_40B_PREMIO_PUNTUALIDAD_A_FIN_(T, New CLS_PERIODO, A, Nothing, Nothing, Nothing)
                    F.p_41C_PREMIO_ASISTENCIA_CC_FIN_(T, New CLS_PERIODO, A, Nothing, Nothing, Nothing)
                Case 3
                    Dim F As New CLS_CRYSTAL_SHAM_fin
                    F.p_40B_PREMIO_PUNTUALIDAD_A_FIN_(T, New CLS_PERIODO, A, Nothing, Nothing, Nothing)
                    F.p_41C_PREMIO_ASISTENCIA_CC_FIN_(T, New CLS_PERIODO, A, Nothing, Nothing, Nothing)
                Case 4
                    Dim F As New CLS_CRYSTAL_VTA_fin
                    F.p_40B_PREMIO_PUNTUALIDAD_A_FIN_(T, New CLS_PERIODO, A, Nothing, Nothing, Nothing)
                    F.p_41C_PREMIO_ASISTENCIA_CC_FIN_(T, New CLS_PERIODO, A, Nothing, Nothing, Nothing)
            End Select
            Premios.Add(A.Item("40B").Total)
        Next
        Assert.Equal({1030.0, 1030.0, 1030.0, 1030.0}, Premios.ToArray())
    End Sub

    ''' <summary>
    ''' DRATAVO_518: a week given in two rows is paid once and a week with a row marked truncated is not paid, and
    ''' running the overtime again on the same concepts gives the same hours and exempt part; the 2% and IETU lists take
    ''' their keys whole (2 is not 02); a captured paid leave (02I, 2 days at 300) is paid positive; and a worker hired
    ''' on 1 December is in his first year in January, so the provisions, the proportional vacation and the weekly
    ''' aguinaldo take his factor's first row (15 / 12 days, 25%) over 15 days at 365.
    ''' </summary>
    <Fact>
    Public Sub Dratavo518OvertimePaysAWeekInTwoRowsOnceMatchesWholeKeysPaysCapturedLeaveAndTakesTheYearOfService()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_DRATAVO_518
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .ClaveCompania = "001", .TipoTrabajador = "S"}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 10C 11 17 EX17 18 EX18 PGR1 EXEN", "10 10C 11 17 18", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
        For vez As Integer = 1 To 2
            F.p_10_HORAS_EXTRAS_(T, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)
            Assert.Equal(6.0, C.Item("10").Cap1)
            Assert.Equal(600.0, C.Item("10").Total)
            Assert.Equal(300.0, C.Item("10").Exento)
            Assert.Equal(300.0, C.Item("EX10").Total)
        Next

        Dim Antes As Object() = {gPARAMS02.Conceptos2pSn, gPARAMS02.ConceptosIETU, gPARAMS02._2PorcientoSobreNomina}
        Try
            gPARAMS02.Conceptos2pSn = "01, 02,"
            gPARAMS02.ConceptosIETU = "01, 02"
            gPARAMS02._2PorcientoSobreNomina = 0.02
            Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("2%SN B2%N BIETU 02 2", "02 2", "")
            D.Item("02").Total = 1000
            D.Item("2").Total = 500
            F.c_DOS_POR_CIENTO_SN_(T, New CLS_PERIODO, D)
            Assert.Equal(1000.0, D.Item("B2%N").Total)
            Assert.Equal(20.0, D.Item("2%SN").Total, 6)
            Assert.Equal(1000.0, D.Item("BIETU").Total)
        Finally
            gPARAMS02.Conceptos2pSn = Antes(0)
            gPARAMS02.ConceptosIETU = Antes(1)
            gPARAMS02._2PorcientoSobreNomina = Antes(2)
        End Try

        Dim L As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC", "02I", "")
        L.Item("02I").Capturado = True
        L.Item("02I").Cap1 = 2
        F.p_02I_PermisoCSueldo(New CLS_TRABAJADORc With {.SueldoDiario = 300}, New CLS_PERIODO, L, Nothing, Nothing, Nothing)
        Assert.Equal(600.0, L.Item("02I").Total)

        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Previa As Object = Tablas.GetField("dbTIPOSINTEGRACION").GetValue(Nothing)
        Dim Tipos As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            Tipos.Columns.Add(columna)
        Next
        Tipos.Rows.Add("A", "1", 15, 12, 25)
        Tipos.Rows.Add("A", "2", 30, 14, 50)
        Dim A As New CLS_TRABAJADORc With {.Clave = "1001", .ClaveCompania = "001", .SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #12/1/2023#}
        Dim S As New CLS_PERIODO With {.Categoria = "SEMANAL", .FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#}
        Try
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Tipos)
            Dim P As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM DPEND AGUI PVAC PROPV 20A 21 30 EX30", "20A 21 30", "")
            P.Item("DNOM").Total = 15
            F.c_AGUI_PROVISION_AGUINALDO_(A, S, P)
            F.c_PVAC_PROVISION_VACACIONES_(A, S, P)
            F.c_PROPV_PROVISION_PRIMA_VACACIONES_(A, S, P)
            F.p_20A_VacacionesProporcionNom(A, S, P)
            Assert.Equal(225.0, P.Item("AGUI").Total, 2)
            Assert.Equal(180.0, P.Item("PVAC").Total, 2)
            Assert.Equal(45.0, P.Item("PROPV").Total, 2)
            Assert.Equal(180.0, P.Item("20A").Total, 2)
            F.p_30_AGUINALDONOM_(A, S, P, Conceptos("EX30", "", ""))
            Assert.Equal(225.0, P.Item("30").Total, 2)
        Finally
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Previa)
        End Try
    End Sub

    ''' <summary>
    ''' DRATAVO_518's settlement (CLS_DRATAVO_518_fin): the aguinaldo of a leave on 31 January 2024 runs from
    ''' 1 January of the leave year (15 / 365 x 31 at 365); one equal to the year's exempt (30 x 100) is wholly exempt; the
    ''' indemnity takes its 3 months (90 days), not the 5 of seniority; the savings box pays the balance of its deduction 64;
    ''' and the fund refund counts a missing balance 54A as 0.
    ''' </summary>
    <Fact>
    Public Sub Dratavo518SettlementPaysTheLeaveYearsAguinaldoTheIndemnityMonthsTheSavingsBoxAndAFundWithout54A()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_DRATAVO_518_fin
        Dim T As New CLS_TRABAJADORc With {.Clave = "7778", .SueldoDiario = 365, .PrestacionAguinaldo = 15}
        Dim N As New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = #1/1/2015#, .FechaBaja = #1/31/2024#, .IndemnizacionMeses = 3, .AntiguedadMeses = 5}
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 32 49Y 54B 42", "30 32 49Y", "54B")
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, A, Conceptos("EX30", "", ""), N)
        Assert.Equal(465.0, A.Item("30").Total, 6)
        F.p_32_Indemnizacion(T, New CLS_PERIODO, A, N)
        Assert.Equal(90.0, A.Item("32").Cap1)
        Assert.Equal(32850.0, A.Item("32").Total, 6)

        Dim K As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30", "30", "")
        K.Item("30").Capturado = True
        K.Item("30").Cap1 = 3000
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, K, Conceptos("EX30", "", ""), N)
        Assert.Equal(3000.0, K.Item("30").Exento)
        Assert.Equal(0.0, K.Item("30").Gravado)
        Assert.Equal(3000.0, K.Item("EX30").Total)

        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "54", .Saldo = 5000})
        F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, A, Nothing, S)
        Assert.Equal(1500.0, A.Item("49Y").Total)
        F.d_54B_DevFondoAhorroTrabajador(T, New CLS_PERIODO, A, Conceptos("54B", "", ""), S)
        Assert.Equal(5000.0, A.Item("54B").Total)
    End Sub
    ''' <summary>
    ''' DRATEREL: overtime pays a week given in two rows once (2 hours at 400 / 8 x 2, half of it exempt) and skips a
    ''' week with a row marked truncated; a holiday takes as exempt no more than the week's budget leaves (100 after 400 of
    ''' double hours), not the helper's 600; and paid leave pays its days, captured (1) or counted (2), at 400.
    ''' </summary>
    <Fact>
    Public Sub DraterelOvertimePaysAWeekInTwoRowsOnceSkipsATruncatedWeekCapsTheHolidayAndPaysLeave()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_DRATEREL
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400}
        Dim P As New CLS_PERIODO With {.Categoria = "SEMANAL"}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 10C 11 17 EX17 18 EX18 PGR1 EXEN", "10 10C 11 17 18", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 1})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 1})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
        F.p_10_HORAS_EXTRAS_(T, P, C, H)
        Assert.Equal(2.0, C.Item("10").Cap1)
        Assert.Equal(200.0, C.Item("10").Total)
        Assert.Equal(100.0, C.Item("EX10").Total)

        Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 10C 11 17 EX17 18 EX18 PGR1 EXEN", "10 10C 11 17 18", "")
        Dim W As New CLS_TIEMPoEXTRA_COLLECTION
        W.Add(New CLS_TIEMPoEXTRA With {.Semana = 3, .HorasExtraActuales = 8, .FestivoActual = 2})
        F.p_10_HORAS_EXTRAS_(T, P, D, W)
        Assert.Equal(400.0, D.Item("EX10").Total)
        Assert.Equal(1600.0, D.Item("17").Total)
        Assert.Equal(100.0, D.Item("17").Exento)
        Assert.Equal(100.0, D.Item("EX17").Total)

        For Each Capturado As Boolean In {True, False}
            Dim L As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC", "02I", "")
            L.Item("02I").Capturado = Capturado
            L.Item("02I").Cap1 = 1
            L.Item("DIASC").Total = 2
            F.p_02I_PermisoCSueldo(T, New CLS_PERIODO, L, Nothing, Nothing, Nothing)
            Assert.Equal(If(Capturado, 400.0, 800.0), L.Item("02I").Total)
        Next
    End Sub

    ''' <summary>
    ''' DRATEREL: the 2% and IETU lists take their keys whole, typed with spaces (2 is not 02), and the executive
    ''' pay's excluded departments and positions too, so department and position 1 are paid (13% of 365 for 15 days)
    ''' beside a list "10, 11".
    ''' </summary>
    <Fact>
    Public Sub DraterelMatchesWholeKeysInThePayrollTaxListsAndTheExecutivePaysExclusions()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_DRATEREL
        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Extras As Object = Tablas.GetField("gdtDATOsEXTRAS").GetValue(Nothing)
        Dim Antes As Object() = {gPARAMS02.Conceptos2pSn, gPARAMS02.ConceptosIETU, gPARAMS02._2PorcientoSobreNomina, gPARAMS02.NoPagaFondoDepto, gPARAMS02.NoPagaFondoPuesto}
        Try
            gPARAMS02.Conceptos2pSn = "01, 02,"
            gPARAMS02.ConceptosIETU = "01, 02"
            gPARAMS02._2PorcientoSobreNomina = 0.02
            Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("2%SN B2%N BIETU 02 2", "02 2", "")
            D.Item("02").Total = 1000
            D.Item("2").Total = 500
            F.c_DOS_POR_CIENTO_SN_(New CLS_TRABAJADORc, New CLS_PERIODO, D)
            Assert.Equal(1000.0, D.Item("B2%N").Total)
            Assert.Equal(20.0, D.Item("2%SN").Total, 6)
            Assert.Equal(1000.0, D.Item("BIETU").Total)

            Dim extra As New DataTable
            extra.Columns.Add("CLAVE_TRABAJADOR")
            extra.Columns.Add("COMP_EJECUTIVA", GetType(Boolean))
            extra.Rows.Add("1001", True)
            Tablas.GetField("gdtDATOsEXTRAS").SetValue(Nothing, extra)
            gPARAMS02.NoPagaFondoDepto = "10, 11"
            gPARAMS02.NoPagaFondoPuesto = "10, 11"
            Dim E As CLS_COLLECTION_CONCEPTOS = Conceptos("13 DVIG DVAC SEPD DIASC DPEND DAUS DIASO", "13", "")
            E.Item("DVIG").Total = 15
            F.p_13_COMPENSACION_EJECUTIVA_(New CLS_TRABAJADORc With {.Clave = "1001", .ClaveCompania = "001", .SueldoDiario = 365, .ClaveDepartamento = "1", .ClavePuesto = "1"},
                                           New CLS_PERIODO, E, Nothing, Nothing, Nothing)
            Assert.Equal(711.75, E.Item("13").Total, 6)
        Finally
            Tablas.GetField("gdtDATOsEXTRAS").SetValue(Nothing, Extras)
            gPARAMS02.Conceptos2pSn = Antes(0)
            gPARAMS02.ConceptosIETU = Antes(1)
            gPARAMS02._2PorcientoSobreNomina = Antes(2)
            gPARAMS02.NoPagaFondoDepto = Antes(3)
            gPARAMS02.NoPagaFondoPuesto = Antes(4)
        End Try
    End Sub

    ''' <summary>
    ''' DRATEREL: without the year's accumulations, an anniversary premium under its cap (15 minimum wages of 100)
    ''' is exempt as it is and one above it only up to the cap, and no premium, proportional or captured, exempts nothing;
    ''' and a worker hired on 1 December is in his first year in January, so the aguinaldo, vacation and premium provisions
    ''' take his factor's first row (15 / 12 days, 25%) over 15 days at 365.
    ''' </summary>
    <Fact>
    Public Sub DraterelPremiumsExemptNoMoreThanTheyPayAndProvisionsTakeTheYearOfService()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        gPARAMS02.Frecuencia_PrimaVac = "PA"
        Dim F As New CLS_DRATEREL
        Dim P As New CLS_PERIODO With {.FechaInicial = #3/1/2024#, .FechaFinal = #3/15/2024#, .Ejercicio = 2024, .IsBisiesto = True}
        For Each Caso As Double() In {New Double() {400, 1200, 1200}, New Double() {1000, 3000, 1500}}
            Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
            Dim T As New CLS_TRABAJADORc With {.ClaveCompania = "001", .CategoriaFactor = "S", .FechaIngreso = #3/3/2020#, .SueldoDiario = Caso(0), .f_vaca = 12, .f_pvaca = 25}
            F.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(T, P, V, Nothing)
            Assert.Equal(Caso(1), V.Item("21").Total)
            Assert.Equal(Caso(2), V.Item("21").Exento)
            Assert.Equal(Caso(1) - Caso(2), V.Item("21").Gravado)
        Next
        Dim Z As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 PGR1 EXEN", "20 20A 21", "")
        F.p_21_PRIMA_VACACIONAL_PROPORCIONAL_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .f_pvaca = 25}, P, Z, Nothing)
        Assert.Equal(0.0, Z.Item("EX21").Total)
        Assert.Equal(0.0, Z.Item("21").Gravado)
        Dim K As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
        F.p_21_PRIMA_VACACIONAL_CAPTURADA_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .f_pvaca = 25}, P, K, Nothing)
        Assert.Equal(0.0, K.Item("EX21").Total)
        Assert.Equal(0.0, K.Item("21").Gravado)

        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Previa As Object = Tablas.GetField("dbTIPOSINTEGRACION").GetValue(Nothing)
        Dim Tipos As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            Tipos.Columns.Add(columna)
        Next
        Tipos.Rows.Add("A", "1", 15, 12, 25)
        Tipos.Rows.Add("A", "2", 30, 14, 50)
        Dim A As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #12/1/2023#}
        Dim S As New CLS_PERIODO With {.Categoria = "SEMANAL", .FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#}
        Try
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Tipos)
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM SEPD DPEND AGUI PVAC PROPV", "", "")
            C.Item("DNOM").Total = 15
            F.c_AGUI_PROVISION_AGUINALDO_(A, S, C)
            F.c_PVAC_PROVISION_VACACIONES_(A, S, C)
            F.c_PROPV_PROVISION_PRIMA_VACACIONES_(A, S, C)
            Assert.Equal(225.0, C.Item("AGUI").Total, 2)
            Assert.Equal(180.0, C.Item("PVAC").Total, 2)
            Assert.Equal(45.0, C.Item("PROPV").Total, 2)
        Finally
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Previa)
        End Try
    End Sub

    ''' <summary>
    ''' DRATEREL's settlement (CLS_DRATEREL_fin): the aguinaldo of a leave on 31 January 2024 runs from 1 January of
    ''' the leave year (15 / 365 x 31 at 365); an aguinaldo of exactly the 3,000 the cap leaves is wholly exempt; and the
    ''' savings box pays the balance of its deduction 64.
    ''' </summary>
    <Fact>
    Public Sub DraterelSettlementPaysTheLeaveYearsAguinaldoExemptsItAtTheCapAndPaysTheSavingsBox()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_DRATEREL_fin
        Dim T As New CLS_TRABAJADORc With {.Clave = "7778", .SueldoDiario = 365, .PrestacionAguinaldo = 15}
        Dim Baja As New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = #1/1/2015#, .FechaBaja = #1/31/2024#}
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 49Y", "30 49Y", "")
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, A, Conceptos("EX30", "", ""), Baja)
        Assert.Equal(465.0, A.Item("30").Total, 6)

        Dim B As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30", "30", "")
        B.Item("30").Capturado = True
        B.Item("30").Cap2 = 3000
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, B, Conceptos("EX30", "", ""), Baja)
        Assert.Equal(3000.0, B.Item("EX30").Total)
        Assert.Equal(0.0, B.Item("30").Gravado)

        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
        F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, A, Nothing, S)
        Assert.Equal(1500.0, A.Item("49Y").Total)
    End Sub

    ''' <summary>
    ''' DRATAVO: without the year's accumulations, no proportional or captured vacation premium exempts nothing;
    ''' and a worker hired on 1 December is in his first year in January, so the proportional vacation (20A), the
    ''' payroll aguinaldo and the aguinaldo, vacation and premium provisions take his factor's first row (15 / 12 days,
    ''' 25%) over 15 days at 365.
    ''' </summary>
    <Fact>
    Public Sub DratavoPremiumsExemptNoMoreThanTheyPayAndTheYearOfServiceIsCompletedYears()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_DRATAVO
        Dim P As New CLS_PERIODO With {.FechaInicial = #3/1/2024#, .FechaFinal = #3/15/2024#, .Ejercicio = 2024}
        Dim Z As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 PGR1 EXEN", "20 20A 21", "")
        F.p_21_PRIMA_VACACIONAL_PROPORCIONAL_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .f_pvaca = 25}, P, Z, Nothing)
        Assert.Equal(0.0, Z.Item("EX21").Total)
        Assert.Equal(0.0, Z.Item("21").Gravado)
        Dim K As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
        F.p_21_PRIMA_VACACIONAL_CAPTURADA_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .f_pvaca = 25}, P, K, Nothing)
        Assert.Equal(0.0, K.Item("EX21").Total)
        Assert.Equal(0.0, K.Item("21").Gravado)

        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Previa As Object = Tablas.GetField("dbTIPOSINTEGRACION").GetValue(Nothing)
        Dim Tipos As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            Tipos.Columns.Add(columna)
        Next
        Tipos.Rows.Add("A", "1", 15, 12, 25)
        Tipos.Rows.Add("A", "2", 30, 14, 50)
        Dim A As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #12/1/2023#}
        Dim S As New CLS_PERIODO With {.Categoria = "SEMANAL", .FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#}
        Try
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Tipos)
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM SEPD DPEND AGUI PVAC PROPV 20A 21 30 EX30", "20A 21 30", "")
            C.Item("DNOM").Total = 15
            F.c_AGUI_PROVISION_AGUINALDO_(A, S, C)
            F.c_PVAC_PROVISION_VACACIONES_(A, S, C)
            F.c_PROPV_PROVISION_PRIMA_VACACIONES_(A, S, C)
            F.p_20A_VacacionesProporcionNom(A, S, C)
            F.p_30_AGUINALDONOM_(A, S, C, Nothing)
            Assert.Equal(225.0, C.Item("AGUI").Total, 2)
            Assert.Equal(180.0, C.Item("PVAC").Total, 2)
            Assert.Equal(45.0, C.Item("PROPV").Total, 2)
            Assert.Equal(180.0, C.Item("20A").Total, 2)
            Assert.Equal(225.0, C.Item("30").Total, 2)
        Finally
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Previa)
        End Try
    End Sub

    ''' <summary>
    ''' DRATAVO: a week of overtime given in two rows is paid once and a week with a row marked truncated is not
    ''' paid, whichever of its rows comes last; and the 2% payroll tax and IETU lists, holding 15, take 15 but not 5.
    ''' </summary>
    <Fact>
    Public Sub DratavoPaysAnOvertimeWeekInTwoRowsOnceSkipsATruncatedWeekAndMatchesWholeKeys()
        ConTablas(
            Sub()
                Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .ClaveSucursal = "1"}
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 10C 11 17 EX17 18 EX18 PGR1 EXEN", "10 10C 11 17 18", "")
                Dim H As New CLS_TIEMPoEXTRA_COLLECTION
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3})
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3})
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 2, .IsSemanaTrunca = True})
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 2})
                Call New CLS_DRATAVO().p_10_HORAS_EXTRAS_(T, New CLS_PERIODO, C, H)
                Assert.Equal(6.0, C.Item("10").Cap1)
                Assert.Equal(600.0, C.Item("10").Total)
            End Sub)
        Dim Antes As Object() = {gPARAMS02.Conceptos2pSn, gPARAMS02.ConceptosIETU, gPARAMS02._2PorcientoSobreNomina}
        Try
            gPARAMS02.Conceptos2pSn = "15,"
            gPARAMS02.ConceptosIETU = "15"
            gPARAMS02._2PorcientoSobreNomina = 0.02
            Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("5 15 2%SN B2%N BIETU", "5 15", "")
            D.Item("5").Total = 100
            D.Item("15").Total = 100
            Call New CLS_DRATAVO().c_DOS_POR_CIENTO_SN_(New CLS_TRABAJADORc, New CLS_PERIODO, D)
            Assert.Equal(100.0, D.Item("B2%N").Total)
            Assert.Equal(2.0, D.Item("2%SN").Total, 6)
            Assert.Equal(100.0, D.Item("BIETU").Total)
        Finally
            gPARAMS02.Conceptos2pSn = Antes(0)
            gPARAMS02.ConceptosIETU = Antes(1)
            gPARAMS02._2PorcientoSobreNomina = Antes(2)
        End Try
    End Sub

    ''' <summary>
    ''' DRATAVO's settlement (CLS_DRATAVO_fin): the aguinaldo of a leave on 31 January 2024 runs from 1 January of
    ''' the leave year (15 / 365 x 31 at 365) and, equal to the 30 minimum wages of 15.50 left, is wholly exempt; the
    ''' savings box pays the balance of its deduction 64; and the worker's fund refund counts a missing company balance
    ''' (54A) as 0.
    ''' </summary>
    <Fact>
    Public Sub DratavoSettlementPaysTheLeaveYearsAguinaldoExemptsItAtTheCapAndPaysTheSavingsBoxAndAFundWithout54A()
        gPARAMS02.UMA_Diario = 15.5
        gPARAMS02.SalarioMinimoDf = 15.5
        Dim F As New CLS_DRATAVO_fin
        Dim T As New CLS_TRABAJADORc With {.Clave = "7778", .SueldoDiario = 365, .PrestacionAguinaldo = 15}
        Dim N As New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = #1/1/2015#, .FechaBaja = #1/31/2024#}
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 49Y 54B 42", "30 49Y 54B", "")
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, A, Conceptos("EX30", "", ""), N)
        Assert.Equal(465.0, A.Item("30").Total, 6)
        Assert.Equal(465.0, A.Item("30").Exento, 6)
        Assert.Equal(0.0, A.Item("30").Gravado, 6)

        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "54", .Saldo = 5000})
        A.Item("42").Total = 200
        F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, A, Nothing, S)
        F.d_54B_DevFondoAhorroTrabajador(T, New CLS_PERIODO, A, Conceptos("54B", "", ""), S)
        Assert.Equal(1500.0, A.Item("49Y").Total)
        Assert.Equal(5400.0, A.Item("54B").Total)
    End Sub

    ''' <summary>
    ''' DISENOS: overtime pays a week given in two rows once (6 hours at 400 / 8 x 2, half of it exempt) and skips a
    ''' week whose first row is truncated; and paid leave pays its days, captured (1) or counted (2), at 400.
    ''' </summary>
    <Fact>
    Public Sub DisenosOvertimePaysAWeekInTwoRowsOnceSkipsATruncatedWeekAndPaysLeave()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_DISENOS
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 10C 11 17 EX17 18 EX18 PGR1 EXEN", "10 10C 11 17 18", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
        F.p_10_HORAS_EXTRAS_(T, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)
        Assert.Equal(6.0, C.Item("10").Cap1)
        Assert.Equal(600.0, C.Item("10").Total)
        Assert.Equal(300.0, C.Item("EX10").Total)

        For Each Capturado As Boolean In {True, False}
            Dim L As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC", "02I", "")
            L.Item("02I").Capturado = Capturado
            L.Item("02I").Cap1 = 1
            L.Item("DIASC").Total = 2
            F.p_02I_PermisoCSueldo(T, New CLS_PERIODO, L, Nothing, Nothing, Nothing)
            Assert.Equal(If(Capturado, 400.0, 800.0), L.Item("02I").Total)
        Next
    End Sub

    ''' <summary>
    ''' DISENOS: the 2%, IETU and social-welfare lists take their keys whole, typed with spaces (2 is not 02, 5 is not
    ''' 45); the projected tax counts this period's PSGR once (2000 + 800 taxes as 2800 over a 30-day month); and a monthly
    ''' period charges a fixed INFONAVIT credit of 3000 over its 30 days.
    ''' </summary>
    <Fact>
    Public Sub DisenosMatchesWholeKeysTaxesPsgrOnceAndChargesAMonthlyCredit()
        Dim F As New CLS_DISENOS
        Dim Antes As Object() = {gPARAMS02.Conceptos2pSn, gPARAMS02.ConceptosIETU, gPARAMS02.ConceptosPrevisionSocial, gPARAMS02._2PorcientoSobreNomina,
                                 gPARAMS02.DiasProyecta}
        Try
            gPARAMS02.Conceptos2pSn = "01, 02,"
            gPARAMS02.ConceptosIETU = "01, 02"
            gPARAMS02.ConceptosPrevisionSocial = "27, 45,"
            gPARAMS02._2PorcientoSobreNomina = 0.02
            Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("2%SN B2%N BIETU 02 2", "02 2", "")
            D.Item("02").Total = 1000
            D.Item("2").Total = 500
            F.c_DOS_POR_CIENTO_SN_(New CLS_TRABAJADORc, New CLS_PERIODO, D)
            Assert.Equal(1000.0, D.Item("B2%N").Total)
            Assert.Equal(20.0, D.Item("2%SN").Total, 6)
            Assert.Equal(1000.0, D.Item("BIETU").Total)
            Dim W As CLS_COLLECTION_CONCEPTOS = Conceptos("45 5 49 EX49", "45 5", "")
            W.Item("45").Total = 1000
            W.Item("5").Total = 300
            F.c_49_PREVISION_SOCIAL_(New CLS_TRABAJADORc, New CLS_PERIODO, W)
            Assert.Equal(1000.0, W.Item("49").Total)

            gPARAMS02.DiasProyecta = 30
            Dim Impuesto As New List(Of Double)
            For Each Psgr As Double In {800, 0}
                Dim Z As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG SEPD DPEND DVAC DIASC DAUS DINCAP PGR1 PSGR IMP1 SUBS CRED 51 51A 800 PERC", "", "")
                Z.Item("DVIG").Total = 30
                Z.Item("PGR1").Total = 2800 - Psgr
                Z.Item("PSGR").Total = Psgr
                F.d_51_ISPT_(New CLS_TRABAJADORc With {.Clave = "1001"}, New CLS_PERIODO, Z, Conceptos("DVIG SEPD DPEND DVAC DIASC DAUS DINCAP PGR1 PSGR IMP1 CRED", "", ""))
                Impuesto.Add(Z.Item("IMP1").Total)
            Next
            Assert.NotEqual(0.0, Impuesto(1))
            Assert.Equal(Impuesto(1), Impuesto(0), 6)
        Finally
            gPARAMS02.Conceptos2pSn = Antes(0)
            gPARAMS02.ConceptosIETU = Antes(1)
            gPARAMS02.ConceptosPrevisionSocial = Antes(2)
            gPARAMS02._2PorcientoSobreNomina = Antes(3)
            gPARAMS02.DiasProyecta = Antes(4)
        End Try

        Dim M As New CLS_PERIODO With {.Categoria = "MENSUAL", .FechaInicial = New Date(2024, 1, 1), .FechaFinal = New Date(2024, 1, 31), .Dias = 30, .SecuenciasMes = 1}
        Dim I As CLS_COLLECTION_CONCEPTOS = Conceptos("56 DNOM DVAC DIASC DPEND SEPD", "", "56")
        I.Item("DNOM").Total = 30
        F.d_56_CreditoInfonavit(New CLS_TRABAJADORc With {.Clave = "1001", .TipoCredito = 2, .ValorCredito = 3000}, M, I, Nothing, Nothing, Nothing)
        Assert.Equal(3000.0, I.Item("56").Total, 6)
    End Sub

    ''' <summary>
    ''' DISENOS: without the year's accumulations, an anniversary premium under its cap (15 minimum wages of 100) is
    ''' exempt as it is and one above it only up to the cap, and no premium, proportional or captured, exempts nothing; and
    ''' a worker hired on 1 December is in his first year in January, so the aguinaldo, vacation and premium provisions take
    ''' his factor's first row (15 / 12 days, 25%) over 15 days at 365.
    ''' </summary>
    <Fact>
    Public Sub DisenosPremiumsExemptNoMoreThanTheyPayAndProvisionsTakeTheYearOfService()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        gPARAMS02.Frecuencia_PrimaVac = "PA"
        Dim F As New CLS_DISENOS
        Dim P As New CLS_PERIODO With {.FechaInicial = #3/1/2024#, .FechaFinal = #3/15/2024#, .Ejercicio = 2024, .IsBisiesto = True}
        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Previa As Object = Tablas.GetField("dbTIPOSINTEGRACION").GetValue(Nothing)
        Dim Tipos As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            Tipos.Columns.Add(columna)
        Next
        Tipos.Rows.Add("A", "1", 15, 12, 25)
        Tipos.Rows.Add("A", "2", 30, 14, 50)
        Tipos.Rows.Add("A", "4", 15, 12, 25)
        Try
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Tipos)
            For Each Caso As Double() In {New Double() {400, 1200, 1200}, New Double() {1000, 3000, 1500}}
                Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
                F.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(New CLS_TRABAJADORc With {.FechaIngreso = #3/3/2020#, .SueldoDiario = Caso(0), .TipoTrabajador = "A"}, P, V, Nothing)
                Assert.Equal(Caso(1), V.Item("21").Total)
                Assert.Equal(Caso(2), V.Item("21").Exento)
                Assert.Equal(Caso(1) - Caso(2), V.Item("21").Gravado)
            Next
            Dim Z As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 PGR1 EXEN", "20 20A 21", "")
            F.p_21_PRIMA_VACACIONAL_PROPORCIONAL_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .f_pvaca = 25}, P, Z, Nothing)
            Assert.Equal(0.0, Z.Item("EX21").Total)
            Assert.Equal(0.0, Z.Item("21").Gravado)
            Dim K As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
            F.p_21_PRIMA_VACACIONAL_CAPTURADA_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .f_pvaca = 25}, P, K, Nothing)
            Assert.Equal(0.0, K.Item("EX21").Total)
            Assert.Equal(0.0, K.Item("21").Gravado)

            Dim A As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #12/1/2023#}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM SEPD DPEND AGUI PROCN PVAC PROPV", "", "")
            C.Item("DNOM").Total = 15
            Dim S As New CLS_PERIODO With {.Categoria = "SEMANAL", .FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#}
            F.c_AGUI_PROVISION_AGUINALDO_(A, S, C)
            F.c_PVAC_PROVISION_VACACIONES_(A, S, C)
            F.c_PROPV_PROVISION_PRIMA_VACACIONES_(A, S, C)
            Assert.Equal(225.0, C.Item("AGUI").Total, 2)
            Assert.Equal(180.0, C.Item("PVAC").Total, 2)
            Assert.Equal(45.0, C.Item("PROPV").Total, 2)
        Finally
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Previa)
        End Try
    End Sub

    ''' <summary>
    ''' DISENOS's settlement (CLS_DISENOS_fin): the aguinaldo of a leave on 31 January 2024 runs from 1 January of the
    ''' leave year, its 31 days counted once (15 / 365 x 31 at 365), and, equal to the 30 minimum wages of 15.50 left, is
    ''' wholly exempt; the savings box pays the balance of its deduction 64; and a captured fund not marked for the
    ''' settlement is dropped with its exempt part.
    ''' </summary>
    <Fact>
    Public Sub DisenosSettlementPaysTheLeaveYearsAguinaldoOnceExemptsItAtTheCapAndPaysTheSavingsBox()
        gPARAMS02.UMA_Diario = 15.5
        gPARAMS02.SalarioMinimoDf = 15.5
        Dim F As New CLS_DISENOS_fin
        Dim T As New CLS_TRABAJADORc With {.Clave = "7778", .SueldoDiario = 365, .PrestacionAguinaldo = 15}
        Dim N As New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = #1/1/2015#, .FechaBaja = #1/31/2024#}
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 49Y", "30 49Y", "")
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, A, Conceptos("EX30", "", ""), N)
        Assert.Equal(465.0, A.Item("30").Total, 6)
        Assert.Equal(465.0, A.Item("30").Exento, 6)
        Assert.Equal(0.0, A.Item("30").Gravado, 6)

        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
        F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, A, Nothing, S)
        Assert.Equal(1500.0, A.Item("49Y").Total)

        Dim K As CLS_COLLECTION_CONCEPTOS = Conceptos("42 EX42 PSGR DINCAP DIAST DIASM DVAC DNOM SEPD DPEND DIASO", "42", "")
        K.Item("42").Capturado = True
        K.Item("42").Cap1 = 500
        F.p_42_FondoAhorro(T, New CLS_PERIODO, K, Conceptos("EX42", "", ""), S, Nothing, "F")
        Assert.Equal(0.0, K.Item("42").Total)
        Assert.Equal(0.0, K.Item("EX42").Total)
        Assert.Equal(0.0, K.Item("PSGR").Total)
    End Sub

    ''' <summary>
    ''' CYVEVIK: overtime skips a week whose first row is truncated and pays a week given in two rows once (8 double
    ''' hours at 200 / 8 x 2); a week's 4 double hours, holiday and rest day at 200 exempt 100, 200 and 200, the whole
    ''' 5 x 100 cap; and paid leave of 2 days at 400 is paid positive whether captured or counted, as the days in force
    ''' leave DIASC out.
    ''' </summary>
    <Fact>
    Public Sub CyvevikOvertimePaysAWeekInTwoRowsOnceSkipsATruncatedWeekKeepsTheCapAndPaysLeave()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CYVEVIK
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 10C 11 17 EX17 18 EX18 PGR1 EXEN", "10 10C 11 17 18", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 4})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 4})
        F.p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 200}, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)
        Assert.Equal(8.0, C.Item("10").Cap1)
        Assert.Equal(400.0, C.Item("10").Total, 6)

        Dim W As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 10C 11 17 EX17 18 EX18 PGR1 EXEN", "10 10C 11 17 18", "")
        Dim S As New CLS_TIEMPoEXTRA_COLLECTION
        S.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 4, .FestivoActual = 1, .DescansoActuales = 1})
        F.p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 200}, New CLS_PERIODO With {.Categoria = "SEMANAL"}, W, S)
        Assert.Equal(100.0, W.Item("EX10").Total, 6)
        Assert.Equal(200.0, W.Item("EX17").Total, 6)
        Assert.Equal(200.0, W.Item("18").Exento, 6)

        For Each Capturado As Boolean In {True, False}
            Dim L As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC", "02I", "")
            L.Item("02I").Capturado = Capturado
            L.Item("02I").Cap1 = If(Capturado, 2, 0)
            L.Item("DIASC").Total = If(Capturado, 0, 2)
            F.p_02I_PermisoCSueldo(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO, L, Nothing, Nothing, Nothing)
            Assert.Equal(800.0, L.Item("02I").Total)
        Next
    End Sub

    ''' <summary>
    ''' CYVEVIK: without the year's accumulations, an anniversary premium (12 days at 25%) under its cap of 15 wages
    ''' of 100 is exempt as it is and one above it only up to the cap, and a proportional or captured-mode premium of
    ''' nothing exempts nothing; and a monthly period prorates a fixed punctuality bonus of 600 over its 30 days.
    ''' </summary>
    <Fact>
    Public Sub CyvevikPremiumsExemptNoMoreThanTheyPayAndAMonthlyBonusIsProrated()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CYVEVIK
        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Previa As Object = Tablas.GetField("dbTIPOSINTEGRACION").GetValue(Nothing)
        Dim Antes As Object = gPARAMS02.Frecuencia_PrimaVac
        Dim Cp As Double = gPARAMS02.PremioPuntualidadCp
        Dim Cc As Double = gPARAMS02.PremioPuntualidadCc
        Dim Tipos As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_vacaciones", "porcentaje_prima"}
            Tipos.Columns.Add(columna)
        Next
        Tipos.Rows.Add("A", "4", 12, 25)
        Try
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Tipos)
            gPARAMS02.Frecuencia_PrimaVac = "PA"
            Dim P As New CLS_PERIODO With {.FechaInicial = #3/1/2024#, .FechaFinal = #3/15/2024#, .Ejercicio = 2024, .IsBisiesto = True}
            For Each Caso As Double() In {New Double() {400, 1200, 1200}, New Double() {1000, 3000, 1500}}
                Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
                Dim T As New CLS_TRABAJADORc With {.TipoTrabajador = "A", .FechaIngreso = #3/3/2020#, .SueldoDiario = Caso(0)}
                F.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(T, P, V, Nothing)
                Assert.Equal(Caso(1), V.Item("21").Total, 6)
                Assert.Equal(Caso(2), V.Item("21").Exento, 6)
                Assert.Equal(Caso(1) - Caso(2), V.Item("21").Gravado, 6)
            Next

            Dim Z As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 PGR1 EXEN", "20 20A 21", "")
            F.p_21_PRIMA_VACACIONAL_PROPORCIONAL_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .f_pvaca = 25}, P, Z, Nothing)
            F.p_21_PRIMA_VACACIONAL_CAPTURADA_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .f_pvaca = 25}, P, Z, Nothing)
            Assert.Equal(0.0, Z.Item("EX21").Total)
            Assert.Equal(0.0, Z.Item("21").Exento)

            gPARAMS02.PremioPuntualidadCp = 0
            gPARAMS02.PremioPuntualidadCc = 600
            Dim B As CLS_COLLECTION_CONCEPTOS = Conceptos("40 DNOM DVIG SEPD DPEND DAUS", "40", "")
            B.Item("DNOM").Total = 30
            B.Item("DVIG").Total = 30
            F.p_40_PremioPuntualidad(New CLS_TRABAJADORc With {.Clave = "1001", .CategoriaFactor = "C", .SueldoDiario = 400}, New CLS_PERIODO With {.Categoria = "MENSUAL", .Dias = 30}, B, Nothing, Nothing, Nothing)
            Assert.Equal(600.0, B.Item("40").Total, 6)
        Finally
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Previa)
            gPARAMS02.Frecuencia_PrimaVac = Antes
            gPARAMS02.PremioPuntualidadCp = Cp
            gPARAMS02.PremioPuntualidadCc = Cc
        End Try
    End Sub

    ''' <summary>
    ''' CYVEVIK_fin and CRYSTAL_VTA_030_fin: an aguinaldo of 3,000, exactly the 30 wages of 100 the cap leaves, is
    ''' wholly exempt; and CYVEVIK's savings-box payout is the balance kept on 64.
    ''' </summary>
    <Fact>
    Public Sub CyvevikAndCrystalVta030SettlementsExemptAnAguinaldoAtTheCapAndPayTheSavingsBox()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 300}
        Dim Q As New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01"}
        Dim Y As New CLS_CYVEVIK_fin
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 49Y", "30 49Y", "")
        C.Item("30").Capturado = True
        C.Item("30").Cap1 = 10
        Y.p_30_AguinaldoProporcion(T, New CLS_PERIODO, C, Conceptos("EX30", "", ""), Q)
        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
        Y.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, C, Nothing, S)
        Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30", "30", "")
        V.Item("30").Capturado = True
        V.Item("30").Cap1 = 3000
        Call New CLS_CRYSTAL_VTA_030_fin().p_30_AguinaldoProporcion(T, New CLS_PERIODO, V, Conceptos("EX30", "", ""), Q)
        For Each A As CLS_COLLECTION_CONCEPTOS In {C, V}
            Assert.Equal(3000.0, A.Item("30").Exento, 6)
            Assert.Equal(0.0, A.Item("30").Gravado, 6)
        Next
        Assert.Equal(1500.0, C.Item("49Y").Total)
    End Sub

    ''' <summary>
    ''' CRYSTAL_VTA_030: paid leave of 2 days at 400 is paid positive whether captured or counted, as the days in
    ''' force leave DIASC out; and company 005's branch 005 pays its union dues of 200 at month end only.
    ''' </summary>
    <Fact>
    Public Sub CrystalVta030PaysLeaveAndChargesDuesAtTheMonthsEnd()
        Dim F As New CLS_CRYSTAL_VTA_030
        For Each Capturado As Boolean In {True, False}
            Dim L As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC", "02I", "")
            L.Item("02I").Capturado = Capturado
            L.Item("02I").Cap1 = If(Capturado, 2, 0)
            L.Item("DIASC").Total = If(Capturado, 0, 2)
            F.p_02I_PermisoCSueldo(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO, L, Nothing, Nothing, Nothing)
            Assert.Equal(800.0, L.Item("02I").Total)
        Next

        Dim Antes As Double = gPARAMS02.CuotaSindicalMonto
        Try
            gPARAMS02.CuotaSindicalMonto = 200
            For Each MesFin As Boolean In {False, True}
                Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .CategoriaFactor = "S", .SueldoDiario = 300, .ClaveCompania = "005", .ClaveSucursal = "005", .TipoTrabajador = "S"}
                Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("58 DNOM DVAC DPEND", "", "58")
                D.Item("DNOM").Total = 15
                F.d_58_CUOTA_SINDICAL_(T, New CLS_PERIODO With {.MesFin = MesFin}, D, Conceptos("58", "", ""))
                Assert.Equal(If(MesFin, 200.0, 0.0), D.Item("58").Total)
            Next
        Finally
            gPARAMS02.CuotaSindicalMonto = Antes
        End Try
    End Sub

    ''' <summary>
    ''' DALVOBEX: 2 captured triple hours at 400 / 8 x 3 are paid and kept as 2, not doubled; a premium captured as
    ''' 0.25 or 0.5 of 10 vacation days at the integrated 400 pays 1,000 or 2,000, exempt as it is under the cap of 15
    ''' wages of 100 and only up to it above; and the 2% list takes its keys whole (1 is not 01).
    ''' </summary>
    <Fact>
    Public Sub DalvobexKeepsCapturedTripleHoursPaysACapturedPremiumExemptUpToTheCapAndMatchesWholeKeys()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_DALVOBEX
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("01 40 41 DVIG 10 EX10 11 17 EX17 18 EX18 PGR1 EXEN", "01 40 41 10 11 17 18", "")
        C.Item("11").Cap1 = 2
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 4})
        F.p_10_HORAS_EXTRAS_(T, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)
        Assert.Equal(2.0, C.Item("11").Cap1)
        Assert.Equal(300.0, C.Item("11").Total, 6)

        For Each Caso As Double() In {New Double() {0.25, 1000, 1000}, New Double() {0.5, 2000, 1500}}
            Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("01 40 41 DVIG DIAS 20 21", "01 20 21", "")
            V.Item("01").Total = 6000
            V.Item("DVIG").Total = 15
            V.Item("DIAS").Total = 10
            V.Item("21").Capturado = True
            V.Item("21").Cap3 = Caso(0)
            F.p_21_PRIMA_VACACIONAL_(T, New CLS_PERIODO, V, Nothing)
            Assert.Equal(Caso(1), V.Item("21").Total, 6)
            Assert.Equal(Caso(2), V.Item("21").Exento, 6)
            Assert.Equal(Caso(1) - Caso(2), V.Item("21").Gravado, 6)
        Next

        Dim Lista As String = gPARAMS02.Conceptos2pSn
        Dim Tasa As Double = gPARAMS02._2PorcientoSobreNomina
        Try
            gPARAMS02.Conceptos2pSn = "01,02,"
            gPARAMS02._2PorcientoSobreNomina = 0.02
            Dim N As CLS_COLLECTION_CONCEPTOS = Conceptos("01 1 2%SN", "01 1", "")
            N.Item("01").Total = 1000
            N.Item("1").Total = 500
            F.c_DOS_POR_CIENTO_SN_(T, New CLS_PERIODO, N)
            Assert.Equal(20.0, N.Item("2%SN").Total, 6)
        Finally
            gPARAMS02.Conceptos2pSn = Lista
            gPARAMS02._2PorcientoSobreNomina = Tasa
        End Try
    End Sub

    ''' <summary>
    ''' DALVOBEX_fin: a premium captured as 25% of the settlement's vacation pay of 4,000 pays 1,000; an aguinaldo of
    ''' 3,000, exactly the 30 wages of 100 the cap leaves, is wholly exempt; and indemnity given as 3 months pays 90 days
    ''' at 400.
    ''' </summary>
    <Fact>
    Public Sub DalvobexSettlementPaysTheCapturedPremiumExemptsTheAguinaldoAtTheCapAndPaysTheIndemnityMonths()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_DALVOBEX_fin
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("01 40 41 23 24 DVIG 20A 21 EX21 30 EX30 32", "01 20A 21 30 32", "")
        C.Item("20A").Total = 4000
        C.Item("21").Capturado = True
        C.Item("21").Cap3 = 25
        F.p_21_PRIMA_VACACIONAL_FIN_(T, New CLS_PERIODO, C, Nothing)
        Assert.Equal(1000.0, C.Item("21").Total, 6)
        C.Item("30").Capturado = True
        C.Item("30").Cap1 = 3000
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, C, Conceptos("EX30", "", ""))
        Assert.Equal(3000.0, C.Item("30").Exento, 6)
        Assert.Equal(0.0, C.Item("30").Gravado, 6)
        F.p_32_Indemnizacion(T, New CLS_PERIODO, C, New FINIQUITOS.CLS_FINIQUITO With {.IndemnizacionMeses = 3})
        Assert.Equal(90.0, C.Item("32").Cap1)
        Assert.Equal(36000.0, C.Item("32").Total)
    End Sub

    ''' <summary>
    ''' DRATEREL_514: overtime pays a week given in two rows once (6 hours at 400 / 8 x 2, half exempt) and skips a
    ''' week whose first row is truncated; a rest day worked in a fortnight exempts one week's 5 x 100, however many rows
    ''' the week has; fixed overtime exempts nothing once 10 and 17 hold the 5 x 100; the social welfare, 2% and IETU lists
    ''' take their keys whole, typed with spaces (47 is not 147), and EX49 stops at the minimum wage of the paid day; and
    ''' captured paid leave (2 days at 300) is paid.
    ''' </summary>
    <Fact>
    Public Sub Draterel514OvertimePaysAWeekInTwoRowsOnceExemptsOneWeeksRestMatchesWholeKeysAndPaysCapturedLeave()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_DRATEREL_514
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400}
        Dim Claves As String = "10 EX10 10C 11 17 EX17 18 EX18 PGR1 EXEN"
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos(Claves, "10 10C 11 17 18", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
        F.p_10_HORAS_EXTRAS_(T, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)
        Assert.Equal(6.0, C.Item("10").Cap1)
        Assert.Equal(600.0, C.Item("10").Total)
        Assert.Equal(300.0, C.Item("EX10").Total)

        Dim R As CLS_COLLECTION_CONCEPTOS = Conceptos(Claves, "10 10C 11 17 18", "")
        Dim G As New CLS_TIEMPoEXTRA_COLLECTION
        G.Add(New CLS_TIEMPoEXTRA With {.Semana = 7, .DescansoActuales = 1})
        G.Add(New CLS_TIEMPoEXTRA With {.Semana = 7})
        G.Add(New CLS_TIEMPoEXTRA With {.Semana = 7})
        F.p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 1200}, New CLS_PERIODO With {.Categoria = "Q"}, R, G)
        Assert.Equal(2400.0, R.Item("18").Total)
        Assert.Equal(500.0, R.Item("EX18").Total)

        Dim X As CLS_COLLECTION_CONCEPTOS = Conceptos(Claves, "10 10C 11 17 18", "")
        X.Item("10").Exento = 400
        X.Item("17").Exento = 200
        X.Item("10C").Capturado = True
        X.Item("10C").Cap1 = 3
        F.p_10C_HORAS_EXTRAS_FIJAS_(New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 700}, New CLS_PERIODO, X, Nothing)
        Assert.Equal(0.0, X.Item("10C").Exento)
        Assert.Equal(600.0, X.Item("10C").Gravado)
        Assert.Equal(0.0, X.Item("EX10").Total)

        Dim Antes As Object() = {gPARAMS02.ConceptosPrevisionSocial, gPARAMS02.Conceptos2pSn, gPARAMS02.ConceptosIETU, gPARAMS02._2PorcientoSobreNomina}
        Try
            gPARAMS02.ConceptosPrevisionSocial = "147, 45,"
            Dim S As CLS_COLLECTION_CONCEPTOS = Conceptos("49 EX49 DNOM DPEND 45 47", "45 47", "")
            S.Item("DNOM").Total = 1
            S.Item("45").Total = 300
            S.Item("47").Total = 200
            F.c_49_PREVISION_SOCIAL_(T, New CLS_PERIODO, S)
            Assert.Equal(300.0, S.Item("49").Total)
            Assert.Equal(100.0, S.Item("EX49").Total)

            gPARAMS02.Conceptos2pSn = "01, 02,"
            gPARAMS02.ConceptosIETU = "01, 02"
            gPARAMS02._2PorcientoSobreNomina = 0.02
            Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("2%SN B2%N BIETU 02 2", "02 2", "")
            D.Item("02").Total = 1000
            D.Item("2").Total = 500
            F.c_DOS_POR_CIENTO_SN_(T, New CLS_PERIODO, D)
            Assert.Equal(1000.0, D.Item("B2%N").Total)
            Assert.Equal(20.0, D.Item("2%SN").Total, 6)
            Assert.Equal(1000.0, D.Item("BIETU").Total)
        Finally
            gPARAMS02.ConceptosPrevisionSocial = Antes(0)
            gPARAMS02.Conceptos2pSn = Antes(1)
            gPARAMS02.ConceptosIETU = Antes(2)
            gPARAMS02._2PorcientoSobreNomina = Antes(3)
        End Try

        Dim L As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC", "02I", "")
        L.Item("02I").Capturado = True
        L.Item("02I").Cap1 = 2
        F.p_02I_PermisoCSueldo(New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 300}, New CLS_PERIODO, L, Nothing, Nothing, Nothing)
        Assert.Equal(600.0, L.Item("02I").Total)
        Assert.Equal(2.0, L.Item("DIASC").Total)
    End Sub

    ''' <summary>
    ''' DRATEREL_514's settlement (CLS_DRATEREL_514_fin): the aguinaldo of a leave on 31 January 2024 runs from
    ''' 1 January of the leave year (15 / 365 x 31 at 365) and, equal to the 30 minimum wages of 15.50 left, is wholly
    ''' exempt; the savings box pays the balance of its deduction 64.
    ''' </summary>
    <Fact>
    Public Sub Draterel514SettlementPaysTheLeaveYearsAguinaldoExemptsItAtTheCapAndPaysTheSavingsBox()
        gPARAMS02.UMA_Diario = 15.5
        gPARAMS02.SalarioMinimoDf = 15.5
        Dim F As New CLS_DRATEREL_514_fin
        Dim T As New CLS_TRABAJADORc With {.Clave = "7778", .SueldoDiario = 365, .PrestacionAguinaldo = 15}
        Dim Baja As New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = #1/1/2015#, .FechaBaja = #1/31/2024#}
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 49Y", "30 49Y", "")
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, A, Conceptos("EX30", "", ""), Baja)
        Assert.Equal(465.0, A.Item("30").Total, 6)
        Assert.Equal(465.0, A.Item("EX30").Total, 6)
        Assert.Equal(0.0, A.Item("30").Gravado, 6)

        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
        F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, A, Nothing, S)
        Assert.Equal(1500.0, A.Item("49Y").Total)
    End Sub

    ''' <summary>
    ''' CRYSTAL_VTA_CV: a week whose first row is truncated is skipped and a week given in two rows is paid once (8
    ''' double hours at 200 / 8 x 2); fixed overtime whose exempt room 10, 17 and 18 already used up is all taxed, never a
    ''' negative exempt; captured paid leave of 2 days at 400 is paid positive; and company 005's branch 005 pays its union
    ''' dues of 200 at month end only.
    ''' </summary>
    <Fact>
    Public Sub CrystalVtaCvOvertimePaysAWeekInTwoRowsOnceTaxesSpentFixedOvertimePaysLeaveAndChargesDuesAtTheMonthsEnd()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_VTA_CV
        Dim W As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 10C 11 17 EX17 18 EX18 PGR1 EXEN", "10 10C 11 17 18", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 4})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 4})
        F.p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 200}, New CLS_PERIODO With {.Categoria = "SEMANAL"}, W, H)
        Assert.Equal(8.0, W.Item("10").Cap1)
        Assert.Equal(400.0, W.Item("10").Total, 6)

        Dim X As CLS_COLLECTION_CONCEPTOS = Conceptos("10 17 18 10C EX10 EXEN", "10 17 18 10C", "")
        X.Item("10").Exento = 600
        X.Item("10C").Capturado = True
        X.Item("10C").Cap1 = 7
        F.p_10C_HORAS_EXTRAS_FIJAS_(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO, X, Nothing)
        Assert.Equal(0.0, X.Item("10C").Exento)
        Assert.Equal(800.0, X.Item("10C").Gravado, 6)
        Assert.Equal(0.0, X.Item("EX10").Total)

        Dim L As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC", "02I", "")
        L.Item("02I").Capturado = True
        L.Item("02I").Cap1 = 2
        F.p_02I_PermisoCSueldo(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO, L, Nothing, Nothing, Nothing)
        Assert.Equal(800.0, L.Item("02I").Total)

        Dim Antes As Double = gPARAMS02.CuotaSindicalMonto
        Try
            gPARAMS02.CuotaSindicalMonto = 200
            For Each MesFin As Boolean In {False, True}
                Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .CategoriaFactor = "S", .SueldoDiario = 300, .ClaveCompania = "005", .ClaveSucursal = "005", .TipoTrabajador = "S"}
                Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("58 DNOM DVAC DPEND", "", "58")
                D.Item("DNOM").Total = 15
                F.d_58_CUOTA_SINDICAL_(T, New CLS_PERIODO With {.MesFin = MesFin}, D, Conceptos("58", "", ""))
                Assert.Equal(If(MesFin, 200.0, 0.0), D.Item("58").Total)
            Next
        Finally
            gPARAMS02.CuotaSindicalMonto = Antes
        End Try
    End Sub

    ''' <summary>
    ''' CRYSTAL_VTA_CV: without the year's accumulations, an anniversary premium (12 days at 25%) under its
    ''' cap of 15 wages of 100 is exempt as it is and one above it only up to the cap, a captured premium of 2,000 is split
    ''' at the cap, and a proportional or captured-mode premium of nothing exempts nothing; a worker hired on 1 December is
    ''' in his first year in January, so the weekly vacations and aguinaldo take his factor's first row (12 and 15 days a
    ''' year over 15 days at 365); and the aguinaldo exempts only the 50 the year's 3,000 has left.
    ''' </summary>
    <Fact>
    Public Sub CrystalVtaCvPremiumsExemptNoMoreThanTheyPayAndTheWeeklyAccrualsTakeTheYearOfServiceAndTheExemptTheYearLeaves()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_VTA_CV
        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Previa As Object = Tablas.GetField("dbTIPOSINTEGRACION").GetValue(Nothing)
        Dim Tipos As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            Tipos.Columns.Add(columna)
        Next
        Tipos.Rows.Add("A", "1", 15, 12, 25)
        Tipos.Rows.Add("A", "2", 30, 14, 50)
        Dim AntesFrecuencia As Object = gPARAMS02.Frecuencia_PrimaVac
        Try
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Tipos)
            gPARAMS02.Frecuencia_PrimaVac = "PA"
            Dim P As New CLS_PERIODO With {.FechaInicial = #3/1/2024#, .FechaFinal = #3/15/2024#, .Ejercicio = 2024, .IsBisiesto = True}
            For Each Caso As Double() In {New Double() {400, 25, 1200, 1200}, New Double() {1000, 25, 3000, 1500}}
                Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
                Dim T As New CLS_TRABAJADORc With {.TipoTrabajador = "Z", .FechaIngreso = #3/3/2020#, .SueldoDiario = Caso(0), .f_vaca = 12, .f_pvaca = Caso(1)}
                F.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(T, P, V, Nothing)
                Assert.Equal(Caso(2), V.Item("21").Total, 6)
                Assert.Equal(Caso(3), V.Item("21").Exento, 6)
                Assert.Equal(Caso(2) - Caso(3), V.Item("21").Gravado, 6)
            Next

            Dim K As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
            K.Item("21").Capturado = True
            K.Item("21").Cap2 = 2000
            F.p_21_PRIMA_VACACIONAL_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .f_pvaca = 25}, P, K, Nothing)
            Assert.Equal(1500.0, K.Item("21").Exento)
            Assert.Equal(500.0, K.Item("21").Gravado)

            Dim Z As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 PGR1 EXEN", "20 20A 21", "")
            F.p_21_PRIMA_VACACIONAL_PROPORCIONAL_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .f_pvaca = 25}, P, Z, Nothing)
            F.p_21_PRIMA_VACACIONAL_CAPTURADA_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .f_pvaca = 25}, P, Z, Nothing)
            Assert.Equal(0.0, Z.Item("EX21").Total)
            Assert.Equal(0.0, Z.Item("21").Gravado)
            Assert.Equal(0.0, Z.Item("EXEN").Total)

            Dim A As New CLS_TRABAJADORc With {.Clave = "1001", .ClaveCompania = "001", .SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #12/1/2023#}
            Dim S As New CLS_PERIODO With {.Categoria = "SEMANAL", .FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM DPEND 20A 21 30 EX30", "20A 21 30", "")
            C.Item("DNOM").Total = 15
            Dim Y As CLS_COLLECTION_CONCEPTOS = Conceptos("EX30", "", "")
            Y.Item("EX30").AcumuladoAnual = 2950
            F.p_20A_VacacionesProporcionNom(A, S, C)
            F.p_30_AGUINALDONOM_(A, S, C, Y)
            Assert.Equal(180.0, C.Item("20A").Total, 2)
            Assert.Equal(225.0, C.Item("30").Total, 2)
            Assert.Equal(50.0, C.Item("30").Exento, 6)
            Assert.Equal(175.0, C.Item("30").Gravado, 2)
        Finally
            gPARAMS02.Frecuencia_PrimaVac = AntesFrecuencia
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Previa)
        End Try
    End Sub

    ''' <summary>
    ''' CRYSTAL_VTA_CV: the 2% and IETU lists take their keys whole, typed with spaces (2 is not 02); the executive
    ''' pay's excluded departments and positions are taken whole, so department 1 is paid beside "10, 11"; month-end
    ''' vouchers of 350 on a month of 2,000, all exempt, add no excess over the 3,000 limit; and a trust worker's housing
    ''' credit takes the 31st day (1500 / 30 x 16).
    ''' </summary>
    <Fact>
    Public Sub CrystalVtaCvMatchesWholeKeysTaxesNoVoucherExcessTwiceAndTakesTheMonthsLastDay()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_VTA_CV
        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Extras As Object = Tablas.GetField("gdtDATOsEXTRAS").GetValue(Nothing)
        Dim Antes As Object() = {gPARAMS02.Conceptos2pSn, gPARAMS02.ConceptosIETU, gPARAMS02.NoPagaFondoDepto, gPARAMS02.NoPagaFondoPuesto, gPARAMS02.ValesDespensaSc, gPARAMS02.PagoConfianza}
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .ClaveCompania = "001", .SueldoDiario = 365, .ClaveDepartamento = "1", .ClavePuesto = "1", .CategoriaFactor = "S"}
        Try
            gPARAMS02.Conceptos2pSn = "01, 02,"
            gPARAMS02.ConceptosIETU = "01, 02"
            gPARAMS02._2PorcientoSobreNomina = 0.02
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("2%SN B2%N BIETU 02 2", "02 2", "")
            C.Item("02").Total = 1000
            C.Item("2").Total = 500
            F.c_DOS_POR_CIENTO_SN_(T, New CLS_PERIODO, C)
            Assert.Equal(1000.0, C.Item("B2%N").Total)
            Assert.Equal(20.0, C.Item("2%SN").Total, 6)
            Assert.Equal(1000.0, C.Item("BIETU").Total)

            Dim extra As New DataTable
            extra.Columns.Add("CLAVE_TRABAJADOR")
            extra.Columns.Add("COMP_EJECUTIVA", GetType(Boolean))
            extra.Rows.Add("1001", True)
            Tablas.GetField("gdtDATOsEXTRAS").SetValue(Nothing, extra)
            gPARAMS02.NoPagaFondoDepto = "10, 11"
            gPARAMS02.NoPagaFondoPuesto = "10, 11"
            Dim E As CLS_COLLECTION_CONCEPTOS = Conceptos("13 DVIG DVAC SEPD DIASC DPEND DAUS DIASO", "13", "")
            E.Item("DVIG").Total = 15
            F.p_13_COMPENSACION_EJECUTIVA_(T, New CLS_PERIODO, E, Nothing, Nothing, Nothing)
            Assert.Equal(711.75, E.Item("13").Total, 6)

            gPARAMS02.ValesDespensaSc = 1500
            Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("45 49 EX49 PSGR", "45", "")
            Dim M As CLS_COLLECTION_CONCEPTOS = Conceptos("45 EX49", "", "")
            M.Item("45").AcumuladoMensual = 2000
            M.Item("EX49").AcumuladoMensual = 2000
            F.p_45_ValesDespensa(T, New CLS_PERIODO With {.Categoria = "SEMANAL", .MesFin = True}, V, M, Nothing, Nothing)
            Assert.Equal(350.0, V.Item("45").Total, 6)
            Assert.Equal(350.0, V.Item("EX49").Total, 6)
            Assert.Equal(0.0, V.Item("PSGR").Total, 6)

            gPARAMS02.PagoConfianza = True
            Dim N As CLS_COLLECTION_CONCEPTOS = Conceptos("56 DNOM DVAC DIASC DPEND SEPD", "", "56")
            N.Item("DNOM").Total = 15
            F.d_56_CreditoInfonavit(New CLS_TRABAJADORc With {.Clave = "1001", .CategoriaFactor = "C", .TipoCredito = 2, .ValorCredito = 1500},
                                    New CLS_PERIODO With {.Categoria = "QUINCENAL", .FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#, .MesFin = True},
                                    N, Conceptos("56", "", ""), New CLS_SALDOS_COLLECTION, New CLS_TIEMPoEXTRA_COLLECTION)
            Assert.Equal(800.0, N.Item("56").Total, 6)
        Finally
            Tablas.GetField("gdtDATOsEXTRAS").SetValue(Nothing, Extras)
            gPARAMS02.Conceptos2pSn = Antes(0)
            gPARAMS02.ConceptosIETU = Antes(1)
            gPARAMS02.NoPagaFondoDepto = Antes(2)
            gPARAMS02.NoPagaFondoPuesto = Antes(3)
            gPARAMS02.ValesDespensaSc = Antes(4)
            gPARAMS02.PagoConfianza = Antes(5)
        End Try
    End Sub

    ''' <summary>
    ''' CRYSTAL_VTA_CV's settlement (CLS_CRYSTAL_VTA_CV_fin): the aguinaldo of a leave on 31 January 2024 runs from 1 January of the leave
    ''' year (15 / 365 x 31 at 365), and one of exactly the 3,000 the cap leaves is wholly exempt; and the savings box pays
    ''' the balance of its deduction 64 there and in CLS_CRYSTAL_fin.
    ''' </summary>
    <Fact>
    Public Sub CrystalVtaCvAndCrystalSettlementsPayTheLeaveYearsAguinaldoExemptItAtTheCapAndPayTheSavingsBox()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_CRYSTAL_VTA_CV_fin
        Dim T As New CLS_TRABAJADORc With {.Clave = "7786", .SueldoDiario = 365, .PrestacionAguinaldo = 15}
        Dim Baja As New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = #1/1/2015#, .FechaBaja = #1/31/2024#}
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 49Y", "30 49Y", "")
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, A, Conceptos("EX30", "", ""), Baja)
        Assert.Equal(465.0, A.Item("30").Total, 6)

        Dim B As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30", "30", "")
        B.Item("30").Capturado = True
        B.Item("30").Cap1 = 3000
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, B, Conceptos("EX30", "", ""), Baja)
        Assert.Equal(3000.0, B.Item("EX30").Total)
        Assert.Equal(0.0, B.Item("30").Gravado)

        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
        F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, A, Nothing, S)
        Assert.Equal(1500.0, A.Item("49Y").Total)
        Dim G As CLS_COLLECTION_CONCEPTOS = Conceptos("49Y", "49Y", "")
        Call New CLS_CRYSTAL_fin().p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, G, Nothing, S)
        Assert.Equal(1500.0, G.Item("49Y").Total)
    End Sub

    ''' <summary>
    ''' DISENO: overtime skips a week whose first row is truncated and pays a week given in two rows once (8 double
    ''' hours); and paid leave 02I pays the captured day and the two counted days of DIASC back, positive, at 400.
    ''' </summary>
    <Fact>
    Public Sub DisenoOvertimePaysAWeekInTwoRowsOnceSkipsATruncatedWeekAndPaysLeave()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_DISENO
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 10C 11 17 EX17 18 EX18 PGR1 EXEN", "10 10C 11 17 18", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 4})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 4})
        F.p_10_HORAS_EXTRAS_(T, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)
        Assert.Equal(8.0, C.Item("10").Cap1)

        For Each Capturado As Boolean In {True, False}
            Dim L As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC", "02I", "")
            L.Item("02I").Capturado = Capturado
            L.Item("02I").Cap1 = 1
            L.Item("DIASC").Total = 2
            F.p_02I_PermisoCSueldo(T, New CLS_PERIODO, L, Nothing, Nothing, Nothing)
            Assert.Equal(If(Capturado, 400.0, 800.0), L.Item("02I").Total)
        Next
    End Sub

    ''' <summary>
    ''' DISENO: without the year's accumulations, an anniversary premium (the fourth year's 12 days at 25%) under its
    ''' cap of 15 minimum wages of 100 is exempt as it is and one above it only up to the cap; a proportional or captured-mode
    ''' premium of nothing exempts nothing, and a captured 1000 is wholly taxed, its stale parts cleared; a second PTU of 800
    ''' takes only the 500 of the cap left, taxing 300; and a worker hired on 1 December is in his first year in January,
    ''' so the aguinaldo, vacation and premium provisions take his factor's first row over 15 days at 365.
    ''' </summary>
    <Fact>
    Public Sub DisenoPremiumsExemptNoMoreThanTheyPayPtuTakesThisPaymentAndProvisionsTakeTheYearOfService()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        gPARAMS02.Frecuencia_PrimaVac = "PA"
        Dim F As New CLS_DISENO
        Dim P As New CLS_PERIODO With {.FechaInicial = #3/1/2024#, .FechaFinal = #3/15/2024#, .Ejercicio = 2024, .IsBisiesto = True}
        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Previa As Object = Tablas.GetField("dbTIPOSINTEGRACION").GetValue(Nothing)
        Dim Tipos As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            Tipos.Columns.Add(columna)
        Next
        Tipos.Rows.Add("A", "1", 15, 12, 25)
        Tipos.Rows.Add("A", "2", 30, 14, 50)
        Tipos.Rows.Add("A", "4", 15, 12, 25)
        Try
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Tipos)
            For Each Caso As Double() In {New Double() {400, 1200, 1200}, New Double() {1000, 3000, 1500}}
                Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
                Dim T As New CLS_TRABAJADORc With {.ClaveCompania = "001", .TipoTrabajador = "A", .FechaIngreso = #3/3/2020#, .SueldoDiario = Caso(0)}
                F.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(T, P, V, Nothing)
                Assert.Equal(Caso(1), V.Item("21").Total)
                Assert.Equal(Caso(2), V.Item("21").Exento)
                Assert.Equal(Caso(1) - Caso(2), V.Item("21").Gravado)
            Next

            Dim A As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #12/1/2023#}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM SEPD DPEND AGUI PROCN PVAC PROPV", "", "")
            C.Item("DNOM").Total = 15
            Dim S As New CLS_PERIODO With {.Categoria = "SEMANAL", .FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#}
            F.c_AGUI_PROVISION_AGUINALDO_(A, S, C)
            F.c_PVAC_PROVISION_VACACIONES_(A, S, C)
            F.c_PROPV_PROVISION_PRIMA_VACACIONES_(A, S, C)
            Assert.Equal(225.0, C.Item("AGUI").Total, 2)
            Assert.Equal(180.0, C.Item("PVAC").Total, 2)
            Assert.Equal(45.0, C.Item("PROPV").Total, 2)
        Finally
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Previa)
        End Try

        Dim Z As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 PGR1 EXEN", "20 20A 21", "")
        F.p_21_PRIMA_VACACIONAL_PROPORCIONAL_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .f_pvaca = 25}, P, Z, Nothing)
        Assert.Equal(0.0, Z.Item("EX21").Total)
        Assert.Equal(0.0, Z.Item("21").Gravado)
        Dim K As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
        F.p_21_PRIMA_VACACIONAL_CAPTURADA_(New CLS_TRABAJADORc With {.SueldoDiario = 400}, P, K, Nothing)
        Assert.Equal(0.0, K.Item("EX21").Total)
        Assert.Equal(0.0, K.Item("21").Gravado)
        Dim W As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
        W.Item("21").Capturado = True
        W.Item("21").Cap2 = 1000
        W.Item("21").Exento = 500
        F.p_21_PRIMA_VACACIONAL_(New CLS_TRABAJADORc With {.SueldoDiario = 400}, P, W, Nothing)
        Assert.Equal(0.0, W.Item("21").Exento)
        Assert.Equal(1000.0, W.Item("21").Gravado)

        Dim U As CLS_COLLECTION_CONCEPTOS = Conceptos("31 EX31 PGR2", "31", "")
        U.Item("31").Capturado = True
        U.Item("31").Cap1 = 800
        Dim Y As CLS_COLLECTION_CONCEPTOS = Conceptos("31 EX31", "", "")
        Y.Item("31").AcumuladoAnual = 1000
        Y.Item("EX31").AcumuladoAnual = 1000
        F.p_31_PTU_PAGO_(New CLS_TRABAJADORc, P, U, Y)
        Assert.Equal(500.0, U.Item("31").Exento)
        Assert.Equal(300.0, U.Item("31").Gravado)
    End Sub

    ''' <summary>
    ''' DISENO: the 2%, IETU and social-welfare lists take their keys whole, typed with spaces (2 is not 02, 5 is not
    ''' 45); a card worker whose deductions (1200) exceed his pay (1000) books the 200 short to SGIRO and is paid 0, not
    ''' -200; and in a monthly period of 30 days the fixed punctuality (300) and attendance (200) premiums and a housing
    ''' credit at a rate (3000 a month) are spread over those days, not divided by nothing.
    ''' </summary>
    <Fact>
    Public Sub DisenoMatchesWholeKeysPaysNoNegativeNetAndSpreadsMonthlyAmountsOverTheMonthsDays()
        Dim F As New CLS_DISENO
        Dim Antes As Object() = {gPARAMS02.Conceptos2pSn, gPARAMS02.ConceptosIETU, gPARAMS02.ConceptosPrevisionSocial, gPARAMS02._2PorcientoSobreNomina,
                                 gPARAMS02.PremioPuntualidadSp, gPARAMS02.PremioPuntualidadSc, gPARAMS02.PremioAsistenciaSp, gPARAMS02.PremioAsistenciaSc}
        Try
            gPARAMS02.Conceptos2pSn = "01, 02,"
            gPARAMS02.ConceptosIETU = "01, 02"
            gPARAMS02.ConceptosPrevisionSocial = "27, 45,"
            gPARAMS02._2PorcientoSobreNomina = 0.02
            Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("2%SN B2%N BIETU 02 2", "02 2", "")
            D.Item("02").Total = 1000
            D.Item("2").Total = 500
            F.c_DOS_POR_CIENTO_SN_(New CLS_TRABAJADORc, New CLS_PERIODO, D)
            Assert.Equal(1000.0, D.Item("B2%N").Total)
            Assert.Equal(20.0, D.Item("2%SN").Total, 6)
            Assert.Equal(1000.0, D.Item("BIETU").Total)
            Dim W As CLS_COLLECTION_CONCEPTOS = Conceptos("45 5 49 EX49", "45 5", "")
            W.Item("45").Total = 1000
            W.Item("5").Total = 300
            F.c_49_PREVISION_SOCIAL_(New CLS_TRABAJADORc, New CLS_PERIODO, W)
            Assert.Equal(1000.0, W.Item("49").Total)

            Dim N As CLS_COLLECTION_CONCEPTOS = Conceptos("PERC DEDU SGIRO CHEQ TOTA TARJ", "", "")
            N.Item("PERC").Total = 1000
            N.Item("DEDU").Total = 1200
            F.c_CHEQ_NOMINA_ELECTRONICA2_(New CLS_TRABAJADORc With {.Clave = "1001", .TipoPago = "TARJETA"}, New CLS_PERIODO With {.Clave = "01"}, N)
            Assert.Equal(200.0, N.Item("SGIRO").Total)
            Assert.Equal(0.0, N.Item("TARJ").Total)

            gPARAMS02.PremioPuntualidadSp = 0
            gPARAMS02.PremioPuntualidadSc = 300
            gPARAMS02.PremioAsistenciaSp = 0
            gPARAMS02.PremioAsistenciaSc = 200
            Dim M As New CLS_PERIODO With {.Categoria = "MENSUAL", .Dias = 30, .SecuenciasMes = 1, .FechaInicial = #4/1/2024#, .FechaFinal = #4/30/2024#}
            Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .CategoriaFactor = "S", .ClaveTipoNomina = "1", .TipoCredito = 2, .ValorCredito = 3000}
            Dim B As CLS_COLLECTION_CONCEPTOS = Conceptos("40 EX40 41 EX41 56 DINCAP DIAST DIASM DIASF DIASO DIASP DIASR DIASS DNOM DVIG SEPD DPEND DAUS DVAC DIASC 21 02G 02R 02Q", "40 41 21 02G 02R 02Q", "56")
            B.Item("DNOM").Total = 30
            B.Item("DVIG").Total = 30
            F.p_40_PremioPuntualidad(T, M, B, Nothing, Nothing, Nothing)
            F.p_41_PremioAsistencia(T, M, B, Nothing, Nothing, Nothing)
            F.d_56_CreditoInfonavit(T, M, B, Nothing, Nothing, Nothing)
            Assert.Equal(300.0, B.Item("40").Total, 6)
            Assert.Equal(200.0, B.Item("41").Total, 6)
            Assert.Equal(3000.0, B.Item("56").Total, 6)
        Finally
            gPARAMS02.Conceptos2pSn = Antes(0)
            gPARAMS02.ConceptosIETU = Antes(1)
            gPARAMS02.ConceptosPrevisionSocial = Antes(2)
            gPARAMS02._2PorcientoSobreNomina = Antes(3)
            gPARAMS02.PremioPuntualidadSp = Antes(4)
            gPARAMS02.PremioPuntualidadSc = Antes(5)
            gPARAMS02.PremioAsistenciaSp = Antes(6)
            gPARAMS02.PremioAsistenciaSc = Antes(7)
        End Try
    End Sub

    ''' <summary>
    ''' DISENO's settlement (CLS_DISENO_fin): the aguinaldo of a leave on 31 January 2024 runs from 1 January of the
    ''' leave year (15 / 365 x 31 at 365, the leave day counted once) and, equal to the 30 minimum wages of 15.50 left, is
    ''' wholly exempt; and the savings box pays the balance of its deduction 64.
    ''' </summary>
    <Fact>
    Public Sub DisenoSettlementPaysTheLeaveYearsAguinaldoExemptsItAtTheCapAndPaysTheSavingsBox()
        gPARAMS02.UMA_Diario = 15.5
        gPARAMS02.SalarioMinimoDf = 15.5
        Dim F As New CLS_DISENO_fin
        Dim T As New CLS_TRABAJADORc With {.Clave = "7778", .SueldoDiario = 365, .PrestacionAguinaldo = 15}
        Dim N As New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = #1/1/2015#, .FechaBaja = #1/31/2024#}
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 49Y", "30 49Y", "")
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, A, Conceptos("EX30", "", ""), N)
        Assert.Equal(465.0, A.Item("30").Total, 6)
        Assert.Equal(465.0, A.Item("30").Exento, 6)
        Assert.Equal(0.0, A.Item("30").Gravado, 6)

        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
        F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, A, Nothing, S)
        Assert.Equal(1500.0, A.Item("49Y").Total)
    End Sub

    ''' <summary>
    ''' FENDAZO: 2 captured triple hours at 400 / 8 x 3 are paid and kept as 2, not added to themselves, whether the
    ''' week has 4 double hours or 20 (18 double and the rest triple).
    ''' </summary>
    <Fact>
    Public Sub FendazoOvertimeKeepsCapturedTripleHoursWhateverTheDoubleHours()
        ConTablas(
            Sub()
                Dim F As New CLS_FENDAZO
                Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .ClaveSucursal = "1"}
                For Each Horas As Double In {4, 20}
                    Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 BIMS PGR1 EXEN", "10 11 17 18", "")
                    C.Item("11").Cap1 = 2
                    Dim H As New CLS_TIEMPoEXTRA_COLLECTION
                    H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = Horas})
                    F.p_10_HORAS_EXTRAS_(T, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)
                    Assert.Equal(2.0, C.Item("11").Cap1)
                    Assert.Equal(300.0, C.Item("11").Total, 6)
                Next
            End Sub)
    End Sub

    ''' <summary>
    ''' FENDAZO: once the year's cap of 15 minimum wages of 100 is used up, a premium of 1,000 is taxed but for the
    ''' 0.01 marked exempt, and a premium of nothing marks nothing; the anniversary premium (the fourth year's 12 days at
    ''' 25% of 400) is paid when the anniversary of the period's year falls in it, whatever the clock's year; and a worker
    ''' hired on 1 December is in his first year in January, so the provisions take his factor's first row over 15 days
    ''' at 365, while absences captured beyond the days in force leave no days, not negative ones.
    ''' </summary>
    <Fact>
    Public Sub FendazoPremiumsExemptNoMoreThanTheyPayTheAnniversaryTakesThePeriodsYearAndProvisionsTakeTheYearOfService()
        ConTablas(
            Sub()
                Dim F As New CLS_FENDAZO
                Dim P As New CLS_PERIODO With {.FechaInicial = #3/1/2024#, .FechaFinal = #3/15/2024#}
                Dim Anuales As CLS_COLLECTION_CONCEPTOS = Conceptos("EX21", "", "")
                Anuales.Item("EX21").AcumuladoAnual = 1500
                For Each Prima As Double In {1000, 0}
                    Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 PGR1 EXEN", "20 20A 21", "")
                    V.Item("21").Capturado = Prima <> 0
                    V.Item("21").Cap2 = Prima
                    F.p_21_PRIMA_VACACIONAL_PROPORCIONAL_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .ClaveSucursal = "1"}, P, V, Anuales)
                    Assert.Equal(If(Prima = 0, 0.0, 0.01), V.Item("21").Exento, 6)
                    Assert.Equal(Prima - V.Item("21").Exento, V.Item("21").Gravado, 6)
                Next

                Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
                Dim Previa As Object = Tablas.GetField("dbTIPOSINTEGRACION").GetValue(Nothing)
                Dim Tipos As New DataTable
                For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
                    Tipos.Columns.Add(columna)
                Next
                Tipos.Rows.Add("A", "1", 15, 12, 25)
                Tipos.Rows.Add("A", "2", 30, 14, 50)
                Tipos.Rows.Add("A", "4", 15, 12, 25)
                Try
                    Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Tipos)
                    Dim W As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
                    F.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(New CLS_TRABAJADORc With {.TipoTrabajador = "A", .FechaIngreso = #3/3/2020#, .SueldoDiario = 400, .ClaveSucursal = "1"}, P, W, Nothing)
                    Assert.Equal(1200.0, W.Item("21").Total)
                    Assert.Equal(1200.0, W.Item("21").Exento)

                    Dim A As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #12/1/2023#}
                    Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG DVAC DPEND DAUS PROAG AGUI PVAC PROPV", "", "")
                    C.Item("DVIG").Total = 15
                    Dim S As New CLS_PERIODO With {.Categoria = "SEMANAL", .FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#}
                    F.c_PROAG_PROVISION_AGUINALDO_(A, S, C)
                    F.c_PVAC_PROVISION_VACACIONES_(A, S, C)
                    F.c_PROPV_PROVISION_PRIMA_VACACIONES_(A, S, C)
                    Assert.Equal(225.0, C.Item("PROAG").Total, 2)
                    Assert.Equal(180.0, C.Item("PVAC").Total, 2)
                    Assert.Equal(45.0, C.Item("PROPV").Total, 2)
                    C.Item("DAUS").Capturado = True
                    C.Item("DAUS").Cap1 = 20
                    F.c_DAUS_DiasAusentismos(A, S, C, Nothing, Nothing, Nothing)
                    F.c_AGUI_PROVISION_AGUINALDO_(A, S, C)
                    Assert.Equal(0.0, C.Item("DVIG").Total)
                    Assert.Equal(0.0, C.Item("AGUI").Total)
                Finally
                    Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Previa)
                End Try
            End Sub)
    End Sub

    ''' <summary>
    ''' FENDAZO: a salary of 5,000 captured in a period without days taxes nothing rather than an endless base; a
    ''' special period run twice on the same concepts taxes its bonus of 5,000 the same both times, the tax reading this
    ''' run's taxable total; the fund loan deduction takes its own captured 300; and a card-paid worker whose payroll is
    ''' not calculated keeps no card pay.
    ''' </summary>
    <Fact>
    Public Sub FendazoTaxesACapturedSalaryWithoutDaysAsNothingTaxesARerunSpecialPeriodAlikeAndPaysNoUncalculatedCard()
        Dim F As New CLS_FENDAZO
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .CalcularNomina = True, .TipoPago = "TARJETA"}
        Dim Claves As String = "34 PGR1 PGR2 PGR3 PERC EXEN DEDU CHEQ TOTA TARJ DVIG DVAC DPEND IMP1 SUBS SUBN CRED 51 51A 800"
        Dim Anuales As CLS_COLLECTION_CONCEPTOS = Conceptos(Claves, "", "")
        Dim I As CLS_COLLECTION_CONCEPTOS = Conceptos(Claves, "34", "51")
        I.Item("PGR1").Cap1 = 5000
        F.d_51_ISPT_(T, New CLS_PERIODO With {.MesInicio = True}, I, Anuales)
        Assert.Equal(0.0, I.Item("IMP1").Total)
        Assert.Equal(0.0, I.Item("51").Total)

        Dim E As CLS_COLLECTION_CONCEPTOS = Conceptos(Claves, "34", "51")
        E.Item("34").Reglamento = 80
        E.Item("34").Capturado = True
        E.Item("34").Cap1 = 5000
        E.Item("DVIG").Total = 15
        Dim Especial As New CLS_PERIODO With {.MesInicio = True, .Tabla_Ispt = "99"}
        Dim Impuesto As New List(Of Double)
        For Each vez As Integer In {1, 2}
            F.ProcesarCalculoPeriodoEspecial(T, Especial, E, New CLS_SALDOS_COLLECTION, New CLS_TIEMPoEXTRA_COLLECTION, Anuales)
            Impuesto.Add(E.Item("IMP1").Total)
        Next
        Assert.NotEqual(0.0, Impuesto(0))
        Assert.Equal(Impuesto(0), Impuesto(1), 6)

        Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("62 63", "", "62 63")
        D.Item("62").Cap1 = 300
        F.d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(T, New CLS_PERIODO, D, New CLS_SALDOS_COLLECTION)
        Assert.Equal(300.0, D.Item("62").Total)

        Dim N As CLS_COLLECTION_CONCEPTOS = Conceptos("DINCAP DVAC DAUS CHEQ TOTA TARJ", "", "")
        N.Item("TARJ").Total = 500
        F.ProcesarCalculoNomina(New CLS_TRABAJADORc With {.Clave = "1001", .CalcularNomina = False, .TipoPago = "TARJETA"},
                                New CLS_PERIODO, N, New CLS_SALDOS_COLLECTION, New CLS_TIEMPoEXTRA_COLLECTION, Conceptos("01", "", ""))
        Assert.Equal(0.0, N.Item("TARJ").Total)
    End Sub

    ''' <summary>
    ''' FENDAZO's settlement (CLS_FENDAZO_fin): the aguinaldo of a leave on 31 January 2024 runs from 1 January of the
    ''' leave year (15 / 365 x 31 at 365), whatever the clock's year; under a culture that reads the month first, the
    ''' proportional vacations of a worker hired on 3 May count from the last 3 May, not from a 5 March; and a taxable
    ''' 3,000 captured for 15 days is taxed as 6,083.32 a month, and without days taxes nothing.
    ''' </summary>
    <Fact>
    Public Sub FendazoSettlementPaysTheLeaveYearsAguinaldoAndCountsVacationsFromTheAnniversaryReadDayFirst()
        ConTablas(
            Sub()
                Dim F As New CLS_FENDAZO_fin
                Dim T As New CLS_TRABAJADORc With {.Clave = "7778", .SueldoDiario = 365, .PrestacionAguinaldo = 15, .ClaveSucursal = "1",
                                                   .FechaIngreso = #1/1/2015#, .FechaBaja = #1/31/2024#}
                Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 PGR2", "30", "")
                F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, A, Conceptos("EX30", "", ""))
                Assert.Equal(465.0, A.Item("30").Total, 6)

                Dim Cultura As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
                Try
                    Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
                    Dim Aniversario As New Date(Date.Today.Year, 5, 3)
                    If Aniversario >= Date.Today Then Aniversario = Aniversario.AddYears(-1)
                    Dim V As New CLS_TRABAJADORc With {.Clave = "7778", .SueldoDiario = 400, .PrestacionVacaciones = 365, .FechaIngreso = #5/3/2015#, .FechaBaja = Date.Today}
                    Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("20A PGR1", "20A", "")
                    F.p_20A_VacacionesProporcion(V, New CLS_PERIODO, C)
                    Assert.Equal(CDbl((Date.Today - Aniversario).Days + 1), C.Item("20A").Cap1, 6)
                Finally
                    Threading.Thread.CurrentThread.CurrentCulture = Cultura
                End Try

                ' (6083.32 - 746.05) x 6.40% + 14.32, less the credit of 294.63; without days, nothing.
                For Each Caso As Double() In {New Double() {15, 355.91, 61.28}, New Double() {0, 0, 0}}
                    Dim I As CLS_COLLECTION_CONCEPTOS = Conceptos("PGR1 DVIG DVAC DPEND IMP1 CRED SUBS SUBN 51 51A 800", "", "51 51A")
                    I.Item("PGR1").Cap1 = 3000
                    I.Item("DVIG").Total = Caso(0)
                    F.d_51_ISPT_FIN(T, New CLS_PERIODO, I, Conceptos("PGR1", "", ""))
                    Assert.Equal(Caso(1), I.Item("IMP1").Total, 2)
                    Assert.Equal(Caso(2), I.Item("51").Total, 2)
                Next
            End Sub)
    End Sub

    ''' <summary>
    ''' FLAMENCO: triple hours captured in 11 (4 above 20 hours worked, 2 with 6 worked) are paid at 400 / 8 x 3, not the
    ''' hours above 18 nor nothing; and the 2% list, typed with spaces, takes its keys whole (2 is not 02).
    ''' </summary>
    <Fact>
    Public Sub FlamencoPaysCapturedTripleHoursAndTheTwoPercentListTakesWholeKeys()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_FLAMENCO
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400}
        For Each Caso As Double() In {New Double() {20, 4, 600}, New Double() {6, 2, 300}}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 BIMS 17 EX17 18 EX18 PGR1 EXEN", "10 11 17 18", "")
            C.Item("11").Capturado = True
            C.Item("11").Cap1 = Caso(1)
            Dim H As New CLS_TIEMPoEXTRA_COLLECTION
            H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = Caso(0)})
            F.p_10_HORAS_EXTRAS_(T, New CLS_PERIODO, C, H)
            Assert.Equal(Caso(1), C.Item("11").Cap1)
            Assert.Equal(Caso(2), C.Item("11").Total, 6)
            Assert.Equal(Caso(2), C.Item("11").Gravado, 6)
        Next

        Dim Lista As String = gPARAMS02.Conceptos2pSn
        Dim Tasa As Double = gPARAMS02._2PorcientoSobreNomina
        Try
            gPARAMS02.Conceptos2pSn = "01, 02,"
            gPARAMS02._2PorcientoSobreNomina = 0.02
            Dim N As CLS_COLLECTION_CONCEPTOS = Conceptos("02 2 2%SN", "02 2", "")
            N.Item("02").Total = 1000
            N.Item("2").Total = 500
            F.c_DOS_POR_CIENTO_SN_(T, New CLS_PERIODO, N)
            Assert.Equal(20.0, N.Item("2%SN").Total, 6)
        Finally
            gPARAMS02.Conceptos2pSn = Lista
            gPARAMS02._2PorcientoSobreNomina = Tasa
        End Try
    End Sub

    ''' <summary>
    ''' FLAMENCO's settlement (CLS_FLAMENCO_fin): DESPIDO (3 indemnity months, 20 seniority days) pays the months in 32 and
    ''' the 20 days in 32A, not the months twice, and a type of 2 seniority months pays 60 days in 32A; an F99 premium on an
    ''' integrated 250 above twice the base of 100 is paid at 200 (12 days, 5 years); vouchers of 500 after 2,900 this month
    ''' exempt the 100 the cap of 3,000 leaves; and a leave on 31 December 2023 pays that year's aguinaldo (15 days at 365).
    ''' </summary>
    <Fact>
    Public Sub FlamencoSettlementPaysTheSeniorityDaysCapsTheF99PremiumExemptsTheVouchersLeftAndPaysTheLeaveYearsAguinaldo()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_FLAMENCO_fin
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("32 32A 33 45 EX49 EXEN PGR1 DVIG DIAS DPEND", "32 32A 33 45", "")
        Dim Despido As New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "02", .IndemnizacionMeses = 3, .AntiguedadDias = 20}
        F.p_32_GRATIFICACION_RETIRO_(T, New CLS_PERIODO, C, Despido)
        F.p_32A_INDEMNIZACION_(T, New CLS_PERIODO, C, Despido)
        Assert.Equal(36000.0, C.Item("32").Total, 6)
        Assert.Equal(20.0, C.Item("32A").Cap1)
        Assert.Equal(8000.0, C.Item("32A").Total, 6)
        F.p_32A_INDEMNIZACION_(T, New CLS_PERIODO, C, New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "03", .AntiguedadMeses = 2})
        Assert.Equal(24000.0, C.Item("32A").Total, 6)

        Dim I As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 150, .SueldoIntegrado = 250, .Antiguedad = 5}
        F.p_33_PRIMA_ANTIGUEDAD_(I, New CLS_PERIODO, C, New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F99", .PrimaAntiguedad = 12})
        Assert.Equal(12000.0, C.Item("33").Total, 6)

        C.Item("45").Capturado = True
        C.Item("45").Cap1 = 500
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("45", "", "")
        A.Item("45").AcumuladoMensual = 2900
        F.p_45_VALES_DESPENSA_fin_(T, New CLS_PERIODO, C, A)
        Assert.Equal(100.0, C.Item("45").Exento, 6)
        Assert.Equal(400.0, C.Item("45").Gravado, 6)

        Dim G As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30", "30", "")
        Dim Aguinaldo As New CLS_TRABAJADORc With {.Clave = "7779", .SueldoDiario = 365, .PrestacionAguinaldo = 15}
        F.p_30_AGUINALDO_(Aguinaldo, New CLS_PERIODO, G, Conceptos("EX30", "", ""), New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "01", .FechaIngreso = #1/1/2015#, .FechaBaja = #12/31/2023#})
        Assert.Equal(5475.0, G.Item("30").Total, 6)
        Assert.Equal(3000.0, G.Item("30").Exento, 6)
    End Sub

    ''' <summary>
    ''' ELLAVO: a week given in two rows of 2 hours is paid once, 4 hours at 400 / 8 x 2, and a truncated week
    ''' is skipped.
    ''' </summary>
    <Fact>
    Public Sub EllavoOvertimePaysAWeekInTwoRowsOnceAndSkipsATruncatedWeek()
        ConTablas(
            Sub()
                Dim H As New CLS_TIEMPoEXTRA_COLLECTION
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 2})
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 2})
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 10C PGR1 EXEN", "10 11 17 18 10C", "")
                Call New CLS_ELLAVO().p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .ClaveSucursal = "1"}, New CLS_PERIODO, C, H)
                Assert.Equal(4.0, C.Item("10").Cap1)
                Assert.Equal(400.0, C.Item("10").Total, 6)
            End Sub)
    End Sub

    ''' <summary>
    ''' ELLAVO: a captured premium of 12 days at 1000 by 25% (3000) is exempt only up to 15 minimum wages of 100
    ''' and taxed above; and the anniversary premium is paid when the anniversary falls in the period of an earlier
    ''' year (6 days at 1000 by 25%).
    ''' </summary>
    <Fact>
    Public Sub EllavoCapsACapturedPremiumsExemptAndPaysTheAnniversaryInThePeriodsYear()
        ConTablas(
            Sub()
                Dim tipo As String = gPARAMS02.TipoPrimaVacacional
                Try
                    gPARAMS02.TipoPrimaVacacional = "P"
                    Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 1000, .f_pvaca = 25, .f_vaca = 6, .ClaveSucursal = "1"}
                    Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 EXEN PGR1", "20 20A 21", "")
                    C.Item("21").Capturado = True
                    C.Item("21").Cap1 = 12
                    Call New CLS_ELLAVO().p_21_PRIMA_VACACIONAL_(T, New CLS_PERIODO, C, Nothing)
                    Assert.Equal(3000.0, C.Item("21").Total, 6)
                    Assert.Equal(1500.0, C.Item("EX21").Total, 6)
                    Assert.Equal(1500.0, C.Item("21").Gravado, 6)

                    gPARAMS02.TipoPrimaVacacional = "A"
                    Dim anio As Integer = Date.Today.Year - 3
                    T.FechaIngreso = New Date(anio - 5, 5, 5)
                    Dim P As New CLS_PERIODO With {.FechaInicial = New Date(anio, 5, 1), .FechaFinal = New Date(anio, 5, 15)}
                    Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 EXEN PGR1", "20 20A 21", "")
                    Call New CLS_ELLAVO().p_21_PRIMA_VACACIONAL_(T, P, A, Nothing)
                    Assert.Equal(1500.0, A.Item("21").Total, 6)
                Finally
                    gPARAMS02.TipoPrimaVacacional = tipo
                End Try
            End Sub)
    End Sub

    ''' <summary>
    ''' ELLAVO: the 2% payroll tax and the IETU base take a listed key only as a whole entry, spaces after the
    ''' commas allowed (01 listed, 1 not); six absences in a week leave no days in force, and with pay by vigency
    ''' a week without absences keeps 0 absence days.
    ''' </summary>
    <Fact>
    Public Sub EllavoMatchesWholeListedKeysAndCountsAWeeksAbsences()
        Dim Antes As Object() = {gPARAMS02.Conceptos2pSn, gPARAMS02.ConceptosIETU, gPARAMS02._2PorcientoSobreNomina, gPARAMS02.PagoVigencia}
        gPARAMS02.Conceptos2pSn = "10, 01,"
        gPARAMS02.ConceptosIETU = "10, 01,"
        gPARAMS02._2PorcientoSobreNomina = 0.02
        Try
            Dim F As New CLS_ELLAVO
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("1 01 2%SN B2%N BIETU", "1 01", "")
            C.Item("1").Total = 1000
            C.Item("01").Total = 500
            F.c_DOS_POR_CIENTO_SN_(New CLS_TRABAJADORc, New CLS_PERIODO, C)
            Assert.Equal(10.0, C.Item("2%SN").Total, 6)
            Assert.Equal(500.0, C.Item("BIETU").Total, 6)

            Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .DiasTrabajados = 7}
            Dim P As New CLS_PERIODO With {.Categoria = "SEMANAL"}
            gPARAMS02.PagoVigencia = "NO"
            Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG DVAC DIASC DDESC DPXP DIASF DINCAP DIASM DIAST DIASO DIASP DIASR DIASS", "", "")
            D.Item("DIASF").Total = 6
            F.c_DVIG_DiasTrabajados(T, P, D)
            Assert.Equal(0.0, D.Item("DVIG").Total)

            gPARAMS02.PagoVigencia = "SI"
            Dim S As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM DVIG SEPD DAUS", "", "")
            S.Item("DVIG").Total = 6
            F.c_SEPD_SeptimoDia(T, P, S)
            Assert.Equal(0.0, S.Item("DAUS").Total)
        Finally
            gPARAMS02.Conceptos2pSn = Antes(0)
            gPARAMS02.ConceptosIETU = Antes(1)
            gPARAMS02._2PorcientoSobreNomina = Antes(2)
            gPARAMS02.PagoVigencia = Antes(3)
        End Try
    End Sub

    ''' <summary>
    ''' ELLAVO's settlement: the aguinaldo of a leave on 31 January 2024 runs from 1 January of the leave year (31
    ''' days of 15/365 at 365 = 465); the savings box pays the balance of its deduction 64, and the worker's fund refund
    ''' counts a missing company balance 54A as 0 (1000 and twice the 42 of 100).
    ''' </summary>
    <Fact>
    Public Sub EllavoSettlementPaysTheLeaveYearsAguinaldoTheSavingsBoxAndAFundWithout54A()
        Dim F As New CLS_ELLAVO_fin
        Dim T As New CLS_TRABAJADORc With {.Clave = "7778", .SueldoDiario = 365, .PrestacionAguinaldo = 15, .FechaIngreso = #1/1/2015#, .FechaBaja = #1/31/2024#}
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 PGR2 49Y 54B 42", "30 49Y 42", "54B")
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, A, Conceptos("EX30", "", ""), New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = #1/1/2015#, .FechaBaja = #1/31/2024#})
        Assert.Equal(465.0, A.Item("30").Total, 6)
        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "54", .Saldo = 1000})
        F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, A, Nothing, S)
        Assert.Equal(1500.0, A.Item("49Y").Total)
        A.Item("42").Total = 100
        F.d_54B_DevFondoAhorroTrabajador(T, New CLS_PERIODO, A, Conceptos("54B", "", ""), S)
        Assert.Equal(1200.0, A.Item("54B").Total, 6)
    End Sub

    ''' <summary>
    ''' FLAMENCO_CV: 2 triple hours captured on 11 are paid (400 / 8 x 3 x 2) and kept as 2; and a second run of the
    ''' overtime over 4 double hours, a holiday and a rest day pays and exempts them once, not twice.
    ''' </summary>
    <Fact>
    Public Sub FlamencoCvOvertimeKeepsCapturedTripleHoursAndARerunPaysHolidaysAndRestDaysOnce()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_FLAMENCO_CV
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 PGR1 EXEN BIMS", "10 11 17 18", "")
        C.Item("11").Capturado = True
        C.Item("11").Cap1 = 2
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 4, .FestivoActual = 1, .DescansoActuales = 1})
        For Each Vez As Integer In {1, 2}
            F.p_10_HORAS_EXTRAS_(T, New CLS_PERIODO, C, H)
            Assert.Equal(2.0, C.Item("11").Cap1)
            Assert.Equal(300.0, C.Item("11").Total, 6)
            Assert.Equal(400.0, C.Item("10").Total, 6)
            Assert.Equal(200.0, C.Item("10").Exento, 6)
            Assert.Equal(800.0, C.Item("17").Total, 6)
            Assert.Equal(400.0, C.Item("17").Exento, 6)
            Assert.Equal(800.0, C.Item("18").Total, 6)
            Assert.Equal(400.0, C.Item("18").Exento, 6)
        Next
    End Sub

    ''' <summary>
    ''' FLAMENCO_CV: without the year's accumulations, a captured anniversary premium of 900 under the cap of 15
    ''' wages of 100 is exempt as it is and one of 2,000 only up to the cap; and an attendance premium entered only in
    ''' Cap2 or Cap3 is paid.
    ''' </summary>
    <Fact>
    Public Sub FlamencoCvPremiumsExemptNoMoreThanTheyPayAndAttendanceEnteredInCap2OrCap3IsPaid()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_FLAMENCO_CV
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .FechaIngreso = #3/3/2020#}
        Dim AntesFrecuencia As Object = gPARAMS02.Frecuencia_PrimaVac
        Try
            gPARAMS02.Frecuencia_PrimaVac = "PA"
            For Each Caso As Double() In {New Double() {900, 900}, New Double() {2000, 1500}}
                Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
                V.Item("21").Capturado = True
                V.Item("21").Cap2 = Caso(0)
                F.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(T, New CLS_PERIODO With {.FechaInicial = #3/1/2024#, .FechaFinal = #3/15/2024#, .Ejercicio = 2024}, V, Nothing)
                Assert.Equal(Caso(1), V.Item("21").Exento, 6)
                Assert.Equal(Caso(0) - Caso(1), V.Item("21").Gravado, 6)
            Next
        Finally
            gPARAMS02.Frecuencia_PrimaVac = AntesFrecuencia
        End Try

        For Each Cap As Integer In {2, 3}
            Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("41 PGR1 PERC", "41", "")
            If Cap = 2 Then A.Item("41").Cap2 = 250 Else A.Item("41").Cap3 = 250
            F.p_41_PREMIO_ASISTENCIA_(T, New CLS_PERIODO, A)
            Assert.Equal(250.0, A.Item("41").Total)
        Next
    End Sub

    ''' <summary>
    ''' FLAMENCO_CV: a tax captured only in Cap2 or Cap3 is the tax withheld.
    ''' </summary>
    <Fact>
    Public Sub FlamencoCvWithholdsATaxCapturedInCap2OrCap3()
        For Each Cap As Integer In {2, 3}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG DIAS DPEND DPXP PGR1 PSGR IMP1 SUBS SUBN CRED 51 51A 800 PERC", "", "51 51A")
            C.Item("IMP1").Capturado = True
            If Cap = 2 Then C.Item("IMP1").Cap2 = 250 Else C.Item("IMP1").Cap3 = 250
            Call New CLS_FLAMENCO_CV().d_51_ISPT_(New CLS_TRABAJADORc With {.Clave = "1001"}, New CLS_PERIODO, C, Conceptos("DVIG DIAS DPEND DPXP PGR1 PSGR IMP1 CRED", "", ""))
            Assert.Equal(250.0, C.Item("IMP1").Total)
            Assert.Equal(250.0, C.Item("51").Total)
        Next
    End Sub

    ''' <summary>
    ''' FLAMENCO_CV: the 2% list takes its keys whole, typed with spaces (2 is not 02); and an SA worker of position
    ''' 06, a fragment of the listed 0605 and 0626, with no absence is paid punctuality at 8.33333 a day (125 over 15),
    ''' not 11.
    ''' </summary>
    <Fact>
    Public Sub FlamencoCvMatchesWholeKeysInThe2PercentListAndThePunctualityPositions()
        Dim F As New CLS_FLAMENCO_CV
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .TipoTrabajador = "SA", .ClavePuesto = "06"}
        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Antes As Object() = {gPARAMS02.Conceptos2pSn, gPARAMS02._2PorcientoSobreNomina, Tablas.GetField("gdtFALTAS").GetValue(Nothing)}
        Try
            gPARAMS02.Conceptos2pSn = "01, 02,"
            gPARAMS02._2PorcientoSobreNomina = 0.02
            Dim N As CLS_COLLECTION_CONCEPTOS = Conceptos("2%SN 02 2", "02 2", "")
            N.Item("02").Total = 1000
            N.Item("2").Total = 500
            F.c_DOS_POR_CIENTO_SN_(T, New CLS_PERIODO, N)
            Assert.Equal(20.0, N.Item("2%SN").Total, 6)

            Dim Faltas As New DataTable
            For Each columna As String In {"cve146", "fha194", "tipo"}
                Faltas.Columns.Add(columna)
            Next
            Tablas.GetField("gdtFALTAS").SetValue(Nothing, Faltas)
            Dim P As CLS_COLLECTION_CONCEPTOS = Conceptos("40 01 02P 05 20 DVIG DIAS DPXP PGR1 PERC", "40 01 02P 05 20", "")
            P.Item("DVIG").Total = 15
            F.p_40_PREMIO_PUNTUALIDAD_(T, New CLS_PERIODO, P)
            Assert.Equal(125.0, P.Item("40").Total, 6)
        Finally
            gPARAMS02.Conceptos2pSn = Antes(0)
            gPARAMS02._2PorcientoSobreNomina = Antes(1)
            Tablas.GetField("gdtFALTAS").SetValue(Nothing, Antes(2))
        End Try
    End Sub

    ''' <summary>
    ''' FLAMENCO_CV's settlement (CLS_FLAMENCO_CV_fin): the aguinaldo of a leave on 31 January 2024 runs from 1 January
    ''' of the leave year (15 / 365 x 31 at 365), and one of exactly the 3,000 the cap leaves is wholly exempt; an F99
    ''' seniority premium takes the integrated 300 capped at twice the wage of 100 (200 x 12 x 5); attendance entered in
    ''' Cap2 is paid; and vouchers of 500 after 2,800 in the month exempt only the 200 left of the 3,000 cap.
    ''' </summary>
    <Fact>
    Public Sub FlamencoCvSettlementPaysTheLeaveYearsAguinaldoCapsTheSeniorityBaseAndExemptsWhatTheMonthLeavesOfTheVouchers()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_FLAMENCO_CV_fin
        Dim T As New CLS_TRABAJADORc With {.Clave = "7790", .SueldoDiario = 365, .PrestacionAguinaldo = 15}
        Dim Baja As New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = #1/1/2015#, .FechaBaja = #1/31/2024#}
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30", "30", "")
        F.p_30_AGUINALDO_(T, New CLS_PERIODO, A, Conceptos("EX30", "", ""), Baja)
        Assert.Equal(465.0, A.Item("30").Total, 6)

        Dim B As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30", "30", "")
        B.Item("30").Capturado = True
        B.Item("30").Cap1 = 3000
        F.p_30_AGUINALDO_(T, New CLS_PERIODO, B, Conceptos("EX30", "", ""), Baja)
        Assert.Equal(3000.0, B.Item("EX30").Total)
        Assert.Equal(0.0, B.Item("30").Gravado)

        Dim S As CLS_COLLECTION_CONCEPTOS = Conceptos("33 41 PGR1 PERC", "33 41", "")
        F.p_33_PRIMA_ANTIGUEDAD_(New CLS_TRABAJADORc With {.SueldoDiario = 150, .SueldoIntegrado = 300, .Antiguedad = 5}, New CLS_PERIODO, S,
                                 New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F99", .PrimaAntiguedad = 12})
        Assert.Equal(12000.0, S.Item("33").Total)
        S.Item("41").Cap2 = 250
        F.p_41_PREMIO_ASISTENCIA_FIN_(T, New CLS_PERIODO, S)
        Assert.Equal(250.0, S.Item("41").Total)

        Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("45 EX49 EXEN PGR1 DVIG DIAS DPEND", "45", "")
        V.Item("45").Capturado = True
        V.Item("45").Cap1 = 500
        Dim M As CLS_COLLECTION_CONCEPTOS = Conceptos("45", "", "")
        M.Item("45").AcumuladoMensual = 2800
        F.p_45_VALES_DESPENSA_fin_(T, New CLS_PERIODO, V, M)
        Assert.Equal(200.0, V.Item("45").Exento)
        Assert.Equal(300.0, V.Item("45").Gravado)
    End Sub

    ''' <summary>
    ''' IXBEFEN: overtime skips a week whose first row is truncated and pays a week given in two rows once (8
    ''' double hours at 400 / 8 x 2, half of it exempt under the 5 x 100 cap); and a pay advance of 100 reloaded with its
    ''' stored total, as the settlement reloads its captured lines, is paid 100, not 200.
    ''' </summary>
    <Fact>
    Public Sub IxbefenOvertimePaysAWeekInTwoRowsOnceSkipsATruncatedWeekAndPaysAReloadedAdvanceOnce()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_IXBEFEN
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 PGR1 EXEN", "10 11 17 18", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 4})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 4})
        F.p_10_HORAS_EXTRAS_(T, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)
        Assert.Equal(8.0, C.Item("10").Cap1)
        Assert.Equal(800.0, C.Item("10").Total, 6)
        Assert.Equal(400.0, C.Item("EX10").Total, 6)

        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("12 PGR1", "12", "")
        A.Item("12").Capturado = True
        A.Item("12").Cap2 = 100
        A.Item("12").Total = 100
        F.p_12_ANTICIPO_SUELDO_(T, New CLS_PERIODO, A)
        Assert.Equal(100.0, A.Item("12").Total)
    End Sub

    ''' <summary>
    ''' IXBEFEN: without the year's accumulations, a proportional premium (6 days at 25%) under its cap of 15
    ''' minimum wages of 100 is exempt as it is and one above it only up to the cap, as is a captured-mode premium of 900;
    ''' a Sunday premium 19A captured as an amount with no Sundays counted is taxed whole; and a worker hired on 1
    ''' December is in his first year in January, so the aguinaldo, vacation and premium provisions take his factor's
    ''' first row over 15 days at 365.
    ''' </summary>
    <Fact>
    Public Sub IxbefenPremiumsExemptNoMoreThanTheyPayTaxAnUncountedSundayPremiumAndProvisionsTakeTheYearOfService()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_IXBEFEN
        Dim P As New CLS_PERIODO With {.FechaInicial = #3/1/2024#, .FechaFinal = #3/15/2024#}
        For Each Caso As Double() In {New Double() {600, 900, 900}, New Double() {2000, 3000, 1500}}
            Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 PGR1 EXEN", "20 20A 21", "")
            V.Item("20").Cap1 = 6
            F.p_21_PRIMA_VACACIONAL_PROPORCIONAL_(New CLS_TRABAJADORc With {.SueldoDiario = Caso(0), .f_pvaca = 25}, P, V, Nothing)
            Assert.Equal(Caso(1), V.Item("21").Total, 6)
            Assert.Equal(Caso(2), V.Item("21").Exento, 6)
            Assert.Equal(Caso(1) - Caso(2), V.Item("21").Gravado, 6)
        Next
        Dim K As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
        K.Item("21").Total = 900
        F.p_21_PRIMA_VACACIONAL_CAPTURADA_(New CLS_TRABAJADORc With {.SueldoDiario = 400}, P, K, Nothing)
        Assert.Equal(900.0, K.Item("EX21").Total)
        Assert.Equal(0.0, K.Item("21").Gravado)

        Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("19A EX19 EXEN", "19A", "")
        D.Item("19A").Capturado = True
        D.Item("19A").Cap1 = 500
        F.p_19A_PRIMA_DOMINICAL_(New CLS_TRABAJADORc With {.SueldoDiario = 400}, P, D)
        Assert.Equal(0.0, D.Item("19A").Exento)
        Assert.Equal(500.0, D.Item("19A").Gravado)

        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Previa As Object = Tablas.GetField("dbTIPOSINTEGRACION").GetValue(Nothing)
        Dim Tipos As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            Tipos.Columns.Add(columna)
        Next
        Tipos.Rows.Add("A", "1", 15, 12, 25)
        Tipos.Rows.Add("A", "2", 30, 14, 50)
        Try
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Tipos)
            Dim A As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #12/1/2023#}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM DPEND AGUI PROAG PVAC PROPV", "", "")
            C.Item("DNOM").Total = 15
            Dim S As New CLS_PERIODO With {.Categoria = "SEMANAL", .FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#}
            F.c_PROAG_PROVISION_AGUINALDO_(A, S, C)
            F.c_AGUI_PROVISION_AGUINALDO_(A, S, C)
            F.c_PVAC_PROVISION_VACACIONES_(A, S, C)
            F.c_PROPV_PROVISION_PRIMA_VACACIONES_(A, S, C)
            Assert.Equal(225.0, C.Item("PROAG").Total, 2)
            Assert.Equal(225.0, C.Item("AGUI").Total, 2)
            Assert.Equal(180.0, C.Item("PVAC").Total, 2)
            Assert.Equal(45.0, C.Item("PROPV").Total, 2)
        Finally
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Previa)
        End Try
    End Sub

    ''' <summary>
    ''' IXBEFEN: the 2%, IETU and social-welfare lists take their keys whole, typed with spaces (2 is not 02, 5 is
    ''' not 45), and EX49 stops at the minimum wage of the paid day; factor S is not one of the vacation gratification's
    ''' SA and SE; and in a week with no vacation carried from earlier periods, the vacation days already counted in
    ''' DVAC are taken off the days in force once (7 - 2 = 5), and six unpaid absences leave none.
    ''' </summary>
    <Fact>
    Public Sub IxbefenMatchesWholeKeysCapsTheSocialWelfareAndCountsAbsencesAndVacationDaysOnce()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_IXBEFEN
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .TipoFactor = "S", .DiasTrabajados = 7}
        Dim Antes As Object() = {gPARAMS02.ConceptosPrevisionSocial, gPARAMS02.Conceptos2pSn, gPARAMS02.ConceptosIETU, gPARAMS02._2PorcientoSobreNomina,
                                 gPARAMS02.PagoVigencia, gPARAMS02.TipoCorteVacaciones}
        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Previas As Object() = {Tablas.GetField("gdtVACACIONES").GetValue(Nothing), Tablas.GetField("gdtVACACIONESPERANT").GetValue(Nothing)}
        Try
            gPARAMS02.ConceptosPrevisionSocial = "01, 45,"
            Dim W As CLS_COLLECTION_CONCEPTOS = Conceptos("45 5 49 EX49 DNOM DPEND", "45 5", "")
            W.Item("DNOM").Total = 1
            W.Item("45").Total = 300
            W.Item("5").Total = 200
            F.c_49_PREVISION_SOCIAL_(T, New CLS_PERIODO, W)
            Assert.Equal(300.0, W.Item("49").Total)
            Assert.Equal(100.0, W.Item("EX49").Total)

            gPARAMS02.Conceptos2pSn = "01, 02,"
            gPARAMS02.ConceptosIETU = "01, 02"
            gPARAMS02._2PorcientoSobreNomina = 0.02
            Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("2%SN B2%N BIETU 02 2", "02 2", "")
            D.Item("02").Total = 1000
            D.Item("2").Total = 500
            F.c_DOS_POR_CIENTO_SN_(T, New CLS_PERIODO, D)
            Assert.Equal(1000.0, D.Item("B2%N").Total)
            Assert.Equal(20.0, D.Item("2%SN").Total, 6)
            Assert.Equal(1000.0, D.Item("BIETU").Total)

            Dim G As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 20B", "20 20A 20B", "")
            G.Item("20").Cap1 = 5
            F.p_20B_GRATIF_X_VACACIONES(T, New CLS_PERIODO, G, Nothing, Nothing, Nothing)
            Assert.Equal(0.0, G.Item("20B").Total)

            gPARAMS02.PagoVigencia = "NO"
            gPARAMS02.TipoCorteVacaciones = ""
            Dim Vacaciones As New DataTable
            For Each columna As String In {"CLAVE_TRABAJADOR", "fecha", "CLAVE_AUSENTISMO"}
                Vacaciones.Columns.Add(columna)
            Next
            Vacaciones.Rows.Add("1001", "09/01/2024", "V")
            Vacaciones.Rows.Add("1001", "10/01/2024", "V")
            Tablas.GetField("gdtVACACIONES").SetValue(Nothing, Vacaciones)
            Tablas.GetField("gdtVACACIONESPERANT").SetValue(Nothing, Vacaciones.Clone())
            Dim Semana As New CLS_PERIODO With {.Clave = "01", .Categoria = "SEMANAL", .FechaInicial = #1/8/2024#, .FechaFinal = #1/14/2024#}
            Dim Dias As String = "DVIG DVAC DIASC DIASX DPXP DIASF DINCAP DIASM DIAST DIASO DIASP DIASR DIASS DDESC"
            Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos(Dias, "", "")
            V.Item("DVAC").Cap1 = 2
            F.c_DVIG_DiasTrabajados(T, Semana, V)
            Assert.Equal(5.0, V.Item("DVIG").Total)
            Dim U As CLS_COLLECTION_CONCEPTOS = Conceptos(Dias, "", "")
            U.Item("DIASF").Total = 6
            F.c_DVIG_DiasTrabajados(New CLS_TRABAJADORc With {.Clave = "1002", .DiasTrabajados = 7}, Semana, U)
            Assert.Equal(0.0, U.Item("DVIG").Total)
        Finally
            gPARAMS02.ConceptosPrevisionSocial = Antes(0)
            gPARAMS02.Conceptos2pSn = Antes(1)
            gPARAMS02.ConceptosIETU = Antes(2)
            gPARAMS02._2PorcientoSobreNomina = Antes(3)
            gPARAMS02.PagoVigencia = Antes(4)
            gPARAMS02.TipoCorteVacaciones = Antes(5)
            Tablas.GetField("gdtVACACIONES").SetValue(Nothing, Previas(0))
            Tablas.GetField("gdtVACACIONESPERANT").SetValue(Nothing, Previas(1))
        End Try
    End Sub

    ''' <summary>
    ''' GARDAZO: a week given in two rows, one of them truncated, is skipped, and a week in two rows of 4 hours is paid
    ''' once as 8 double hours; a holiday of a worker at the base is wholly exempt with nothing taxed, a stale taxable part
    ''' cleared; and an incapacity stored negated (-7) that covers the 7 days of the period clears the absences.
    ''' </summary>
    <Fact>
    Public Sub GardazoOvertimePaysAWeekInTwoRowsOnceSkipsATruncatedWeekAndAFullIncapacityClearsTheAbsences()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_GARDAZO
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400}
        Dim Kardex As New DataTable
        Kardex.Columns.Add("fecha_movimiento", GetType(Date))
        Kardex.Columns.Add("tipo_movimiento")
        GetType(CLS_TRABAJADOR).GetField("_kardex", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(T, Kardex)
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 PGR1 EXEN", "10 11 17 18", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 4})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 4})
        F.p_10_HorasExtras(T, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)
        Assert.Equal(8.0, C.Item("10").Cap1)

        Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("17", "17", "")
        D.Item("17").Capturado = True
        D.Item("17").Cap2 = 500
        D.Item("17").Gravado = 300
        F.p_17_TiempoExtraFestivoTrabajado(New CLS_TRABAJADORc With {.SueldoDiario = 100}, New CLS_PERIODO, D, Nothing, Nothing, Nothing)
        Assert.Equal(500.0, D.Item("17").Exento)
        Assert.Equal(0.0, D.Item("17").Gravado)

        Dim I As CLS_COLLECTION_CONCEPTOS = Conceptos("DIAST DINCAP DIASM DVIG DAUS DIPE DICG", "", "")
        I.Item("DIAST").Capturado = True
        I.Item("DINCAP").Total = -7
        I.Item("DVIG").Total = 7
        I.Item("DAUS").Total = -1
        F.c_DIRT_DiasIncapacidadRiesgo(T, New CLS_PERIODO, I)
        Assert.Equal(0.0, I.Item("DAUS").Total)
    End Sub

    ''' <summary>
    ''' GARDAZO: the provisions of a worker hired on 1 December take his first year in January (15 days of 365 over
    ''' 15 days), not the second; and the punctuality premium takes the absences, stored negated, off the days (7 less 2).
    ''' </summary>
    <Fact>
    Public Sub GardazoProvisionsTakeTheYearOfServiceAndThePunctualityPremiumTakesTheAbsencesOff()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.PremioPuntualidadSp = 0.1
        Dim F As New CLS_GARDAZO
        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Previa As Object = Tablas.GetField("dbTIPOSINTEGRACION").GetValue(Nothing)
        Dim Tipos As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            Tipos.Columns.Add(columna)
        Next
        Tipos.Rows.Add("A", "1", 15, 12, 25)
        Tipos.Rows.Add("A", "2", 30, 14, 50)
        Try
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Tipos)
            Dim A As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #12/1/2023#}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG DICG DVAC DPEND DINCAP DIASM DIAST DAUS AGUI", "", "")
            C.Item("DVIG").Total = 15
            F.c_AGUI_ProvisionAguinaldo(A, New CLS_PERIODO With {.FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#}, C)
            Assert.Equal(225.0, C.Item("AGUI").Total, 2)
        Finally
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Previa)
        End Try

        Dim P As CLS_COLLECTION_CONCEPTOS = Conceptos("DAUS DIPE DINCAP DIAST DVIG DICG DPEND 40", "40", "")
        P.Item("DVIG").Total = 7
        P.Item("DAUS").Total = -2
        F.p_40_PREMIO_PUNTUALIDAD_(New CLS_TRABAJADORc With {.CategoriaFactor = "S"}, New CLS_PERIODO, P)
        Assert.Equal(50.0, P.Item("40").Total, 6)
    End Sub

    ''' <summary>
    ''' GARDAZO's settlement (CLS_GARDAZO_fin): the aguinaldo of a leave on 31 January 2024 runs from 1 January of the
    ''' leave year (31 days of 15/365 at 365 = 465) and, at its cap of 30 wages of 15.5, is wholly exempt; a captured
    ''' balance of 2.5 vacation days is paid whole; and a week in two rows is paid once, a truncated one not at all.
    ''' </summary>
    <Fact>
    Public Sub GardazoSettlementPaysTheLeaveYearsAguinaldoExemptAtTheCapAFractionalBalanceAndAWeekInTwoRowsOnce()
        gPARAMS02.UMA_Diario = 15.5
        gPARAMS02.SalarioMinimoDf = 15.5
        Dim F As New CLS_GARDAZO_fin
        Dim T As New CLS_TRABAJADORc With {.Clave = "7778", .SueldoDiario = 365, .PrestacionAguinaldo = 15}
        Dim N As New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = #1/1/2015#, .FechaBaja = #1/31/2024#}
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 20B", "30 20B", "")
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, A, Conceptos("EX30", "", ""), N)
        Assert.Equal(465.0, A.Item("30").Total, 6)
        Assert.Equal(465.0, A.Item("30").Exento, 6)
        Assert.Equal(0.0, A.Item("30").Gravado, 6)

        A.Item("20B").Capturado = True
        A.Item("20B").Cap1 = 2.5
        F.p_20B_LiqSaldoVacaciones(New CLS_TRABAJADORc With {.SueldoDiario = 400}, New CLS_PERIODO, A, N)
        Assert.Equal(1000.0, A.Item("20B").Total)

        T = New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400}
        Dim Kardex As New DataTable
        Kardex.Columns.Add("fecha_movimiento", GetType(Date))
        Kardex.Columns.Add("tipo_movimiento")
        GetType(CLS_TRABAJADOR).GetField("_kardex", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(T, Kardex)
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 PGR1 EXEN", "10 11 17 18", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 4})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 4})
        F.p_10_HorasExtras(T, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)
        Assert.Equal(8.0, C.Item("10").Cap1)
    End Sub

    ''' <summary>
    ''' IXBEFEN's settlement (CLS_IXBEFEN_fin): the aguinaldo of a leave on 31 January 2024 runs from 1 January of the
    ''' leave year (31 days of 15/365 at 365 = 465) and, at its cap of 30 wages of 15.5, is wholly exempt; the savings box
    ''' pays balance 64, which it checks for.
    ''' </summary>
    <Fact>
    Public Sub IxbefenSettlementPaysTheLeaveYearsAguinaldoExemptAtTheCapAndPaysTheSavingsBox()
        gPARAMS02.UMA_Diario = 15.5
        gPARAMS02.SalarioMinimoDf = 15.5
        Dim F As New CLS_IXBEFEN_fin
        Dim T As New CLS_TRABAJADORc With {.Clave = "7778", .SueldoDiario = 365, .PrestacionAguinaldo = 15}
        Dim N As New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = #1/1/2015#, .FechaBaja = #1/31/2024#}
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 49Y", "30 49Y", "")
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, A, Conceptos("EX30", "", ""), N)
        Assert.Equal(465.0, A.Item("30").Total, 6)
        Assert.Equal(465.0, A.Item("30").Exento, 6)
        Assert.Equal(0.0, A.Item("30").Gravado, 6)

        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
        F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, A, Nothing, S)
        Assert.Equal(1500.0, A.Item("49Y").Total)
    End Sub

    ''' <summary>
    ''' DRYCLEAN: overtime skips a week whose first row is truncated and pays a week given in two rows once, its 4
    ''' double hours at twice the hourly rate of 400 / 8 (400, half of it exempt under the 5 minimum wages of 100).
    ''' </summary>
    <Fact>
    Public Sub DrycleanOvertimePaysDoubleHoursAtTwiceTheRateAWeekInTwoRowsOnceAndSkipsATruncatedWeek()
        ConTablas(
            Sub()
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 PGR1 EXEN", "10 11 17 18", "")
                Dim H As New CLS_TIEMPoEXTRA_COLLECTION
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3})
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 2})
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 2})
                Call New CLS_DRYCLEAN().p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .ClaveSucursal = "1"}, New CLS_PERIODO, C, H)
                Assert.Equal(4.0, C.Item("10").Cap1)
                Assert.Equal(400.0, C.Item("10").Total)
                Assert.Equal(200.0, C.Item("10").Exento)
                Assert.Equal(200.0, C.Item("10").Gravado)
            End Sub)
    End Sub

    ''' <summary>
    ''' DRYCLEAN: without the year's accumulations, a proportional vacation premium under its cap of 15 minimum wages
    ''' of 100 (6 days at 400 and 25%, 600) is exempt as paid and one above it (20 days, 2000) only up to the cap; the
    ''' anniversary premium of a period in an earlier year than today's pays that year's anniversary (12 days, 1200); and a
    ''' worker hired on 1 December is in his first year in January, so the aguinaldo, vacation and premium provisions take
    ''' his factor's first row over 15 days at 365.
    ''' </summary>
    <Fact>
    Public Sub DrycleanPremiumsExemptNoMoreThanTheyPayAPastYearsAnniversaryPaysAndProvisionsTakeTheYearOfService()
        Dim F As New CLS_DRYCLEAN
        ConTablas(
            Sub()
                For Each Caso As Double() In {New Double() {6, 600, 600}, New Double() {20, 2000, 1500}}
                    Dim Z As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 PGR1 EXEN", "20 20A 21", "")
                    Z.Item("20").Cap1 = Caso(0)
                    F.p_21_PRIMA_VACACIONAL_PROPORCIONAL_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .f_pvaca = 25, .ClaveSucursal = "1"}, New CLS_PERIODO, Z, Nothing)
                    Assert.Equal(Caso(1), Z.Item("21").Total)
                    Assert.Equal(Caso(2), Z.Item("21").Exento)
                    Assert.Equal(Caso(1) - Caso(2), Z.Item("21").Gravado)
                Next

                Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
                Dim T As New CLS_TRABAJADORc With {.SueldoDiario = 400, .f_vaca = 12, .f_pvaca = 25, .FechaIngreso = #3/3/2015#, .ClaveSucursal = "1"}
                F.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(T, New CLS_PERIODO With {.FechaInicial = #3/1/2021#, .FechaFinal = #3/15/2021#}, V, Nothing)
                Assert.Equal(1200.0, V.Item("21").Total)
                Assert.Equal(1200.0, V.Item("21").Exento)
            End Sub)

        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Previa As Object = Tablas.GetField("dbTIPOSINTEGRACION").GetValue(Nothing)
        Dim Tipos As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            Tipos.Columns.Add(columna)
        Next
        Tipos.Rows.Add("A", "1", 15, 12, 25)
        Tipos.Rows.Add("A", "2", 30, 14, 50)
        Try
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Tipos)
            Dim A As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #12/1/2023#}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM DPEND AGUI PVAC PROPV", "", "")
            C.Item("DNOM").Total = 15
            Dim S As New CLS_PERIODO With {.FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#}
            F.c_AGUI_PROVISION_AGUINALDO_(A, S, C)
            F.c_PVAC_PROVISION_VACACIONES_(A, S, C)
            F.c_PROPV_PROVISION_PRIMA_VACACIONES_(A, S, C)
            Assert.Equal(225.0, C.Item("AGUI").Total, 2)
            Assert.Equal(180.0, C.Item("PVAC").Total, 2)
            Assert.Equal(45.0, C.Item("PROPV").Total, 2)
        Finally
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Previa)
        End Try
    End Sub

    ''' <summary>
    ''' DRYCLEAN: the 2% and IETU lists take their keys whole, typed with spaces (2 is not 02); the vacation bonus
    ''' (6 a day) is paid to factor types SA and SE, not to S; a sickness leave of a factor type C, not a unionized CB to
    ''' SA, pays 60% of the integrated wage of 400 for 4 days (960), not 40% and 60% of the daily wage; and a type 6 payroll with no
    ''' days in the period refunds its negative net tax whole, not a non-finite amount (income 1000: 30.57 less 407.02).
    ''' </summary>
    <Fact>
    Public Sub DrycleanMatchesWholeKeysAndFactorTypesAndRefundsATypeSixTaxWithNoDays()
        Dim F As New CLS_DRYCLEAN
        Dim Antes As Object() = {gPARAMS02.Conceptos2pSn, gPARAMS02.ConceptosIETU, gPARAMS02._2PorcientoSobreNomina}
        Try
            gPARAMS02.Conceptos2pSn = "01, 02,"
            gPARAMS02.ConceptosIETU = "01, 02"
            gPARAMS02._2PorcientoSobreNomina = 0.02
            Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("2%SN B2%N BIETU 02 2", "02 2", "")
            D.Item("02").Total = 1000
            D.Item("2").Total = 500
            F.c_DOS_POR_CIENTO_SN_(New CLS_TRABAJADORc, New CLS_PERIODO, D)
            Assert.Equal(1000.0, D.Item("B2%N").Total)
            Assert.Equal(20.0, D.Item("2%SN").Total, 6)
            Assert.Equal(1000.0, D.Item("BIETU").Total)
        Finally
            gPARAMS02.Conceptos2pSn = Antes(0)
            gPARAMS02.ConceptosIETU = Antes(1)
            gPARAMS02._2PorcientoSobreNomina = Antes(2)
        End Try

        For Each Caso As Object() In {New Object() {"S", 0.0}, New Object() {"SE", 36.0}}
            Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 20B PGR1", "20 20A 20B", "")
            V.Item("20").Cap1 = 6
            F.p_20B_GRATIF_X_VACACIONES(New CLS_TRABAJADORc With {.TipoFactor = CStr(Caso(0))}, New CLS_PERIODO, V, Nothing, Nothing, Nothing)
            Assert.Equal(CDbl(Caso(1)), V.Item("20B").Total)
        Next

        Dim Incapacidades As Reflection.FieldInfo = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS").GetField("gdtINCAPACIDADESANTI")
        Dim Previa As Object = Incapacidades.GetValue(Nothing)
        Dim R As New DataTable
        R.Columns.Add("CLAVE_TRABAJADOR")
        R.Columns.Add("duracion", GetType(Integer))
        R.Columns.Add("tipo")
        R.Columns.Add("clasificacion")
        R.Rows.Add("1001", 4, "EG", "1")
        Try
            Incapacidades.SetValue(Nothing, R)
            Dim I As CLS_COLLECTION_CONCEPTOS = Conceptos("46A 46B 46C 46D PGR1", "46A 46B 46C 46D", "")
            F.p_46A_INCAPACIDAD_AL_40(New CLS_TRABAJADORc With {.Clave = "1001", .TipoFactor = "C", .SueldoDiario = 300, .SueldoIntegrado = 400}, New CLS_PERIODO, I, Nothing, Nothing, Nothing)
            Assert.Equal(0.0, I.Item("46A").Total)
            Assert.Equal(960.0, I.Item("46B").Total)
        Finally
            Incapacidades.SetValue(Nothing, Previa)
        End Try

        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("PGR1 IMP1 CRED SUBS 51 51A DVIG SEPD DVAC DAUS", "", "51")
        C.Item("PGR1").Total = 1000
        F.d_51_ISPT_Proyecta(New CLS_TRABAJADORc With {.Clave = "1001"}, New CLS_PERIODO With {.TipoNomina = 6}, C, Conceptos("PGR1 IMP1 CRED 51A DVIG SEPD DVAC", "", ""))
        Assert.Equal(-376.45, C.Item("51A").Total, 2)
    End Sub

    ''' <summary>
    ''' GARDARIO: one week of 18 double hours at a daily 400 exempts half of its 1800 only up to the one week's cap of
    ''' 5 minimum wages of 100 (500), not two weeks' cap; two captured triple hours stay 2 and pay 300; and a holiday and a
    ''' rest day worked in that week exempt nothing, as the double hours took the whole cap.
    ''' </summary>
    <Fact>
    Public Sub GardarioOvertimeCountsOneWeekOnceKeepsCapturedTripleHoursAndExemptsTheHolidayAndRestDayOnlyWhatTheCapLeaves()
        Dim F As New CLS_GARDARIO
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .ClaveSucursal = "1", .SueldoDiario = 400}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 PGR1 EXEN BIMS", "10 11 17 18", "")
        C.Item("11").Capturado = True
        C.Item("11").Cap1 = 2
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 18, .FestivoActual = 1, .DescansoActuales = 1})
        ConTablas(Sub() F.p_10_HORAS_EXTRAS_(T, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H))
        Assert.Equal(1800.0, C.Item("10").Total)
        Assert.Equal(500.0, C.Item("10").Exento)
        Assert.Equal(2.0, C.Item("11").Cap1)
        Assert.Equal(300.0, C.Item("11").Total)
        Assert.Equal(800.0, C.Item("17").Total)
        Assert.Equal(0.0, C.Item("17").Exento)
        Assert.Equal(800.0, C.Item("18").Total)
        Assert.Equal(0.0, C.Item("18").Exento)
    End Sub

    ''' <summary>
    ''' GARDARIO: the anniversary premium of a 3 March 2020 hire is paid in the period of 1-15 March 2024 (the fourth
    ''' year's 12 days at 25% of 400, exempt under the cap), whatever today's year; and a worker hired on 1 December is in
    ''' his first year in January, so the aguinaldo, vacation and premium provisions take his factor's first row over 15 days.
    ''' </summary>
    <Fact>
    Public Sub GardarioAnniversaryPremiumTakesThePeriodsYearAndTheProvisionsTakeTheYearOfService()
        Dim F As New CLS_GARDARIO
        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Previa As Object = Tablas.GetField("dbTIPOSINTEGRACION").GetValue(Nothing)
        Dim Tipos As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            Tipos.Columns.Add(columna)
        Next
        Tipos.Rows.Add("A", "1", 15, 12, 25)
        Tipos.Rows.Add("A", "2", 30, 14, 50)
        Tipos.Rows.Add("A", "4", 12, 12, 25)
        Try
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Tipos)
            Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
            Dim T As New CLS_TRABAJADORc With {.ClaveSucursal = "1", .TipoTrabajador = "A", .FechaIngreso = #3/3/2020#, .SueldoDiario = 400}
            ConTablas(Sub() F.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(T, New CLS_PERIODO With {.FechaInicial = #3/1/2024#, .FechaFinal = #3/15/2024#}, V, Nothing))
            Assert.Equal(1200.0, V.Item("21").Total)
            Assert.Equal(1200.0, V.Item("21").Exento)

            Dim A As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #12/1/2023#}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG DVAC DPEND AGUI PVAC PROPV", "", "")
            C.Item("DVIG").Total = 15
            Dim S As New CLS_PERIODO With {.FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#}
            F.c_AGUI_PROVISION_AGUINALDO_(A, S, C)
            F.c_PVAC_PROVISION_VACACIONES_(A, S, C)
            F.c_PROPV_PROVISION_PRIMA_VACACIONES_(A, S, C)
            Assert.Equal(225.0, C.Item("AGUI").Total, 2)
            Assert.Equal(180.0, C.Item("PVAC").Total, 2)
            Assert.Equal(45.0, C.Item("PROPV").Total, 2)
        Finally
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Previa)
        End Try
    End Sub

    ''' <summary>
    ''' GARDARIO: the 2% list, typed with spaces, takes its keys whole (2 is not 02), so 1000 on 02 gives 20; and a
    ''' captured IMSS deduction of 250 is taken as it is, leaving the 15 days worked as they were.
    ''' </summary>
    <Fact>
    Public Sub GardarioMatchesWholeKeysInThePayrollTaxListAndACapturedImssLeavesTheDaysWorked()
        Dim F As New CLS_GARDARIO
        Dim Antes As Object() = {gPARAMS02.Conceptos2pSn, gPARAMS02._2PorcientoSobreNomina}
        Try
            gPARAMS02.Conceptos2pSn = "01, 02,"
            gPARAMS02._2PorcientoSobreNomina = 0.02
            Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("2%SN 02 2", "02 2", "")
            D.Item("02").Total = 1000
            D.Item("2").Total = 500
            F.c_DOS_POR_CIENTO_SN_(New CLS_TRABAJADORc, New CLS_PERIODO, D)
            Assert.Equal(20.0, D.Item("2%SN").Total, 6)
        Finally
            gPARAMS02.Conceptos2pSn = Antes(0)
            gPARAMS02._2PorcientoSobreNomina = Antes(1)
        End Try

        Dim I As CLS_COLLECTION_CONCEPTOS = Conceptos("52 DVIG", "", "52")
        I.Item("52").Capturado = True
        I.Item("52").Cap1 = 250
        I.Item("DVIG").Total = 15
        ConTablas(Sub() F.d_52_Imss(New CLS_TRABAJADORc With {.Clave = "1001", .ClaveSucursal = "1", .SueldoDiario = 400}, New CLS_PERIODO, I, Nothing, Nothing, Nothing))
        Assert.Equal(250.0, I.Item("52").Total)
        Assert.Equal(15.0, I.Item("DVIG").Total)
    End Sub

    ''' <summary>
    ''' GARDARIO's settlement (CLS_GARDARIO_fin): the aguinaldo of a leave on 31 January 2024 runs from 1 January of the
    ''' leave year (15 / 365 x 31 at 365), whatever today's year; the proportional vacation of a 5 March hire counts from
    ''' his last 5 March under a culture that reads the month first; and a captured 51A of 50 is kept with 51 not captured.
    ''' </summary>
    <Fact>
    Public Sub GardarioSettlementPaysTheLeaveYearsAguinaldoCountsTheVacationFromTheAnniversaryDayFirstAndTakesACaptured51A()
        Dim F As New CLS_GARDARIO_fin
        Dim T As New CLS_TRABAJADORc With {.Clave = "7778", .ClaveSucursal = "1", .SueldoDiario = 365, .PrestacionAguinaldo = 15, .FechaIngreso = #1/1/2015#, .FechaBaja = #1/31/2024#}
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 PGR2", "30", "")
        ConTablas(Sub() F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, A, Conceptos("EX30", "", "")))
        Assert.Equal(465.0, A.Item("30").Total, 6)

        Dim Cultura As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Try
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
            Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("20A PGR1", "20A", "")
            F.p_20A_VacacionesProporcion(New CLS_TRABAJADORc With {.SueldoDiario = 1, .PrestacionVacaciones = 365, .FechaIngreso = #3/5/2015#, .FechaBaja = Date.Today}, New CLS_PERIODO, V)
            Dim Aniversario As New Date(Date.Today.Year, 3, 5)
            If Aniversario >= Date.Today Then Aniversario = Aniversario.AddYears(-1)
            Assert.Equal(CDbl((Date.Today - Aniversario).Days + 1), V.Item("20A").Cap1, 6)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = Cultura
        End Try

        Dim I As CLS_COLLECTION_CONCEPTOS = Conceptos("PGR1 IMP1 CRED SUBS SUBN 51 51A 800", "", "51 51A")
        I.Item("51A").Capturado = True
        I.Item("51A").Cap1 = 50
        F.d_51_ISPT_FIN_(T, New CLS_PERIODO, I, Conceptos("PGR1 IMP1 CRED", "", ""))
        Assert.Equal(50.0, I.Item("51A").Total)
    End Sub

    ''' <summary>
    ''' DRATEREL_514: without annual totals a proportional premium of 0 (no vacation paid) and a captured-rule
    ''' premium of 0 (nothing captured) exempt nothing, where the cap of 15 x 100 was booked with a taxable part of -1500.
    ''' </summary>
    <Fact>
    Public Sub Draterel514ZeroPremiumsWithoutAnnualTotalsBookNoCap()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_DRATEREL_514
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .f_pvaca = 25}
        Dim P As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 PGR1 EXEN", "20 20A 21", "")
        F.p_21_PRIMA_VACACIONAL_PROPORCIONAL_(T, New CLS_PERIODO, P, Nothing)
        Dim K As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 PGR1 EXEN", "20 20A 21", "")
        F.p_21_PRIMA_VACACIONAL_CAPTURADA_(T, New CLS_PERIODO, K, Nothing)
        For Each C As CLS_COLLECTION_CONCEPTOS In {P, K}
            Assert.Equal(0.0, C.Item("21").Total)
            Assert.Equal(0.0, C.Item("EX21").Total)
            Assert.Equal(0.0, C.Item("21").Exento)
            Assert.Equal(0.0, C.Item("21").Gravado)
            Assert.Equal(0.0, C.Item("EXEN").Total)
        Next
    End Sub

    ''' <summary>
    ''' DRATEREL_514: a week's taxable pay in the month's second week is taxed as the first week's, the month's
    ''' pay so far being divided by the month's days so far (14), not by the week's 7; and a trust worker's fixed housing
    ''' credit of 3000 a month counts the 31st day at the fortnight that closes a 31-day month (16 days, 1600).
    ''' </summary>
    <Fact>
    Public Sub Draterel514ProjectsTheMonthOverItsDaysSoFarAndCountsATrustWorkersHousingDay()
        Dim F As New CLS_DRATEREL_514
        Dim dias As Double = gPARAMS02.DiasProyecta
        Dim confianza As Boolean = gPARAMS02.PagoConfianza
        Try
            gPARAMS02.DiasProyecta = 30.4
            Dim Impuesto As New List(Of Double)
            Using Mensajes As New Timer With {.Interval = 200, .Enabled = True}
                AddHandler Mensajes.Tick, Sub() Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList().ForEach(Sub(M) M.Close())
                For Each acumulado As Double In {0, 2800}
                    Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG SEPD DPEND DVAC DIASC DAUS DINCAP PGR1 PSGR IMP1 SUBS CRED 51 51A 800 PERC", "", "")
                    Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG SEPD DPEND DVAC DIASC DAUS DINCAP PGR1 PSGR IMP1 CRED", "", "")
                    C.Item("DVIG").Total = 7
                    C.Item("PGR1").Total = 2800
                    A.Item("DVIG").AcumuladoMensual = If(acumulado = 0, 0, 7)
                    A.Item("PGR1").AcumuladoMensual = acumulado
                    F.d_51_ISPT_(New CLS_TRABAJADORc With {.Clave = "1001"}, New CLS_PERIODO, C, A)
                    Impuesto.Add(C.Item("IMP1").Total)
                Next
            End Using
            Assert.NotEqual(0.0, Impuesto(0))
            Assert.Equal(Impuesto(0), Impuesto(1), 6)

            gPARAMS02.PagoConfianza = True
            Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("56 DNOM DVAC DIASC DPEND SEPD", "", "56")
            D.Item("DNOM").Total = 15
            F.d_56_CreditoInfonavit(New CLS_TRABAJADORc With {.Clave = "1001", .CategoriaFactor = "C", .TipoCredito = 2, .ValorCredito = 3000},
                                    New CLS_PERIODO With {.FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#, .Categoria = "QUINCENAL", .MesFin = True},
                                    D, Conceptos("56", "", ""), New CLS_SALDOS_COLLECTION, New CLS_TIEMPoEXTRA_COLLECTION)
            Assert.Equal(1600.0, D.Item("56").Total, 6)
        Finally
            gPARAMS02.DiasProyecta = dias
            gPARAMS02.PagoConfianza = confianza
        End Try
    End Sub

    ''' <summary>
    ''' DRATEREL_514's and DRATEREL's settlements: an F09 whose company has no former-benefits row counts 0
    ''' vacation days, so DVAC takes them and concept 21 is seeded for the premium, and its aguinaldo is 0; the fund
    ''' refund of a worker with a 54 balance of 5000 and no 54A balance is 5000 plus 42 twice.
    ''' </summary>
    <Fact>
    Public Sub Draterel514AndDraterelSettlementsTakeAnF09WithoutFactorRowsAndReturnAFundWithout54A()
        Dim T As New CLS_TRABAJADORc With {.Clave = "7778", .SueldoDiario = 365, .PrestacionAguinaldo = 15}
        Dim N As New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F09", .ClaveCompania = "999", .FechaIngreso = #1/1/2015#, .FechaBaja = #1/31/2024#}
        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "54", .Saldo = 5000})
        Dim Resultados As New List(Of CLS_COLLECTION_CONCEPTOS)
        ' A failure's message is closed so that it shows as a wrong total.
        Using Mensajes As New Timer With {.Interval = 200, .Enabled = True}
            AddHandler Mensajes.Tick, Sub() Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList().ForEach(Sub(M) M.Close())
            For Each F As Object In {New CLS_DRATEREL_514_fin, New CLS_DRATEREL_fin}
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("20A 21 DVAC PGR1 30 EX30 42 54B", "20A 21 30", "54B")
                C.Item("DVAC").Total = 5
                C.Item("30").Total = 900
                C.Item("42").Total = 200
                F.p_20A_VacacionesProporcion(T, New CLS_PERIODO, C, N)
                F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, C, Conceptos("EX30", "", ""), N)
                F.d_54B_DevFondoAhorroTrabajador(T, New CLS_PERIODO, C, Conceptos("54B", "", ""), S)
                Resultados.Add(C)
            Next
        End Using
        For Each C As CLS_COLLECTION_CONCEPTOS In Resultados
            Assert.Equal(0.0, C.Item("DVAC").Total)
            Assert.True(C.Item("21").Capturado)
            Assert.Equal(0.0, C.Item("30").Total)
            Assert.Equal(5400.0, C.Item("54B").Total)
        Next
    End Sub

    ''' <summary>
    ''' HYATTrm: overtime pays a week given in two rows once (6 double hours at 400 / 8 x 2, half of it exempt)
    ''' and skips a week with a row marked truncated; without annual totals a premium of 900 under the cap of 15 x 100
    ''' is wholly exempt; a captured attendance bonus of 300 is paid; and the clause 26 payment's tax is charged positive,
    ''' IMP1 less CRED being what 51 withholds.
    ''' </summary>
    <Fact>
    Public Sub HyattPaysAnOvertimeWeekOnceExemptsAPremiumUnderTheCapPaysTheBonusAndChargesThePaymentsTax()
        ConTablas(
            Sub()
                Dim F As New CLS_HYATTrm
                Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .ClaveSucursal = "1", .TipoTrabajador = "A"}
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 PGR1 EXEN", "10 11 17 18", "")
                Dim H As New CLS_TIEMPoEXTRA_COLLECTION
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3})
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3})
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
                H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
                F.p_10_HORAS_EXTRAS_(T, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)
                Assert.Equal(6.0, C.Item("10").Cap1)
                Assert.Equal(600.0, C.Item("10").Total, 6)
                Assert.Equal(300.0, C.Item("EX10").Total, 6)

                Dim tabla As New DataTable
                For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_vacaciones", "porcentaje_prima"}
                    tabla.Columns.Add(columna)
                Next
                GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS").GetField("dbTIPOSINTEGRACION").SetValue(Nothing, tabla)
                Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 PGR1 EXEN", "20 20A 21", "")
                V.Item("21").Capturado = True
                V.Item("21").Cap2 = 900
                F.p_21_PRIMA_VACACIONAL_PROPORCIONAL_(T, New CLS_PERIODO With {.FechaInicial = #3/1/2024#}, V, Nothing)
                Assert.Equal(900.0, V.Item("EX21").Total)
                Assert.Equal(900.0, V.Item("21").Exento)
                Assert.Equal(0.0, V.Item("21").Gravado)

                Dim B As CLS_COLLECTION_CONCEPTOS = Conceptos("41", "41", "")
                B.Item("41").Capturado = True
                B.Item("41").Cap1 = 300
                F.p_41_PREMIO_ASISTENCIA_(T, New CLS_PERIODO, B)
                Assert.Equal(300.0, B.Item("41").Total)

                Dim I As CLS_COLLECTION_CONCEPTOS = Conceptos("04 IMP1 CRED 51", "04", "51")
                I.Item("04").Reglamento = 80
                I.Item("04").Total = 6000
                F.d_51B_REGLAMENTO_86_ESPECIAL_(T, New CLS_PERIODO, I, New CLS_SALDOS_COLLECTION)
                Assert.True(I.Item("IMP1").Total > 0)
                Assert.True(I.Item("51").Total > 0)
                Assert.Equal(I.Item("51").Total, I.Item("IMP1").Total - I.Item("CRED").Total, 6)
            End Sub)
    End Sub

    ''' <summary>
    ''' HYATTrm's settlement (CLS_HYATTrm_fin): the aguinaldo of a leave on 31 January 2024 runs from 1 January of the
    ''' leave year (15 / 365 x 31 at 365); a dismissal whose type gives 3 indemnity months (paid in 32) and 20 days a year
    ''' pays 32A at 20 days for each of 2 years, not the months again; and an attendance bonus captured in its second
    ''' field (250) is paid.
    ''' </summary>
    <Fact>
    Public Sub HyattSettlementPaysTheLeaveYearsAguinaldoTwentyDaysAYearAndABonusCapturedInItsSecondField()
        ConTablas(
            Sub()
                Dim F As New CLS_HYATTrm_fin
                Dim T As New CLS_TRABAJADORc With {.Clave = "7778", .SueldoDiario = 365, .PrestacionAguinaldo = 15, .ClaveSucursal = "1",
                                                   .Antiguedad = 2, .FechaBaja = #1/31/2024#, .TipoTrabajador = "A"}
                Dim N As New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "02", .IndemnizacionMeses = 3, .AntiguedadDias = 20}
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 PGR2 DVIG 32 32A 41 PGR1 PERC", "30 32 32A 41", "")
                F.p_30_AGUINALDO_(T, New CLS_PERIODO, C, N, Conceptos("EX30", "", ""))
                Assert.Equal(465.0, C.Item("30").Total, 6)

                F.p_32A_INDEMNIZACION_(T, New CLS_PERIODO, C, N)
                Assert.Equal(14600.0, C.Item("32A").Total, 6)

                C.Item("41").Capturado = True
                C.Item("41").Cap2 = 250
                F.p_41_PREMIO_ASISTENCIA_(T, New CLS_PERIODO, C, N)
                Assert.Equal(250.0, C.Item("41").Total)
            End Sub)
    End Sub

    ''' <summary>
    ''' DRYCLEAN's settlement (CLS_DRYCLEAN_fin): the aguinaldo of a leave on 31 January 2024 runs from 1 January of
    ''' the leave year (31 days of 15/365 at 365 = 465); the savings box pays balance 64, which it checks for; and the fund
    ''' returns the worker's 5000 and twice the 200 of 42 when the company's 54A balance is missing.
    ''' </summary>
    <Fact>
    Public Sub DrycleanSettlementPaysTheLeaveYearsAguinaldoTheSavingsBoxAndAFundWithout54A()
        Dim F As New CLS_DRYCLEAN_fin
        Dim T As New CLS_TRABAJADORc With {.Clave = "7778", .SueldoDiario = 365, .PrestacionAguinaldo = 15, .ClaveSucursal = "1"}
        Dim N As New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = #1/1/2015#, .FechaBaja = #1/31/2024#}
        Dim sucursales As New DataTable
        sucursales.Columns.Add("CLAVE_SUCURSAL")
        GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS").GetField("dbTRAHISSUjoindbSUCURSALjoindbREGIPATR").SetValue(Nothing, sucursales)
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 PGR2 49Y 42 54B", "30 49Y", "54B")
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, A, Conceptos("EX30", "", ""), N)
        Assert.Equal(465.0, A.Item("30").Total, 6)

        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "54", .Saldo = 5000})
        F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, A, Nothing, S)
        Assert.Equal(1500.0, A.Item("49Y").Total)
        A.Item("42").Total = 200
        F.d_54B_DevFondoAhorroTrabajador(T, New CLS_PERIODO, A, Conceptos("54B", "", ""), S)
        Assert.Equal(5400.0, A.Item("54B").Total)
    End Sub

    ''' <summary>
    ''' JALSARA: 20 overtime hours with 2 triple hours captured on 11, and 10 hours with the same capture, keep 11's
    ''' Cap1 at 2 and pay 2 triple hours at a daily 400 (300), where the capture was doubled.
    ''' </summary>
    <Fact>
    Public Sub JalsaraOvertimeKeepsCapturedTripleHours()
        Dim F As New CLS_JALSARA
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .ClaveSucursal = "1", .SueldoDiario = 400}
        For Each horas As Double In {20, 10}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 PGR1 EXEN BIMS", "10 11 17 18", "")
            C.Item("11").Capturado = True
            C.Item("11").Cap1 = 2
            Dim H As New CLS_TIEMPoEXTRA_COLLECTION
            H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = horas})
            ConTablas(Sub() F.p_10_HORAS_EXTRAS_(T, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H))
            Assert.Equal(2.0, C.Item("11").Cap1)
            Assert.Equal(300.0, C.Item("11").Total)
        Next
    End Sub

    ''' <summary>
    ''' JALSARA: without annual totals a proportional premium of 250 under the cap of 15 x 100 is exempt whole, with
    ''' nothing taken off the taxable pay; the anniversary premium of a 3 March 2020 hire is paid in the period of 1-15
    ''' March 2024 (12 days at 25% of 400), whatever today's year; a week's savings fund at a daily 3000 is capped at 1.3
    ''' minimum wages a day of the week (910), not at half a month's; and a worker hired on 1 December is in his first
    ''' year in January, so the aguinaldo, vacation and premium provisions take his factor's first row over 15 days.
    ''' </summary>
    <Fact>
    Public Sub JalsaraPremiumsExemptNoMoreThanTheyPayAPastYearsAnniversaryPaysTheFundTakesAWeeksCapAndProvisionsTakeTheYearOfService()
        Dim F As New CLS_JALSARA
        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Previa As Object = Tablas.GetField("dbTIPOSINTEGRACION").GetValue(Nothing)
        Dim Fondo As Double = gPARAMS02.FondoAhorroCp
        Dim Tipos As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            Tipos.Columns.Add(columna)
        Next
        Tipos.Rows.Add("A", "1", 15, 12, 25)
        Tipos.Rows.Add("A", "2", 30, 14, 50)
        Tipos.Rows.Add("A", "4", 12, 12, 25)
        Try
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Tipos)
            gPARAMS02.FondoAhorroCp = 0.13
            Dim T As New CLS_TRABAJADORc With {.ClaveSucursal = "1", .TipoTrabajador = "A", .FechaIngreso = #3/3/2020#, .SueldoDiario = 400}
            Dim P As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 PGR1 EXEN", "20 20A 21", "")
            P.Item("20").Total = 1000
            ConTablas(Sub() F.p_21_PRIMA_VACACIONAL_PROPORCIONAL_(T, New CLS_PERIODO, P, Nothing))
            Assert.Equal(250.0, P.Item("EX21").Total)
            Assert.Equal(0.0, P.Item("21").Gravado)
            Assert.Equal(0.0, P.Item("PGR1").Total)

            Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
            ConTablas(Sub() F.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(T, New CLS_PERIODO With {.FechaInicial = #3/1/2024#, .FechaFinal = #3/15/2024#}, V, Nothing))
            Assert.Equal(1200.0, V.Item("21").Total)
            Assert.Equal(1200.0, V.Item("21").Exento)

            Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("42 EX42 EXEN DVIG DVAC", "42", "")
            D.Item("DVIG").Total = 7
            ConTablas(Sub() F.p_42_FondoAhorro(New CLS_TRABAJADORc With {.ClaveSucursal = "1", .TipoTrabajador = "A", .SueldoDiario = 3000}, New CLS_PERIODO With {.Dias = 7}, D, Nothing, Nothing, Nothing))
            Assert.Equal(910.0, D.Item("42").Total, 6)

            Dim A As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #12/1/2023#}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG DVAC DPEND AGUI PVAC PROPV", "", "")
            C.Item("DVIG").Total = 15
            Dim S As New CLS_PERIODO With {.FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#}
            F.c_AGUI_PROVISION_AGUINALDO_(A, S, C)
            F.c_PVAC_PROVISION_VACACIONES_(A, S, C)
            F.c_PROPV_PROVISION_PRIMA_VACACIONES_(A, S, C)
            Assert.Equal(225.0, C.Item("AGUI").Total, 2)
            Assert.Equal(180.0, C.Item("PVAC").Total, 2)
            Assert.Equal(45.0, C.Item("PROPV").Total, 2)
        Finally
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Previa)
            gPARAMS02.FondoAhorroCp = Fondo
        End Try
    End Sub

    ''' <summary>
    ''' JALSARA: the 2% and IETU lists, typed with spaces, take their keys whole (2 is not 02), so 1000 on 02 gives
    ''' 20 and an IETU base of 1000; a captured IMSS deduction of 250 leaves the 15 days worked as they were; and a fund
    ''' loan captured on 62 charges its own 500.
    ''' </summary>
    <Fact>
    Public Sub JalsaraMatchesWholeKeysACapturedImssLeavesTheDaysWorkedAndTheFundLoanTakesItsCapture()
        Dim F As New CLS_JALSARA
        Dim Antes As Object() = {gPARAMS02.Conceptos2pSn, gPARAMS02._2PorcientoSobreNomina, gPARAMS02.ConceptosIETU}
        Try
            gPARAMS02.Conceptos2pSn = "01, 02,"
            gPARAMS02._2PorcientoSobreNomina = 0.02
            gPARAMS02.ConceptosIETU = "01, 02"
            Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("2%SN B2%N BIETU 02 2", "02 2", "")
            D.Item("02").Total = 1000
            D.Item("2").Total = 500
            F.c_DOS_POR_CIENTO_SN_(New CLS_TRABAJADORc, New CLS_PERIODO, D)
            Assert.Equal(20.0, D.Item("2%SN").Total, 6)
            Assert.Equal(1000.0, D.Item("BIETU").Total)
        Finally
            gPARAMS02.Conceptos2pSn = Antes(0)
            gPARAMS02._2PorcientoSobreNomina = Antes(1)
            gPARAMS02.ConceptosIETU = Antes(2)
        End Try

        Dim I As CLS_COLLECTION_CONCEPTOS = Conceptos("52 52A DVIG 62 63", "", "52 62 63")
        I.Item("52").Capturado = True
        I.Item("52").Cap1 = 250
        I.Item("DVIG").Total = 15
        I.Item("62").Cap1 = 500
        ConTablas(Sub() F.d_52_Imss(New CLS_TRABAJADORc With {.Clave = "1001", .ClaveSucursal = "1", .SueldoDiario = 400}, New CLS_PERIODO, I, Nothing, Nothing, Nothing))
        F.d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(New CLS_TRABAJADORc, New CLS_PERIODO, I, Nothing)
        Assert.Equal(250.0, I.Item("52").Total)
        Assert.Equal(15.0, I.Item("DVIG").Total)
        Assert.Equal(500.0, I.Item("62").Total)
    End Sub

    ''' <summary>
    ''' JALSARA's settlement (CLS_JALSARA_fin): the aguinaldo of a leave on 31 January 2024 runs from 1 January of the
    ''' leave year (15 / 365 x 31 at 365), whatever today's year; the proportional vacation of a 5 March hire counts from
    ''' his last 5 March under a culture that reads the month first; and 2 Sundays at 400 x 25% (200) are paid to a worker
    ''' of type B with no department, where the lists name type AB and department D1.
    ''' </summary>
    <Fact>
    Public Sub JalsaraSettlementPaysTheLeaveYearsAguinaldoCountsTheVacationFromTheAnniversaryDayFirstAndMatchesWholeSundayCodes()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_JALSARA_fin
        Dim T As New CLS_TRABAJADORc With {.Clave = "7778", .ClaveSucursal = "1", .SueldoDiario = 365, .PrestacionAguinaldo = 15, .FechaIngreso = #1/1/2015#, .FechaBaja = #1/31/2024#}
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 PGR2", "30", "")
        ConTablas(Sub() F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, A, Conceptos("EX30", "", "")))
        Assert.Equal(465.0, A.Item("30").Total, 6)

        Dim Cultura As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Try
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
            Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("20A PGR1", "20A", "")
            F.p_20A_VacacionesProporcion(New CLS_TRABAJADORc With {.SueldoDiario = 1, .PrestacionVacaciones = 365, .FechaIngreso = #3/5/2015#, .FechaBaja = Date.Today}, New CLS_PERIODO, V)
            Dim Aniversario As New Date(Date.Today.Year, 3, 5)
            If Aniversario >= Date.Today Then Aniversario = Aniversario.AddYears(-1)
            Assert.Equal(CDbl((Date.Today - Aniversario).Days + 1), V.Item("20A").Cap1, 6)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = Cultura
        End Try

        Dim Antes As Object() = {gPARAMS02.NoPagaPrimaDominicalTT, gPARAMS02.NoPagaPrimaDominicalDepto, gPARAMS02.NoPagaPrimaDominicalPuesto, gPARAMS02.PrimaDominical}
        Try
            gPARAMS02.NoPagaPrimaDominicalTT = "AB,"
            gPARAMS02.NoPagaPrimaDominicalDepto = "D1,"
            gPARAMS02.NoPagaPrimaDominicalPuesto = ""
            gPARAMS02.PrimaDominical = 0.25
            Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("19 EX19 PGR1", "19", "")
            D.Item("19").Cap1 = 2
            F.p_19_PRIMA_DOMINICAL_FIN_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .TipoTrabajador = "B", .ClaveDepartamento = "", .ClavePuesto = "P1",
                                                               .Descanso1 = "LUNES", .Descanso2 = ""}, New CLS_PERIODO, D)
            Assert.Equal(200.0, D.Item("19").Total)
            Assert.Equal(200.0, D.Item("19").Exento)
        Finally
            gPARAMS02.NoPagaPrimaDominicalTT = Antes(0)
            gPARAMS02.NoPagaPrimaDominicalDepto = Antes(1)
            gPARAMS02.NoPagaPrimaDominicalPuesto = Antes(2)
            gPARAMS02.PrimaDominical = Antes(3)
        End Try
    End Sub

    ''' <summary>
    ''' JALDETRO: overtime pays a week given in two rows once (6 hours at 400 / 8 x 2, 300 exempt) and skips a
    ''' truncated week; a rest day paid in an earlier week leaves this week's cap (5 minimum wages of 100) open, so the
    ''' fixed hours (7 at 400 / 7 x 2) take the 200 the double hours left and no more; and a fixed INFONAVIT credit of
    ''' 1000 a bimester starting on the period's last day charges that one day (2000 / 61 = 32.79), prorated once.
    ''' </summary>
    <Fact>
    Public Sub JaldetroOvertimePaysAWeekInTwoRowsOnceSkipsATruncatedWeekKeepsTheCapAndChargesAStartingCreditItsDays()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_JALDETRO
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 10C PGR1 EXEN", "10 11 17 18 10C", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .DescansoActuales = 1})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3, .HorasExtra_fijas = 7})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 3})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 3, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        F.p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400}, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)
        Assert.Equal(6.0, C.Item("10").Cap1)
        Assert.Equal(600.0, C.Item("10").Total)
        Assert.Equal(300.0, C.Item("10").Exento)
        Assert.Equal(800.0, C.Item("10C").Total, 6)
        Assert.Equal(200.0, C.Item("10C").Exento, 6)

        Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("56 DVIG DVAC DIASC DPEND SEPD DFXV DIASZ", "", "56")
        D.Item("DVIG").Total = 15
        F.d_56_CreditoInfonavit(New CLS_TRABAJADORc With {.Clave = "1001", .TipoCredito = 2, .ValorCredito = 1000, .FechaIniciaCredito = #3/15/2024#},
                                New CLS_PERIODO With {.Categoria = "QUINCENAL", .FechaInicial = #3/1/2024#, .FechaFinal = #3/15/2024#, .Dias_Bim = 61}, D, Nothing, Nothing, Nothing)
        Assert.Equal(32.79, D.Item("56").Total, 2)
    End Sub

    ''' <summary>
    ''' JALDETRO: a captured premium of 1000 under the 15-day cap of 1500 (minimum wage 100) exempts the 1000 it
    ''' pays, not the cap; a premium captured as 25% alone pays a quarter of the vacation pay 20 (2000); and under a
    ''' culture that reads the month first the anniversary premium of a 5 March hire is paid in the period of 1 to 15
    ''' March 2024 (12 days at 400 x 25%).
    ''' </summary>
    <Fact>
    Public Sub JaldetroPremiumsExemptNoMoreThanTheyPayAPercentagePremiumPaysAndTheAnniversaryIsReadDayFirst()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_JALDETRO
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .TipoTrabajador = "A", .FechaIngreso = #3/5/2020#}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 PGR1 EXEN DPVA", "20 20A 21", "")
        C.Item("21").Total = 1000
        F.p_21_PRIMA_VACACIONAL_CAPTURADA_(T, New CLS_PERIODO, C, Nothing)
        Assert.Equal(1000.0, C.Item("21").Exento)
        Assert.Equal(0.0, C.Item("21").Gravado)

        Dim K As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 PGR1 EXEN DPVA", "20 20A 21", "")
        K.Item("20").Total = 2000
        K.Item("21").Capturado = True
        K.Item("21").Cap2 = 25
        F.p_21_PRIMA_VACACIONAL_(T, New CLS_PERIODO, K, Nothing)
        Assert.Equal(500.0, K.Item("21").Total)

        Dim tabla As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            tabla.Columns.Add(columna)
        Next
        tabla.Rows.Add("A", "4", 15, 12, 25)
        GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS").GetField("dbTIPOSINTEGRACION").SetValue(Nothing, tabla)
        Dim frecuencia As String = gPARAMS02.Frecuencia_PrimaVac
        Dim Antes As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
        Try
            gPARAMS02.Frecuencia_PrimaVac = "PA"
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
            F.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(T, New CLS_PERIODO With {.Ejercicio = 2024, .FechaInicial = #3/1/2024#, .FechaFinal = #3/15/2024#}, A, Nothing)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = Antes
            gPARAMS02.Frecuencia_PrimaVac = frecuencia
        End Try
        Assert.Equal(1200.0, A.Item("21").Total)
    End Sub

    ''' <summary>
    ''' JALDETRO: a concept 01 is in neither the social welfare total, the 2% payroll tax base nor the IETU base
    ''' when only 101 is listed; and a worker of no factor type is paid his general illness incapacity at 60% of the
    ''' integrated wage (420 x 5 days), not split 40/60 on the daily wage as the listed factor types are.
    ''' </summary>
    <Fact>
    Public Sub JaldetroMatchesWholeKeysAndWholeFactorTypes()
        Dim F As New CLS_JALDETRO
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("01 45 49 EX49 DNOM DPEND 2%SN B2%N BIETU", "01", "")
        C.Item("01").Total = 100
        Dim social As String = gPARAMS02.ConceptosPrevisionSocial, dosPorCiento As String = gPARAMS02.Conceptos2pSn, ietu As String = gPARAMS02.ConceptosIETU
        gPARAMS02.ConceptosPrevisionSocial = "101,"
        gPARAMS02.Conceptos2pSn = "101,"
        gPARAMS02.ConceptosIETU = "101"
        F.c_49_PREVISION_SOCIAL_(New CLS_TRABAJADORc, New CLS_PERIODO, C)
        F.c_DOS_POR_CIENTO_SN_(New CLS_TRABAJADORc, New CLS_PERIODO, C)
        gPARAMS02.ConceptosPrevisionSocial = social
        gPARAMS02.Conceptos2pSn = dosPorCiento
        gPARAMS02.ConceptosIETU = ietu
        Assert.Equal(0.0, C.Item("49").Total)
        Assert.Equal(0.0, C.Item("B2%N").Total)
        Assert.Equal(0.0, C.Item("BIETU").Total)

        Dim incapacidades As New DataTable
        For Each columna As String In {"CLAVE_TRABAJADOR", "duracion", "tipo", "clasificacion"}
            incapacidades.Columns.Add(columna)
        Next
        incapacidades.Rows.Add("1001", 5, "EG", "1")
        Dim campo = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS").GetField("gdtINCAPACIDADESANTI")
        Dim anteriores As Object = campo.GetValue(Nothing)
        campo.SetValue(Nothing, incapacidades)
        Dim I As CLS_COLLECTION_CONCEPTOS = Conceptos("46A 46B 46C 46D EX46", "46A 46B 46C 46D", "")
        F.p_46A_INCAPACIDAD_AL_40(New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .SueldoIntegrado = 420, .TipoFactor = ""}, New CLS_PERIODO, I, Nothing, Nothing, Nothing)
        campo.SetValue(Nothing, anteriores)
        Assert.Equal(0.0, I.Item("46A").Total)
        Assert.Equal(1260.0, I.Item("46B").Total, 6)
    End Sub

    ''' <summary>
    ''' JALDETRO's settlement (CLS_JALDETRO_fin): the aguinaldo of a leave on 30 January 2024 runs from 1 January of
    ''' the leave year (30 days of 365/365 at 10 = 300) and is wholly exempt when it equals the 30 minimum wages of 10
    ''' left; a premium captured as 25% alone pays a quarter of the vacation pay 20A (1000); and the savings box pays
    ''' balance 64, which it checks for.
    ''' </summary>
    <Fact>
    Public Sub JaldetroSettlementPaysTheLeaveYearsAguinaldoExemptAtTheCapAPercentagePremiumAndTheSavingsBox()
        gPARAMS02.SalarioMinimoDf = 10
        Dim F As New CLS_JALDETRO_fin
        Dim T As New CLS_TRABAJADORc With {.Clave = "7778", .SueldoDiario = 10, .PrestacionAguinaldo = 365}
        Dim N As New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = #1/1/2015#, .FechaBaja = #1/30/2024#}
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 PGR1 PGR2 EXEN 49Y", "30 49Y", "")
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, A, Conceptos("EX30", "", ""), N)
        Assert.Equal(300.0, A.Item("30").Total, 6)
        Assert.Equal(300.0, A.Item("30").Exento, 6)

        Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 PGR1 EXEN", "20 20A 21", "")
        V.Item("20A").Total = 1000
        V.Item("21").Capturado = True
        V.Item("21").Cap2 = 25
        F.p_21_PRIMA_VACACIONAL_FIN_(T, New CLS_PERIODO, V, Conceptos("EX21", "", ""), N)
        Assert.Equal(250.0, V.Item("21").Total)

        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
        F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, A, Nothing, S)
        Assert.Equal(1500.0, A.Item("49Y").Total)
    End Sub

    ''' <summary>
    ''' LORVADEX: one week of 18 double hours at a daily 400 exempts half of its 1800 only up to one week's cap of
    ''' 5 minimum wages of 100 (500); two captured triple hours stay 2 and pay 300; a holiday and a rest day worked in that
    ''' week exempt nothing, as the double hours took the whole cap; and a second run pays the same, not twice.
    ''' </summary>
    <Fact>
    Public Sub LorvadexOvertimeTakesOneWeeksCapKeepsCapturedTripleHoursAndExemptsTheHolidayAndRestDayOnlyWhatTheCapLeaves()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_LORVADEX
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 PGR1 EXEN BIMS", "10 11 17 18", "")
        C.Item("11").Capturado = True
        C.Item("11").Cap1 = 2
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 18, .FestivoActual = 1, .DescansoActuales = 1})
        For corrida As Integer = 1 To 2
            F.p_10_HORAS_EXTRAS_(T, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)
            Assert.Equal(1800.0, C.Item("10").Total)
            Assert.Equal(500.0, C.Item("10").Exento)
            Assert.Equal(2.0, C.Item("11").Cap1)
            Assert.Equal(300.0, C.Item("11").Total)
            Assert.Equal(800.0, C.Item("17").Total)
            Assert.Equal(0.0, C.Item("17").Exento)
            Assert.Equal(800.0, C.Item("18").Total)
            Assert.Equal(0.0, C.Item("18").Exento)
        Next
    End Sub

    ''' <summary>
    ''' LORVADEX: without the year's accumulations a captured premium of 900 is exempt whole and one of 2000 up to
    ''' the cap of 15 minimum wages of 100; a holiday captured as 3 days (2400 at a daily 400) takes the 10-wage cap, not
    ''' the 5 of a single day; and under a month-first culture an anniversary on 5 March falls in the period of 1 to 15
    ''' March, so its premium (12 days at 25% of 100) is paid.
    ''' </summary>
    <Fact>
    Public Sub LorvadexPremiumsExemptNoMoreThanTheCapAHolidayInDaysTakesItsDaysCapAndTheAnniversaryIsReadDayFirst()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_LORVADEX
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .TipoTrabajador = "A", .FechaIngreso = #3/5/2018#}
        For Each Caso As Double() In {New Double() {900, 900}, New Double() {2000, 1500}}
            Dim K As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
            K.Item("21").Capturado = True
            K.Item("21").Cap2 = Caso(0)
            F.p_21_PRIMA_VACACIONAL_CAPTURADA_(T, New CLS_PERIODO, K, Nothing)
            Assert.Equal(Caso(1), K.Item("21").Exento)
            Assert.Equal(Caso(0) - Caso(1), K.Item("21").Gravado)
        Next

        Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("17B EX17 PGR1", "17B", "")
        D.Item("17B").Capturado = True
        D.Item("17B").Cap2 = 3
        F.p_17B_FESTIVOTRABAJADOCAPTURADO_(T, New CLS_PERIODO, D)
        Assert.Equal(2400.0, D.Item("17B").Total)
        Assert.Equal(1000.0, D.Item("17B").Exento)

        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Previa As Object = Tablas.GetField("dbTIPOSINTEGRACION").GetValue(Nothing)
        Dim Frecuencia As String = gPARAMS02.Frecuencia_PrimaVac
        Dim Cultura As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Dim Tipos As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_vacaciones", "porcentaje_prima"}
            Tipos.Columns.Add(columna)
        Next
        Tipos.Rows.Add("A", "6", 12, 25)
        Try
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Tipos)
            gPARAMS02.Frecuencia_PrimaVac = "PA"
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
            Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
            Dim P As New CLS_PERIODO With {.FechaInicial = #3/1/2024#, .FechaFinal = #3/15/2024#, .Ejercicio = 2024, .IsBisiesto = True}
            F.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(New CLS_TRABAJADORc With {.SueldoDiario = 100, .TipoTrabajador = "A", .FechaIngreso = #3/5/2018#}, P, A, Nothing)
            Assert.Equal(300.0, A.Item("21").Total, 6)
            Assert.Equal(300.0, A.Item("21").Exento, 6)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = Cultura
            gPARAMS02.Frecuencia_PrimaVac = Frecuencia
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Previa)
        End Try
    End Sub

    ''' <summary>
    ''' LORVADEX: the 2% payroll tax list takes its keys whole, typed with spaces (2 is not 02); and a worker hired
    ''' on 1 December is in his first year in January, so the aguinaldo provision takes his factor's first row (15 days
    ''' of 365 over 15 days).
    ''' </summary>
    <Fact>
    Public Sub LorvadexMatchesWholeKeysInThe2PercentListAndProvisionsTakeTheYearOfService()
        Dim F As New CLS_LORVADEX
        Dim Antes As Object() = {gPARAMS02.Conceptos2pSn, gPARAMS02._2PorcientoSobreNomina}
        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Previa As Object = Tablas.GetField("dbTIPOSINTEGRACION").GetValue(Nothing)
        Dim Tipos As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo"}
            Tipos.Columns.Add(columna)
        Next
        Tipos.Rows.Add("A", "1", 15)
        Tipos.Rows.Add("A", "2", 30)
        Try
            gPARAMS02.Conceptos2pSn = "01, 02,"
            gPARAMS02._2PorcientoSobreNomina = 0.02
            Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("2%SN 02 2", "02 2", "")
            D.Item("02").Total = 1000
            D.Item("2").Total = 500
            F.c_DOS_POR_CIENTO_SN_(New CLS_TRABAJADORc, New CLS_PERIODO, D)
            Assert.Equal(20.0, D.Item("2%SN").Total, 6)

            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Tipos)
            Dim A As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #12/1/2023#}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG DVAC DPEND AGUI", "", "")
            C.Item("DVIG").Total = 15
            F.c_AGUI_PROVISION_AGUINALDO_(A, New CLS_PERIODO With {.FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#}, C)
            Assert.Equal(225.0, C.Item("AGUI").Total, 2)
        Finally
            gPARAMS02.Conceptos2pSn = Antes(0)
            gPARAMS02._2PorcientoSobreNomina = Antes(1)
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Previa)
        End Try
    End Sub

    ''' <summary>
    ''' LORVADEX: a credit in times the minimum wage (type 3) with no subsidy factor charges the UMA by the credit
    ''' (100 x 3 x 2 / 60 x 15 days), not nothing.
    ''' </summary>
    <Fact>
    Public Sub LorvadexChargesATypeThreeCreditWithoutASubsidyFactor()
        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Antes As Object() = {Tablas.GetField("gdtFALTAS").GetValue(Nothing), Tablas.GetField("gdtINCAPACIDADES").GetValue(Nothing)}
        Dim Faltas As New DataTable
        For Each columna As String In {"cve146", "fha194", "tipo"}
            Faltas.Columns.Add(columna)
        Next
        Dim Incapacidades As New DataTable
        Incapacidades.Columns.Add("CLAVE_TRABAJADOR")
        Incapacidades.Columns.Add("fecha")
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.FactorSubcidio = 0
        Try
            Tablas.GetField("gdtFALTAS").SetValue(Nothing, Faltas)
            Tablas.GetField("gdtINCAPACIDADES").SetValue(Nothing, Incapacidades)
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("56 DVIG DPEND DVAC DPXP", "", "56")
            C.Item("56").AplicaUma = "SI"
            C.Item("DVIG").Total = 15
            Call New CLS_LORVADEX().d_56_CREDITO_INFONAVIT_(New CLS_TRABAJADORc With {.Clave = "1001", .TipoCredito = 3, .ValorCredito = 3},
                                                            New CLS_PERIODO With {.Dias = 15, .Dias_Bim = 60}, C, Nothing)
            Assert.Equal(150.0, C.Item("56").Total, 6)
        Finally
            Tablas.GetField("gdtFALTAS").SetValue(Nothing, Antes(0))
            Tablas.GetField("gdtINCAPACIDADES").SetValue(Nothing, Antes(1))
        End Try
    End Sub

    ''' <summary>
    ''' LORVADEX's settlement (CLS_LORVADEX_fin): the aguinaldo of a leave on 31 January 2024 runs from 1 January of
    ''' the leave year (31 days of 15/365 at 365 = 465) and, at its cap of 30 wages of 15.5, is wholly exempt; and the
    ''' days worked that nobody captured are the worker's own (10), not 0.
    ''' </summary>
    <Fact>
    Public Sub LorvadexSettlementPaysTheLeaveYearsAguinaldoExemptAtTheCapAndTheWorkersDays()
        gPARAMS02.UMA_Diario = 15.5
        gPARAMS02.SalarioMinimoDf = 15.5
        Dim F As New CLS_LORVADEX_fin
        Dim T As New CLS_TRABAJADORc With {.Clave = "7778", .SueldoDiario = 365, .PrestacionAguinaldo = 15, .DiasTrabajados = 10}
        Dim N As New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = #1/1/2015#, .FechaBaja = #1/31/2024#}
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30", "30", "")
        F.p_30_AGUINALDO_(T, New CLS_PERIODO, A, Conceptos("EX30", "", ""), N)
        Assert.Equal(465.0, A.Item("30").Total, 6)
        Assert.Equal(465.0, A.Item("30").Exento, 6)
        Assert.Equal(0.0, A.Item("30").Gravado, 6)

        Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG DVAC", "", "")
        F.c_DVIG_DIAS_TRABAJADOR_(T, New CLS_PERIODO, D)
        Assert.Equal(10.0, D.Item("DVIG").Total)
    End Sub

    ''' <summary>
    ''' LORVINOR: captured paid leave (02I) is paid, not charged, as the days p_01 leaves out; a captured vacation
    ''' premium is exempt up to 15 minimum wages and taxed above; the anniversary premium is paid in a past year's
    ''' period that holds the anniversary; and a punctuality premium cancelled with the attendance premium keeps no
    ''' taxable part.
    ''' </summary>
    <Fact>
    Public Sub LorvinorPaysCapturedLeaveCapsACapturedPremiumPaysAPastYearsAnniversaryAndTaxesNoCancelledPunctuality()
        Dim tipo As String = gPARAMS02.TipoPrimaVacacional
        Try
            ConTablas(
                Sub()
                    Dim F As New CLS_LORVINOR
                    Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .ClaveSucursal = "1", .f_vaca = 12, .f_pvaca = 25,
                                                       .FechaIngreso = #3/10/2015#}
                    Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC 21 EX21 PGR1 EXEN 20 20A 40 41 DIASR", "02I 21 20 20A 40 41", "")
                    C.Item("02I").Capturado = True
                    C.Item("02I").Cap1 = 2
                    F.p_02I_PermisoCSueldo(T, New CLS_PERIODO, C, Nothing, Nothing, Nothing)
                    Assert.Equal(800.0, C.Item("02I").Total)

                    C.Item("21").Capturado = True
                    C.Item("21").Cap1 = 20
                    F.p_21_PRIMA_VACACIONAL_(T, New CLS_PERIODO, C, Nothing)
                    Assert.Equal(2000.0, C.Item("21").Total)
                    Assert.Equal(1500.0, C.Item("21").Exento)
                    Assert.Equal(500.0, C.Item("21").Gravado)

                    gPARAMS02.TipoPrimaVacacional = "A"
                    C.Item("21").Capturado = False
                    F.p_21_PRIMA_VACACIONAL_(T, New CLS_PERIODO With {.FechaInicial = #3/4/2024#, .FechaFinal = #3/17/2024#}, C, Nothing)
                    ' 12 days at 400 and 25%.
                    Assert.Equal(1200.0, C.Item("21").Total)

                    C.Item("40").Total = 300
                    C.Item("40").Gravado = 300
                    C.Item("41").Capturado = True
                    C.Item("41").Cap1 = 200
                    C.Item("DIASR").Total = 4
                    F.p_41_PremioAsistencia(T, New CLS_PERIODO, C, Nothing, Nothing, Nothing)
                    Assert.Equal(0.0, C.Item("41").Total)
                    Assert.Equal(0.0, C.Item("40").Gravado)
                End Sub)
        Finally
            gPARAMS02.TipoPrimaVacacional = tipo
        End Try
    End Sub

    ''' <summary>
    ''' LORVINOR: a weekly payroll in the month's second week projects the month's base from the month's pay
    ''' over the month's days, so a week paid at the same rate as the week before is taxed as that week alone; and the
    ''' 2% payroll tax and the IETU base take a listed key only as a whole entry, spaces after the commas allowed.
    ''' </summary>
    <Fact>
    Public Sub LorvinorProjectsTheMonthOverItsDaysSoFarAndMatchesWholeKeysInThePayrollTaxLists()
        Dim dias As Double = gPARAMS02.DiasProyecta
        gPARAMS02.DiasProyecta = 30.4
        gPARAMS02.Conceptos2pSn = "01, 15,"
        gPARAMS02.ConceptosIETU = "01, 15"
        gPARAMS02._2PorcientoSobreNomina = 0.02
        Try
            Dim Impuesto As New List(Of Double)
            For Each acumulado As Double In {0, 2800}
                Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG SEPD DPEND DVAC DIASC DAUS PGR1 IMP1 SUBS CRED 51 51A 800", "", "")
                Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG DPEND DVAC PGR1 IMP1 CRED", "", "")
                C.Item("DVIG").Total = 7
                C.Item("PGR1").Total = 2800
                A.Item("DVIG").AcumuladoMensual = If(acumulado = 0, 0, 7)
                A.Item("PGR1").AcumuladoMensual = acumulado
                Call New CLS_LORVINOR().d_51_ISPT_(New CLS_TRABAJADORc With {.Clave = "1001"}, New CLS_PERIODO, C, A)
                Impuesto.Add(C.Item("IMP1").Total)
            Next
            Assert.NotEqual(0.0, Impuesto(0))
            Assert.Equal(Impuesto(0), Impuesto(1), 6)

            Dim L As CLS_COLLECTION_CONCEPTOS = Conceptos("1 15 2%SN B2%N BIETU", "1 15", "")
            L.Item("1").Total = 1000
            L.Item("15").Total = 500
            Call New CLS_LORVINOR().c_DOS_POR_CIENTO_SN_(New CLS_TRABAJADORc, New CLS_PERIODO, L)
            Assert.Equal(500.0, L.Item("B2%N").Total)
            Assert.Equal(10.0, L.Item("2%SN").Total, 2)
            Assert.Equal(500.0, L.Item("BIETU").Total)
        Finally
            gPARAMS02.DiasProyecta = dias
            ' No stored parameter resets these, so the runs in mode A must not see them.
            gPARAMS02.Conceptos2pSn = ""
            gPARAMS02.ConceptosIETU = ""
            gPARAMS02._2PorcientoSobreNomina = 0
        End Try
    End Sub

    ''' <summary>
    ''' LORVAVEX: overtime skips a week whose first row is truncated and pays a week given in two rows of 4 hours once,
    ''' as 8 double hours at 400 / 8 x 2 (800, half of it exempt under the 5 minimum wages of 100).
    ''' </summary>
    <Fact>
    Public Sub LorvavexOvertimePaysAWeekInTwoRowsOnceAndSkipsATruncatedWeek()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 10C PGR1 EXEN", "10 11 17 18 10C", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 4})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 4})
        Call New CLS_LORVAVEX().p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400}, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)
        Assert.Equal(8.0, C.Item("10").Cap1)
        Assert.Equal(800.0, C.Item("10").Total, 6)
        Assert.Equal(400.0, C.Item("10").Exento, 6)
        Assert.Equal(400.0, C.Item("EX10").Total, 6)
    End Sub

    ''' <summary>
    ''' LORVAVEX: without the year's accumulations, a vacation premium of nothing books no exemption, proportional or
    ''' captured-mode, and an anniversary premium under its cap of 15 minimum wages of 100 (12 days at 400 and 25%, 1200) is
    ''' exempt as paid; a company fund share captured after the worker's adds to EX44; and a worker hired on 1 December is in
    ''' his first year in January, so the aguinaldo, vacation and premium provisions take his factor's first row.
    ''' </summary>
    <Fact>
    Public Sub LorvavexPremiumsExemptNoMoreThanTheyPayTheFundAddsItsSharesAndProvisionsTakeTheYearOfService()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_LORVAVEX
        Dim P As New CLS_PERIODO With {.FechaInicial = #3/1/2024#, .FechaFinal = #3/15/2024#, .Ejercicio = 2024, .IsBisiesto = True}
        Dim Z As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 PGR1 EXEN", "20 20A 21", "")
        F.p_21_PRIMA_VACACIONAL_PROPORCIONAL_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .f_pvaca = 25}, P, Z, Nothing)
        Assert.Equal(0.0, Z.Item("EX21").Total)
        Assert.Equal(0.0, Z.Item("21").Gravado)
        Dim K As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
        F.p_21_PRIMA_VACACIONAL_CAPTURADA_(New CLS_TRABAJADORc With {.SueldoDiario = 400}, P, K, Nothing)
        Assert.Equal(0.0, K.Item("EX21").Total)

        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Previa As Object = Tablas.GetField("dbTIPOSINTEGRACION").GetValue(Nothing)
        Dim Frecuencia As String = gPARAMS02.Frecuencia_PrimaVac
        Dim Tipos As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            Tipos.Columns.Add(columna)
        Next
        Tipos.Rows.Add("A", "1", 15, 12, 25)
        Tipos.Rows.Add("A", "2", 30, 14, 50)
        Tipos.Rows.Add("A", "9", 15, 12, 25)
        Try
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Tipos)
            gPARAMS02.Frecuencia_PrimaVac = "PA"
            Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
            F.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .TipoTrabajador = "A", .ClaveCompania = "01", .FechaIngreso = #3/3/2015#}, P, V, Nothing)
            Assert.Equal(1200.0, V.Item("21").Total, 6)
            Assert.Equal(1200.0, V.Item("21").Exento, 6)
            Assert.Equal(0.0, V.Item("21").Gravado, 6)

            Dim A As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #12/1/2023#}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM SEPD DPEND AGUI PVAC PROPV", "", "")
            C.Item("DNOM").Total = 15
            Dim S As New CLS_PERIODO With {.Categoria = "SEMANAL", .FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#}
            F.c_AGUI_PROVISION_AGUINALDO_(A, S, C)
            F.c_PVAC_PROVISION_VACACIONES_(A, S, C)
            F.c_PROPV_PROVISION_PRIMA_VACACIONES_(A, S, C)
            Assert.Equal(225.0, C.Item("AGUI").Total, 2)
            Assert.Equal(180.0, C.Item("PVAC").Total, 2)
            Assert.Equal(45.0, C.Item("PROPV").Total, 2)
        Finally
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Previa)
            gPARAMS02.Frecuencia_PrimaVac = Frecuencia
        End Try

        Dim G As CLS_COLLECTION_CONCEPTOS = Conceptos("42 44 44A EX44", "42 44 44A", "")
        G.Item("42").Total = 100
        G.Item("44A").Capturado = True
        G.Item("44A").Cap1 = 50
        F.p_44_DevolucionFondoAhorroTrabajador(New CLS_TRABAJADORc, P, G, Nothing, New CLS_SALDOS_COLLECTION, Nothing)
        F.p_44A_DevolucionFondoAhorroEmpresa(New CLS_TRABAJADORc, P, G, Nothing, New CLS_SALDOS_COLLECTION, Nothing)
        Assert.Equal(150.0, G.Item("EX44").Total)
    End Sub

    ''' <summary>
    ''' LORVAVEX: the social-welfare, 2% and IETU lists, typed with spaces, take their keys whole (5 is not 45, 2 is
    ''' not 02), and EX49 stops at the minimum wage of the paid day.
    ''' </summary>
    <Fact>
    Public Sub LorvavexMatchesWholeKeysAndCapsTheSocialWelfare()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_LORVAVEX
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400}
        Dim Antes As Object() = {gPARAMS02.ConceptosPrevisionSocial, gPARAMS02.Conceptos2pSn, gPARAMS02.ConceptosIETU, gPARAMS02._2PorcientoSobreNomina}
        Try
            gPARAMS02.ConceptosPrevisionSocial = "01, 45,"
            Dim W As CLS_COLLECTION_CONCEPTOS = Conceptos("45 5 49 EX49 DNOM DPEND", "45 5", "")
            W.Item("DNOM").Total = 1
            W.Item("45").Total = 300
            W.Item("5").Total = 200
            F.c_49_PREVISION_SOCIAL_(T, New CLS_PERIODO, W)
            Assert.Equal(300.0, W.Item("49").Total)
            Assert.Equal(100.0, W.Item("EX49").Total)

            gPARAMS02.Conceptos2pSn = "01, 02,"
            gPARAMS02.ConceptosIETU = "01, 02"
            gPARAMS02._2PorcientoSobreNomina = 0.02
            Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("2%SN B2%N BIETU 02 2", "02 2", "")
            D.Item("02").Total = 1000
            D.Item("2").Total = 500
            F.c_DOS_POR_CIENTO_SN_(T, New CLS_PERIODO, D)
            Assert.Equal(1000.0, D.Item("B2%N").Total)
            Assert.Equal(20.0, D.Item("2%SN").Total, 6)
            Assert.Equal(1000.0, D.Item("BIETU").Total)
        Finally
            gPARAMS02.ConceptosPrevisionSocial = Antes(0)
            gPARAMS02.Conceptos2pSn = Antes(1)
            gPARAMS02.ConceptosIETU = Antes(2)
            gPARAMS02._2PorcientoSobreNomina = Antes(3)
        End Try
    End Sub

    ''' <summary>
    ''' LORVAVEX's settlement (CLS_LORVAVEX_fin): the aguinaldo of a leave on 31 January 2024 runs from 1 January of the
    ''' leave year, whatever the clock's year, with the leave day counted once (31 days of 15/365 at 365 = 465), and at its cap
    ''' of 30 wages of 15.5 is wholly exempt; the savings box pays balance 64, which it checks for; and under a culture that
    ''' reads the month first, the proportional vacations of a worker hired on 3 May count from the last 3 May.
    ''' </summary>
    <Fact>
    Public Sub LorvavexSettlementPaysTheLeaveYearsAguinaldoExemptAtTheCapTheSavingsBoxAndCountsVacationsFromTheAnniversary()
        gPARAMS02.UMA_Diario = 15.5
        gPARAMS02.SalarioMinimoDf = 15.5
        Dim F As New CLS_LORVAVEX_fin
        Dim T As New CLS_TRABAJADORc With {.Clave = "7778", .SueldoDiario = 365, .PrestacionAguinaldo = 15}
        Dim N As New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = #1/1/2015#, .FechaBaja = #1/31/2024#}
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 49Y", "30 49Y", "")
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, A, Conceptos("EX30", "", ""), N)
        Assert.Equal(465.0, A.Item("30").Total, 6)
        Assert.Equal(465.0, A.Item("30").Exento, 6)
        Assert.Equal(0.0, A.Item("30").Gravado, 6)

        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
        F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, A, Nothing, S)
        Assert.Equal(1500.0, A.Item("49Y").Total)

        Dim Cultura As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Try
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
            Dim Aniversario As New Date(Date.Today.Year, 5, 3)
            If Aniversario > Date.Today Then Aniversario = Aniversario.AddYears(-1)
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("20A 21 DVAC PGR1", "20A 21", "")
            F.p_20A_VacacionesProporcion(New CLS_TRABAJADORc With {.Clave = "7778", .SueldoDiario = 400, .PrestacionVacaciones = 365}, New CLS_PERIODO, C,
                                         New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = #5/3/2015#, .FechaBaja = Date.Today})
            Assert.Equal(CDbl((Date.Today - Aniversario).Days + 1), C.Item("20A").Cap1, 6)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = Cultura
        End Try
    End Sub

    ''' <summary>
    ''' IXLEDOR: overtime skips a week whose first row is truncated and pays a week given in two rows once (8 double
    ''' hours at 400 / 8 x 2, half of it exempt under the 5 x 100 cap); and paid leave captured as 2 days at 400 is paid
    ''' 800, positive, as the counted days are.
    ''' </summary>
    <Fact>
    Public Sub IxledorOvertimePaysAWeekInTwoRowsOnceSkipsATruncatedWeekAndPaysCapturedLeave()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_IXLEDOR
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 10C PGR1 EXEN", "10 11 17 18 10C", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 4})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 4})
        F.p_10_HORAS_EXTRAS_(T, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)
        Assert.Equal(8.0, C.Item("10").Cap1)
        Assert.Equal(800.0, C.Item("10").Total, 6)
        Assert.Equal(400.0, C.Item("EX10").Total, 6)

        Dim L As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC", "02I", "")
        L.Item("02I").Capturado = True
        L.Item("02I").Cap1 = 2
        F.p_02I_PermisoCSueldo(T, New CLS_PERIODO, L, Nothing, Nothing, Nothing)
        Assert.Equal(800.0, L.Item("02I").Total)
    End Sub

    ''' <summary>
    ''' IXLEDOR: without the year's accumulations, an anniversary premium under its cap of 15 minimum wages of 100
    ''' (12 x 400 x 25% = 1200) is exempt as it is and a zero premium exempts nothing; and a worker hired on 1 December is
    ''' in his first year in January, so the weekly aguinaldo and its provision take his factor's first row (15 days of
    ''' 365 over 15 days at 365).
    ''' </summary>
    <Fact>
    Public Sub IxledorPremiumsExemptNoMoreThanTheyPayAndTheAguinaldoTakesTheYearOfService()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim Frecuencia As String = gPARAMS02.Frecuencia_PrimaVac
        gPARAMS02.Frecuencia_PrimaVac = "PA"
        Dim F As New CLS_IXLEDOR
        Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
        Dim T As New CLS_TRABAJADORc With {.ClaveCompania = "001", .CategoriaFactor = "S", .FechaIngreso = #3/3/2020#, .SueldoDiario = 400, .f_vaca = 12, .f_pvaca = 25}
        Try
            F.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(T, New CLS_PERIODO With {.FechaInicial = #3/1/2024#, .FechaFinal = #3/15/2024#, .Ejercicio = 2024, .IsBisiesto = True}, V, Nothing)
        Finally
            gPARAMS02.Frecuencia_PrimaVac = Frecuencia
        End Try
        Assert.Equal(1200.0, V.Item("21").Total)
        Assert.Equal(1200.0, V.Item("21").Exento)
        Assert.Equal(0.0, V.Item("21").Gravado)
        Dim K As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
        F.p_21_PRIMA_VACACIONAL_CAPTURADA_(T, New CLS_PERIODO, K, Nothing)
        Assert.Equal(0.0, K.Item("21").Exento)
        Assert.Equal(0.0, K.Item("21").Gravado)

        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Previa As Object = Tablas.GetField("dbTIPOSINTEGRACION").GetValue(Nothing)
        Dim Tipos As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            Tipos.Columns.Add(columna)
        Next
        Tipos.Rows.Add("A", "1", 15, 12, 25)
        Tipos.Rows.Add("A", "2", 30, 14, 50)
        Try
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Tipos)
            Dim A As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #12/1/2023#}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 DNOM DPEND AGUI", "30", "")
            C.Item("DNOM").Total = 15
            Dim S As New CLS_PERIODO With {.Categoria = "SEMANAL", .FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#}
            F.p_30_AGUINALDONOM_(A, S, C, Nothing)
            F.c_AGUI_PROVISION_AGUINALDO_(A, S, C)
            Assert.Equal(225.0, C.Item("30").Total, 2)
            Assert.Equal(225.0, C.Item("AGUI").Total, 2)
        Finally
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Previa)
        End Try
    End Sub

    ''' <summary>
    ''' IXLEDOR: the 2% and IETU lists take their keys whole, typed with spaces (2 is not 02); and at month end, once
    ''' the month's 69 of life insurance 58A is deducted, nothing more is.
    ''' </summary>
    <Fact>
    Public Sub IxledorMatchesWholeKeysAndChargesNoLifeInsurancePastTheMonth()
        Dim F As New CLS_IXLEDOR
        Dim Antes As Object() = {gPARAMS02.Conceptos2pSn, gPARAMS02.ConceptosIETU, gPARAMS02._2PorcientoSobreNomina}
        Try
            gPARAMS02.Conceptos2pSn = "01, 02,"
            gPARAMS02.ConceptosIETU = "01, 02"
            gPARAMS02._2PorcientoSobreNomina = 0.02
            Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("2%SN B2%N BIETU 02 2", "02 2", "")
            D.Item("02").Total = 1000
            D.Item("2").Total = 500
            F.c_DOS_POR_CIENTO_SN_(New CLS_TRABAJADORc, New CLS_PERIODO, D)
            Assert.Equal(1000.0, D.Item("B2%N").Total)
            Assert.Equal(20.0, D.Item("2%SN").Total, 6)
            Assert.Equal(1000.0, D.Item("BIETU").Total)
        Finally
            gPARAMS02.Conceptos2pSn = Antes(0)
            gPARAMS02.ConceptosIETU = Antes(1)
            gPARAMS02._2PorcientoSobreNomina = Antes(2)
        End Try

        Dim S As CLS_COLLECTION_CONCEPTOS = Conceptos("58A", "", "58A")
        Dim M As CLS_COLLECTION_CONCEPTOS = Conceptos("58A", "", "")
        M.Item("58A").AcumuladoMensual = 69
        F.d_58A_SEGURO_VIDA_CROC_(New CLS_TRABAJADORc With {.ClaveCompania = "009", .CategoriaFactor = "S"}, New CLS_PERIODO With {.MesFin = True}, S, M)
        Assert.Equal(0.0, S.Item("58A").Total)
    End Sub

    ''' <summary>
    ''' IXLEDOR's settlement (CLS_IXLEDOR_fin): the aguinaldo of a leave on 31 January 2024 runs from 1 January of the
    ''' leave year (31 days of 15/365 at 365 = 465) and, at its cap of 30 wages of 15.5, is wholly exempt; the savings box
    ''' pays balance 64, which it checks for.
    ''' </summary>
    <Fact>
    Public Sub IxledorSettlementPaysTheLeaveYearsAguinaldoExemptAtTheCapAndPaysTheSavingsBox()
        gPARAMS02.UMA_Diario = 15.5
        gPARAMS02.SalarioMinimoDf = 15.5
        Dim F As New CLS_IXLEDOR_fin
        Dim T As New CLS_TRABAJADORc With {.Clave = "7778", .SueldoDiario = 365, .PrestacionAguinaldo = 15}
        Dim N As New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = #1/1/2015#, .FechaBaja = #1/31/2024#}
        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("30 EX30 49Y", "30 49Y", "")
        F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, A, Conceptos("EX30", "", ""), N)
        Assert.Equal(465.0, A.Item("30").Total, 6)
        Assert.Equal(465.0, A.Item("30").Exento, 6)
        Assert.Equal(0.0, A.Item("30").Gravado, 6)

        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
        F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, A, Nothing, S)
        Assert.Equal(1500.0, A.Item("49Y").Total)
    End Sub

    ''' <summary>
    ''' LORROREN: overtime skips a week whose first row is truncated and pays a week given in two rows once (8
    ''' double hours at 400 / 8 x 2, half of it exempt under the 5 x 100 cap); a rest day after doubles that used 200 of
    ''' the cap is exempt by its own half (200), not by the 300 left; and fixed hours 10C share the cap with the exempt
    ''' overtime already paid (300 + 200 = 500), the rest taxed.
    ''' </summary>
    <Fact>
    Public Sub LorrorenOvertimePaysAWeekInTwoRowsOnceSkipsATruncatedWeekAndSharesTheExemptCap()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_LORROREN
        Dim S As New CLS_PERIODO With {.Categoria = "SEMANAL"}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 10C PGR1 EXEN", "10 11 17 18 10C", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 4})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 4})
        F.p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400}, S, C, H)
        Assert.Equal(8.0, C.Item("10").Cap1)
        Assert.Equal(800.0, C.Item("10").Total, 6)
        Assert.Equal(400.0, C.Item("EX10").Total, 6)

        Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 10C PGR1 EXEN", "10 11 17 18 10C", "")
        Dim R As New CLS_TIEMPoEXTRA_COLLECTION
        R.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 8, .DescansoActuales = 1})
        F.p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 200}, S, D, R)
        Assert.Equal(200.0, D.Item("10").Exento, 6)
        Assert.Equal(400.0, D.Item("18").Total, 6)
        Assert.Equal(200.0, D.Item("18").Exento, 6)
        Assert.Equal(200.0, D.Item("EX18").Total, 6)

        Dim X As CLS_COLLECTION_CONCEPTOS = Conceptos("10 17 18 10C EX10 EXEN", "10 17 18 10C", "")
        X.Item("10").Exento = 300
        X.Item("10C").Capturado = True
        X.Item("10C").Cap1 = 7
        F.p_10C_HORAS_EXTRAS_FIJAS_(New CLS_TRABAJADORc With {.SueldoDiario = 350}, S, X, Nothing)
        Assert.Equal(700.0, X.Item("10C").Total, 6)
        Assert.Equal(200.0, X.Item("10C").Exento, 6)
        Assert.Equal(500.0, X.Item("10C").Gravado, 6)
    End Sub

    ''' <summary>
    ''' LORROREN: paid leave 02I is paid positive, 3 captured days at 350 as the 2 days counted in DIASC; with
    ''' PagoVigencia SI a week's absence days are the day counts (1), not a flat 7; and a worker hired on 1 December is
    ''' in his first year in January, so the aguinaldo and vacation provisions, the proportional vacations and the weekly
    ''' aguinaldo take his factor's first row over 15 days at 365, the aguinaldo exempt only by the 100 that the year's
    ''' EX30 left of the 30 x 100 cap.
    ''' </summary>
    <Fact>
    Public Sub LorrorenPaysLeavePositiveCountsAbsencesAndTakesTheYearOfService()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_LORROREN
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 350}
        Dim L As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC", "02I", "")
        L.Item("02I").Capturado = True
        L.Item("02I").Cap1 = 3
        F.p_02I_PermisoCSueldo(T, New CLS_PERIODO, L, Nothing, Nothing, Nothing)
        Assert.Equal(1050.0, L.Item("02I").Total)
        Dim U As CLS_COLLECTION_CONCEPTOS = Conceptos("02I DIASC", "02I", "")
        U.Item("DIASC").Total = 2
        F.p_02I_PermisoCSueldo(T, New CLS_PERIODO, U, Nothing, Nothing, Nothing)
        Assert.Equal(700.0, U.Item("02I").Total)

        Dim Vigencia As String = gPARAMS02.PagoVigencia
        Try
            gPARAMS02.PagoVigencia = "SI"
            Dim W As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM DVIG SEPD DAUS DIASF DINCAP DIASM DIAST DIASO DIASP DIASR DIASS", "", "")
            W.Item("DVIG").Total = 6
            W.Item("DNOM").Total = 6
            W.Item("DIASF").Total = 1
            F.c_SEPD_SeptimoDia(T, New CLS_PERIODO With {.Dias = 7}, W)
            Assert.Equal(1.0, W.Item("DAUS").Total)
        Finally
            gPARAMS02.PagoVigencia = Vigencia
        End Try

        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Previa As Object = Tablas.GetField("dbTIPOSINTEGRACION").GetValue(Nothing)
        Dim Tipos As New DataTable
        For Each columna As String In {"CLAVE_FACTOR", "antiguedad", "dias_aguinaldo", "dias_vacaciones", "porcentaje_prima"}
            Tipos.Columns.Add(columna)
        Next
        Tipos.Rows.Add("A", "1", 15, 12, 25)
        Tipos.Rows.Add("A", "2", 30, 14, 50)
        Try
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Tipos)
            Dim A As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 365, .TipoTrabajador = "A", .FechaIngreso = #12/1/2023#}
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM DPEND AGUI PVAC PROPV 20A 21 30 EX30", "20A 21 30", "")
            C.Item("DNOM").Total = 15
            Dim S As New CLS_PERIODO With {.Categoria = "SEMANAL", .FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#}
            F.c_AGUI_PROVISION_AGUINALDO_(A, S, C)
            F.c_PVAC_PROVISION_VACACIONES_(A, S, C)
            F.c_PROPV_PROVISION_PRIMA_VACACIONES_(A, S, C)
            F.p_20A_VacacionesProporcionNom(A, S, C)
            Dim Anuales As CLS_COLLECTION_CONCEPTOS = Conceptos("EX30", "", "")
            Anuales.Item("EX30").AcumuladoAnual = 2900
            F.p_30_AGUINALDONOM_(A, S, C, Anuales)
            Assert.Equal(225.0, C.Item("AGUI").Total, 2)
            Assert.Equal(180.0, C.Item("PVAC").Total, 2)
            Assert.Equal(45.0, C.Item("PROPV").Total, 2)
            Assert.Equal(180.0, C.Item("20A").Total, 2)
            Assert.Equal(225.0, C.Item("30").Total, 2)
            Assert.Equal(100.0, C.Item("30").Exento, 2)
            Assert.Equal(125.0, C.Item("30").Gravado, 2)
        Finally
            Tablas.GetField("dbTIPOSINTEGRACION").SetValue(Nothing, Previa)
        End Try
    End Sub

    ''' <summary>
    ''' LORROREN: the 2% and IETU lists take their keys whole, typed with spaces (5 is not 15, 2 is not 02); the
    ''' punctuality and attendance premiums and the canteen go to the whole types CEN, CJH and CAM, not to a type C that
    ''' only starts one; and the CROC life insurance goes to the one-letter types S, A and K, not to a worker with none.
    ''' </summary>
    <Fact>
    Public Sub LorrorenMatchesWholeKeysAndWholeWorkerTypes()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_LORROREN
        Dim Antes As Object() = {gPARAMS02.Conceptos2pSn, gPARAMS02.ConceptosIETU, gPARAMS02._2PorcientoSobreNomina,
                                 gPARAMS02.PremioPuntualidadCp, gPARAMS02.PremioAsistenciaCp}
        Try
            gPARAMS02.Conceptos2pSn = "15, 02,"
            gPARAMS02.ConceptosIETU = "15, 02"
            gPARAMS02._2PorcientoSobreNomina = 0.02
            Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("2%SN B2%N BIETU 15 5 2", "15 5 2", "")
            D.Item("15").Total = 1000
            D.Item("5").Total = 500
            D.Item("2").Total = 300
            F.c_DOS_POR_CIENTO_SN_(New CLS_TRABAJADORc, New CLS_PERIODO, D)
            Assert.Equal(1000.0, D.Item("B2%N").Total)
            Assert.Equal(20.0, D.Item("2%SN").Total, 6)
            Assert.Equal(1000.0, D.Item("BIETU").Total)

            gPARAMS02.PremioPuntualidadCp = 0.1
            gPARAMS02.PremioAsistenciaCp = 0.1
            For Each Tipo As String In {"C", "CJH"}
                Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .TipoTrabajador = Tipo}
                Dim P As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM DVIG DAUS DPEND 40 41", "40 41", "")
                P.Item("DNOM").Total = 15
                P.Item("DVIG").Total = 15
                F.p_40_PremioPuntualidad(T, New CLS_PERIODO, P, Nothing, Nothing, Nothing)
                F.p_41_PremioAsistencia(T, New CLS_PERIODO, P, Nothing, Nothing, Nothing)
                Assert.Equal(If(Tipo = "C", 0.0, 150.0), P.Item("40").Total, 6)
                Assert.Equal(If(Tipo = "C", 0.0, 150.0), P.Item("41").Total, 6)
                Dim M As CLS_COLLECTION_CONCEPTOS = Conceptos("40 41 59", "40 41", "59")
                M.Item("40").Total = 150
                M.Item("41").Total = 150
                F.d_59_COMEDOREMPLEADOS_(T, New CLS_PERIODO, M)
                Assert.Equal(If(Tipo = "C", 0.0, 300.0), M.Item("59").Total, 6)
            Next

            For Each Tipo As String In {"", "A"}
                Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("58A", "", "58A")
                F.d_58A_SEGURO_VIDA_CROC_(New CLS_TRABAJADORc With {.TipoTrabajador = Tipo}, New CLS_PERIODO, V, Nothing)
                Assert.Equal(If(Tipo = "", 0.0, 34.5), V.Item("58A").Total)
            Next
        Finally
            gPARAMS02.Conceptos2pSn = Antes(0)
            gPARAMS02.ConceptosIETU = Antes(1)
            gPARAMS02._2PorcientoSobreNomina = Antes(2)
            gPARAMS02.PremioPuntualidadCp = Antes(3)
            gPARAMS02.PremioAsistenciaCp = Antes(4)
        End Try
    End Sub

    ''' <summary>
    ''' LORVEZA: the 2% list takes its keys whole (2 is not the tail of 12); two company loans of 500 and 300 at 200
    ''' and 100 charge 300 and leave 500 between them; and captured vouchers of 500 over 1 day keep their exempt part (the
    ''' minimum wage of 100) and their taxable part on concept 45.
    ''' </summary>
    <Fact>
    Public Sub LorvezaMatchesWholeKeysAddsTheLoansRemaindersAndSplitsTheVouchers()
        Dim F As New CLS_LORVEZA
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .ClaveSucursal = "1"}
        Dim Antes As Object() = {gPARAMS02.Conceptos2pSn, gPARAMS02._2PorcientoSobreNomina}
        Try
            gPARAMS02.Conceptos2pSn = "12, 01"
            gPARAMS02._2PorcientoSobreNomina = 0.02
            Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("2%SN 12 2", "12 2", "")
            D.Item("12").Total = 1000
            D.Item("2").Total = 500
            F.c_DOS_POR_CIENTO_SN_(T, New CLS_PERIODO, D)
            Assert.Equal(20.0, D.Item("2%SN").Total, 6)
        Finally
            gPARAMS02.Conceptos2pSn = Antes(0)
            gPARAMS02._2PorcientoSobreNomina = Antes(1)
        End Try

        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "63", .Saldo = 500, .Descuento = 200})
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "63", .Saldo = 300, .Descuento = 100})
        Dim L As CLS_COLLECTION_CONCEPTOS = Conceptos("63", "", "63")
        F.d_63_PRESTAMO_EMPRESA_(T, New CLS_PERIODO, L, S)
        Assert.Equal(300.0, L.Item("63").Total)
        Assert.Equal(500.0, L.Item("63").Saldo)

        ConTablas(
            Sub()
                Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG DVAC DPEND 05A 45 49 EX49 EXEN PGR1", "45 49", "")
                V.Item("DVIG").Total = 1
                V.Item("45").Capturado = True
                V.Item("45").Cap1 = 500
                F.p_45_VALES_DESPENSA_(T, New CLS_PERIODO, V)
                Assert.Equal(100.0, V.Item("45").Exento)
                Assert.Equal(400.0, V.Item("45").Gravado)
            End Sub)
    End Sub

    ''' <summary>
    ''' LORVEZA's settlement (CLS_LORVEZA_fin): a wage raised from 400 to 500 on 20 January, with the leave on 25
    ''' January, pays the 10 days of the period 16-31 January as 6 at the new wage and 4 at the old (4600); and captured
    ''' vouchers of 500 over 1 day keep their exempt part (the minimum wage of 100) and their taxable part on concept 45.
    ''' </summary>
    <Fact>
    Public Sub LorvezaSettlementSplitsTheSalaryAtAWageMovementBeforeTheLeaveAndSplitsTheVouchers()
        Dim F As New CLS_LORVEZA_fin
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 500, .SueldoIntegrado = 520, .ClaveSucursal = "1",
                                           .FechaIngreso = #1/1/2020#, .FechaAlta = #1/1/2020#, .FechaBaja = #1/25/2024#}
        Dim Kardex As New DataTable
        Kardex.Columns.Add("fecha_movimiento", GetType(Date))
        Kardex.Columns.Add("tipo_movimiento")
        For Each columna As String In {"salario_diario", "salario_integrado", "salario_variable"}
            Kardex.Columns.Add(columna, GetType(Double))
        Next
        Kardex.Rows.Add(#1/1/2020#, "A", 400, 420, 0)
        Kardex.Rows.Add(#1/20/2024#, "M", 500, 520, 0)
        GetType(CLS_TRABAJADOR).GetField("_kardex", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(T, Kardex)
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("01 DVIG PGR1", "01", "")
        C.Item("DVIG").Total = 10
        F.p_01_SUELDO_FIN_(T, New CLS_PERIODO With {.FechaInicial = #1/16/2024#, .FechaFinal = #1/31/2024#}, C)
        Assert.Equal(4600.0, C.Item("01").Total, 6)

        ConTablas(
            Sub()
                Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG DVAC DPEND 45 49 EX49 EXEN PGR1", "45 49", "")
                V.Item("DVIG").Total = 1
                V.Item("45").Capturado = True
                V.Item("45").Cap1 = 500
                F.p_45_VALES_DESPENSA_(T, New CLS_PERIODO, V, Conceptos("DVIG DVAC", "", ""))
                Assert.Equal(100.0, V.Item("45").Exento)
                Assert.Equal(400.0, V.Item("45").Gravado)
            End Sub)
    End Sub

    ''' <summary>
    ''' IXBEFEN: a vacation premium captured as 25% with no days pays a quarter of the vacation pay (1000, so 250);
    ''' a fund contribution captured at 1000, with 400 of the month's exempt room left (3900 less 3500 used), books 400
    ''' exempt and 600 taxable; and the cafeteria charges a category C worker 5% of the minimum wage of 100.
    ''' </summary>
    <Fact>
    Public Sub IxbefenPaysAPremiumCapturedAsAPercentageKeepsTheFundsTaxablePartAndChargesTheCafeteriaOnTheWage()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_IXBEFEN
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400, .CategoriaFactor = "C"}
        Dim P As CLS_COLLECTION_CONCEPTOS = Conceptos("20 21 EX21 PGR1 EXEN", "20 21", "")
        P.Item("20").Total = 1000
        P.Item("21").Capturado = True
        P.Item("21").Cap2 = 25
        F.p_21_PRIMA_VACACIONAL_(T, New CLS_PERIODO, P, Nothing)
        Assert.Equal(250.0, P.Item("21").Total, 6)

        Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("42 EX42 PSGR", "42", "")
        A.Item("42").Capturado = True
        A.Item("42").Cap1 = 1000
        Dim M As CLS_COLLECTION_CONCEPTOS = Conceptos("EX42", "", "")
        M.Item("EX42").AcumuladoMensual = 3500
        F.p_42_FondoAhorro(T, New CLS_PERIODO, A, M, Nothing, Nothing, "N")
        Assert.Equal(400.0, A.Item("EX42").Total, 6)
        Assert.Equal(600.0, A.Item("42").Gravado, 6)
        Assert.Equal(600.0, A.Item("PSGR").Total, 6)

        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Previa As Object = Tablas.GetField("gdtDATOsEXTRAS").GetValue(Nothing)
        Dim Comedor As Boolean = gPARAMS02.DescuentoComedor
        Dim Extras As New DataTable
        Extras.Columns.Add("CLAVE_TRABAJADOR")
        Extras.Columns.Add("uso_comedor")
        Try
            Tablas.GetField("gdtDATOsEXTRAS").SetValue(Nothing, Extras)
            gPARAMS02.DescuentoComedor = True
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("39 59 59A", "39", "59 59A")
            F.d_59_COMEDOREMPLEADOS_(T, New CLS_PERIODO, C)
            Assert.Equal(5.0, C.Item("59").Total, 6)
        Finally
            Tablas.GetField("gdtDATOsEXTRAS").SetValue(Nothing, Previa)
            gPARAMS02.DescuentoComedor = Comedor
        End Try
    End Sub

    ''' <summary>
    ''' IXBEFEN's settlement (CLS_IXBEFEN_fin): a premium captured as 25% with no days pays a quarter of the vacation
    ''' amount 20A (2000, so 500); a captured balance of 2.5 vacation days at 400 pays 1000, not 2 days; and captured
    ''' vouchers of 500, under the cap of 30 minimum wages, keep their exempt part on concept 45.
    ''' </summary>
    <Fact>
    Public Sub IxbefenSettlementPaysAPremiumCapturedAsAPercentageAFractionalBalanceAndSplitsTheVouchers()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_IXBEFEN_fin
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400}
        Dim N As New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F01", .FechaIngreso = #1/1/2015#, .FechaBaja = #1/31/2024#}
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("20A 20B 21 EX21 PGR1 45 49 EX49 EXEN DVIG DVAC", "20A 20B 21 45 49", "")
        C.Item("20A").Total = 2000
        C.Item("21").Capturado = True
        C.Item("21").Cap2 = 25
        F.p_21_PRIMA_VACACIONAL_FIN_(T, New CLS_PERIODO, C, Nothing, N)
        Assert.Equal(500.0, C.Item("21").Total, 6)

        C.Item("20B").Capturado = True
        C.Item("20B").Cap1 = 2.5
        F.p_20B_LiqSaldoVacaciones(T, New CLS_PERIODO, C, N)
        Assert.Equal(1000.0, C.Item("20B").Total)

        C.Item("45").Capturado = True
        C.Item("45").Cap1 = 500
        F.p_45_ValesDespensa_FIN(T, New CLS_PERIODO, C, Nothing, Nothing, Nothing)
        Assert.Equal(500.0, C.Item("45").Exento)
    End Sub

    ''' <summary>
    ''' IXRALIO: overtime pays a week given in two rows once and skips a week with a row marked truncated, and
    ''' the doubles' exempt sum adds what each week exempts (200, 200, then the 100 left of 5 x 100); a weekly payroll
    ''' in the month's second week projects the month's base from the month's pay over the month's days, so a week paid
    ''' at the same daily rate as the week before is taxed as that week alone.
    ''' </summary>
    <Fact>
    Public Sub IxralioPaysAnOvertimeWeekOnceSkipsATruncatedWeekAndProjectsTheMonthFromItsPayAndDaysSoFar()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_IXRALIO
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("10 EX10 11 17 EX17 18 EX18 PGR1 EXEN", "10 11 17 18", "")
        Dim H As New CLS_TIEMPoEXTRA_COLLECTION
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3, .IsSemanaTrunca = True})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 1, .HorasExtraActuales = 3})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 2})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 2, .HorasExtraActuales = 2})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 3, .HorasExtraActuales = 4})
        H.Add(New CLS_TIEMPoEXTRA With {.Semana = 4, .HorasExtraActuales = 2})
        F.p_10_HORAS_EXTRAS_(New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400}, New CLS_PERIODO With {.Categoria = "SEMANAL"}, C, H)
        ' 10 double hours at 400 / 8 x 2.
        Assert.Equal(10.0, C.Item("10").Cap1)
        Assert.Equal(1000.0, C.Item("10").Total, 6)
        Assert.Equal(500.0, C.Item("EX10").Total, 6)

        Dim dias As Double = gPARAMS02.DiasProyecta
        gPARAMS02.DiasProyecta = 30.4
        Dim Impuesto As New List(Of Double)
        Try
            For Each acumulado As Double In {0, 2800}
                Dim I As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG SEPD DPEND DVAC DIASC PGR1 IMP1 SUBS CRED 51 51A 800", "", "")
                Dim A As CLS_COLLECTION_CONCEPTOS = Conceptos("DVIG DPEND DVAC PGR1 IMP1 CRED", "", "")
                I.Item("DVIG").Total = 7
                I.Item("PGR1").Total = 2800
                A.Item("DVIG").AcumuladoMensual = If(acumulado = 0, 0, 7)
                A.Item("PGR1").AcumuladoMensual = acumulado
                F.d_51_ISPT_(New CLS_TRABAJADORc With {.Clave = "1001"}, New CLS_PERIODO, I, A)
                Impuesto.Add(I.Item("IMP1").Total)
            Next
        Finally
            gPARAMS02.DiasProyecta = dias
        End Try
        Assert.NotEqual(0.0, Impuesto(0))
        Assert.Equal(Impuesto(0), Impuesto(1), 6)
    End Sub

    ''' <summary>
    ''' IXRALIO: without the year's accumulations, a proportional premium of 900 (3600 of vacations at 25%) under
    ''' its cap of 15 minimum wages of 100 is exempt as it is and one of 3000 only up to the cap, and a captured-mode
    ''' premium of 900 is exempt whole with nothing taxed; a premium captured on the payroll in days (20 at 400 and 25%)
    ''' is exempt only up to the cap.
    ''' </summary>
    <Fact>
    Public Sub IxralioPremiumsExemptNoMoreThanTheyPay()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_IXRALIO
        Dim P As New CLS_PERIODO With {.FechaInicial = #3/1/2024#, .FechaFinal = #3/15/2024#}
        For Each Caso As Double() In {New Double() {3600, 900, 900}, New Double() {12000, 3000, 1500}}
            Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("20 20A 21 EX21 PGR1 EXEN", "20 20A 21", "")
            V.Item("20").Total = Caso(0)
            F.p_21_PRIMA_VACACIONAL_PROPORCIONAL_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .f_pvaca = 25}, P, V, Nothing)
            Assert.Equal(Caso(1), V.Item("21").Total, 6)
            Assert.Equal(Caso(2), V.Item("21").Exento, 6)
            Assert.Equal(Caso(1) - Caso(2), V.Item("21").Gravado, 6)
        Next
        Dim K As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
        K.Item("21").Capturado = True
        K.Item("21").Cap3 = 900
        F.p_21_PRIMA_VACACIONAL_CAPTURADA_(New CLS_TRABAJADORc With {.SueldoDiario = 400}, P, K, Nothing)
        Assert.Equal(900.0, K.Item("EX21").Total)
        Assert.Equal(0.0, K.Item("21").Gravado)
        Assert.Equal(0.0, K.Item("PGR1").Total)
        Dim D As CLS_COLLECTION_CONCEPTOS = Conceptos("21 EX21 PGR1 EXEN", "21", "")
        D.Item("21").Capturado = True
        D.Item("21").Cap1 = 20
        F.p_21_PRIMA_VACACIONAL_(New CLS_TRABAJADORc With {.SueldoDiario = 400, .f_pvaca = 25}, P, D, Nothing)
        Assert.Equal(2000.0, D.Item("21").Total, 6)
        Assert.Equal(1500.0, D.Item("21").Exento, 6)
        Assert.Equal(500.0, D.Item("21").Gravado, 6)
    End Sub

    ''' <summary>
    ''' IXRALIO: the 2% payroll tax and the IETU bases take a concept only when its key is a whole entry of their
    ''' lists: of "11, 21" concept 21 counts and concept 1 does not.
    ''' </summary>
    <Fact>
    Public Sub IxralioTaxesWholeListedKeysOnly()
        Dim Listas As String() = {gPARAMS02.Conceptos2pSn, gPARAMS02.ConceptosIETU}
        Dim Tasa As Double = gPARAMS02._2PorcientoSobreNomina
        gPARAMS02.Conceptos2pSn = "11, 21,"
        gPARAMS02.ConceptosIETU = "11, 21"
        gPARAMS02._2PorcientoSobreNomina = 0.02
        Try
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("1 21 2%SN B2%N BIETU", "1 21", "")
            C.Item("1").Total = 100
            C.Item("21").Total = 50
            Call New CLS_IXRALIO().c_DOS_POR_CIENTO_SN_(New CLS_TRABAJADORc, New CLS_PERIODO, C)
            Assert.Equal(50.0, C.Item("B2%N").Total)
            Assert.Equal(1.0, C.Item("2%SN").Total, 6)
            Assert.Equal(50.0, C.Item("BIETU").Total)
        Finally
            gPARAMS02.Conceptos2pSn = Listas(0)
            gPARAMS02.ConceptosIETU = Listas(1)
            gPARAMS02._2PorcientoSobreNomina = Tasa
        End Try
    End Sub

    ''' <summary>
    ''' IXRALIO's settlement: the savings box pays the balance of its deduction 64; captured vouchers of 1000
    ''' under the cap of 30 minimum wages of 100 keep their exempt part on concept 45, none of it taxed; and an F09 of
    ''' a worker with one year and eight months takes the first year's row of the former benefits (4 more vacation and
    ''' 5 more aguinaldo days), not the second's.
    ''' </summary>
    <Fact>
    Public Sub IxralioSettlementPaysTheSavingsBoxKeepsTheVouchersExemptOn45AndTakesAnF09InWholeYears()
        gPARAMS02.UMA_Diario = 100
        gPARAMS02.SalarioMinimoDf = 100
        Dim F As New CLS_IXRALIO_fin
        Dim T As New CLS_TRABAJADORc With {.Clave = "1001", .SueldoDiario = 400}
        Dim S As New CLS_SALDOS_COLLECTION
        S.Add(New CLS_SALDOS With {.ClaveConcepto = "64", .Saldo = 1500})
        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("49Y 45 49 EX49 EXEN PGR1", "49Y 45 49", "")
        F.p_49Y_LiquidacionCajaAhorro(T, New CLS_PERIODO, C, Nothing, S)
        Assert.Equal(1500.0, C.Item("49Y").Total)
        C.Item("45").Capturado = True
        C.Item("45").Cap1 = 1000
        F.p_45_ValesDespensa_FIN(T, New CLS_PERIODO With {.Ejercicio = 2024, .MesAcumula = 1}, C, Nothing, S, Nothing)
        Assert.Equal(1000.0, C.Item("45").Total)
        Assert.Equal(1000.0, C.Item("45").Exento)
        Assert.Equal(0.0, C.Item("45").Gravado)
        Assert.Equal(0.0, C.Item("49").Gravado)

        Dim Filas As String = "INSERT INTO dbENC4 (NUM_DOC, cve6, CLAVE_EMPRESA) VALUES (9201, 'SAE', '921'), (9202, 'SA', '921'); " &
            "INSERT INTO dbDET4 (NUM_DOC, cve9, num2, num3) VALUES (9201, 1, 20, 10), (9201, 2, 25, 14), (9202, 1, 15, 6), (9202, 2, 15, 8)"
        Dim Baja As New FINIQUITOS.CLS_FINIQUITO With {.ClaveFiniquito = "F09", .ClaveCompania = "921", .FechaIngreso = #1/1/2022#, .FechaBaja = #8/31/2023#}
        Dim V As CLS_COLLECTION_CONCEPTOS = Conceptos("20A 21 DVAC PGR1 PGR2 30 EX30 32", "20A 21 30 32", "")
        Try
            LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery(Filas, LORVAVEX.PROCNASA.gCONFIG.CONN_STRING_SIST)
            F.p_20A_VacacionesProporcion(T, New CLS_PERIODO, V, Baja)
            F.p_30_AguinaldoProporcion(T, New CLS_PERIODO, V, Conceptos("EX30", "", ""), Baja)
        Finally
            LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery("DELETE FROM dbDET4 WHERE NUM_DOC IN (9201, 9202); DELETE FROM dbENC4 WHERE NUM_DOC IN (9201, 9202)", LORVAVEX.PROCNASA.gCONFIG.CONN_STRING_SIST)
        End Try
        Assert.Equal(4.0, V.Item("20A").Cap1)
        Assert.Equal(1600.0, V.Item("20A").Total)
        Assert.Equal(5.0, V.Item("30").Cap1)
    End Sub

    ''' <summary>
    ''' LORVAVEX: a January 2024 run's IMSS provision takes the rates in force at the period's end (1% of the
    ''' integrated wage a day for 15 days), not today's (3%), as its fee and the other classes of the round do.
    ''' </summary>
    <Fact>
    Public Sub LorvavexImssProvisionTakesTheRatesInForceAtThePeriodsEnd()
        Dim Tablas As Type = GetType(MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Dim Campos As Reflection.FieldInfo() = {Tablas.GetField("dbPORCIMSS"), Tablas.GetField("gdtREgPATRONALES")}
        Dim Antes As Object() = Campos.Select(Function(c) c.GetValue(Nothing)).ToArray()
        Dim Tasas As New DataTable
        Tasas.Columns.Add("FECHA", GetType(Date))
        For Each columna As String In "cfp cpp pdp crpp ivp guard ivst retiro cvp APINF".Split(" "c)
            Tasas.Columns.Add(columna, GetType(Double))
        Next
        Tasas.Rows.Add(#1/1/2024#, 0, 0, 1, 0, 0, 0, 0, 0, 0, 0)
        Tasas.Rows.Add(#6/1/2025#, 0, 0, 3, 0, 0, 0, 0, 0, 0, 0)
        Dim Registros As New DataTable
        Registros.Columns.Add("CLAVE_TRABAJADOR")
        Registros.Columns.Add("RIESGO_TRABAJO", GetType(Double))
        gPARAMS02.SalarioMinimoDf = 100
        Campos(0).SetValue(Nothing, Tasas)
        Campos(1).SetValue(Nothing, Registros)
        Try
            Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("PIMSP PROIV PROCV DAUS DINCAP DNOM SEPD DPEND", "", "")
            Call New CLS_LORVAVEX().c_PIMSP_PROVISION_IMSS_(New CLS_TRABAJADORc With {.Clave = "1001", .SueldoIntegrado = 500},
                                                           New CLS_PERIODO With {.FechaInicial = #1/1/2024#, .FechaFinal = #1/15/2024#, .Dias = 15}, C)
            Assert.Equal(75.0, C.Item("PIMSP").Total, 6)
        Finally
            For i As Integer = 0 To Campos.Length - 1
                Campos(i).SetValue(Nothing, Antes(i))
            Next
        End Try
    End Sub

    ''' <summary>
    ''' IXBEFEN, LORVINOR and LORVEZA's settlement (CLS_IXBEFEN, CLS_LORVINOR, CLS_LORVEZA_fin): a hire date whose day
    ''' and month are today's gives today as the last anniversary, and a 25 March hire gives a 25 March under a culture
    ''' that reads the month first.
    ''' </summary>
    <Fact>
    Public Sub IxbefenLorvinorAndLorvezaSettlementTakeTodaysAnniversaryAndReadItDayFirst()
        Dim Antes As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Try
            For Each F As Object In {New CLS_IXBEFEN(), New CLS_LORVINOR(), New CLS_LORVEZA_fin()}
                Dim Metodo = F.GetType().GetMethod("fnUltimoAniversario", Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-MX")
                Assert.Equal(Date.Today, CDate(Metodo.Invoke(F, New Object() {Date.Today.AddYears(-4)})))
                Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
                Dim Aniversario As Date = CDate(Metodo.Invoke(F, New Object() {New Date(2000, 3, 25)}))
                Assert.Equal(25, Aniversario.Day)
                Assert.Equal(3, Aniversario.Month)
            Next
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = Antes
        End Try
    End Sub

End Class
