Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.REPRH
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Imports Xunit

''' <summary>
''' Part 009, the payroll engine: the period and the parameters it reads through the database
''' stand-in, and the rules it applies with them.
''' </summary>
<Collection("SqlServer")>
Public Class Part009Tests
    Implements IClassFixture(Of DisplayFixture), IDisposable

    ''' <summary>The engine's lines of period 202402 go after each test, so that the period holds the sample's captures alone.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        SqlHelper.ExecuteNonQuery("DELETE FROM dbTRABNOMI_ACT WHERE CLAVE_PERIODO = '202402' AND CAPTURADO = 0", gCONFIG.SystemConnectionString)
    End Sub

    Private Shared Function Conceptos(ByVal ParamArray Valores() As Object) As CLS_COLLECTION_CONCEPTOS
        Dim C As New CLS_COLLECTION_CONCEPTOS
        For Each clave As String In {"DNOM", "SEPD", "DAUS", "DINCAP", "PGR1", "PSGR", "IMP1", "CRED", "51", "51A"}
            C.Add(New CLS_CONCEPTO With {.Clave = clave, .IsVigente = True})
        Next
        For i As Integer = 0 To Valores.Length - 1 Step 2
            C.Item(CStr(Valores(i))).Total = CDbl(Valores(i + 1))
        Next
        Return C
    End Function

    ''' <summary>
    ''' The fortnight's tax comes from the period's own table (QUINCENAL: 55): a tax above the
    ''' credit goes to 51; a credit above the tax is prorated to the days paid and goes to 51A.
    ''' </summary>
    <Fact>
    Public Sub IncomeTaxFollowsThePeriodTable()
        Dim P As CLS_PERIODO = CLS_PERIODO.GetPeriodoByClave("202402")
        Assert.Equal("55", P.Tabla_Ispt)
        Assert.Equal(2024, P.Ejercicio)

        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM", 15, "PGR1", 6000)
        CalculaISRNominaSegunTabla(New CLS_TRABAJADORc With {.Clave = "1001"}, P, C)
        ' (6000 - 5490.76) x 16% + 441.00, no credit above 3642.60; totals keep two decimals.
        Assert.Equal(522.48, C.Item("51").Total, 4)
        Assert.Equal(0.0, C.Item("51A").Total)

        C = Conceptos("DNOM", 10, "PGR1", 1000)
        CalculaISRNominaSegunTabla(New CLS_TRABAJADORc With {.Clave = "1001"}, P, C)
        ' Tax (1000 - 368.11) x 6.4% + 7.05 = 47.49 and credit 200.70, both x 10 / 15 days.
        Assert.Equal(31.66, C.Item("IMP1").Total, 4)
        Assert.Equal(133.8, C.Item("CRED").Total, 4)
        Assert.Equal(-102.14, C.Item("51A").Total, 4)
        Assert.Equal(0.0, C.Item("51").Total)
    End Sub

    ''' <summary>
    ''' The worker's company parameters name the formulario; with cut-off type "A" the absence
    ''' range is the period's cut-off dates, with any other the period's own dates.
    ''' </summary>
    <Fact>
    Public Sub ParametersAndTheAbsenceRange()
        gPARAMS02.LoadParametrosByTrabajador("1001", "01")
        Assert.Equal("PAL", gPARAMS02.ClaveFormulario)

        Dim P As CLS_PERIODO = CLS_PERIODO.GetPeriodoByClave("202402")
        P.FechaCorteInicial = #1/11/2024#
        P.FechaCorteFinal = #1/25/2024#
        SetVariablesDeEntorno(P)
        Assert.Equal(#1/16/2024#, gPARAMS02.FechaFaltaInicial)
        Assert.Equal(#1/31/2024#, gPARAMS02.FechaFaltaFinal)

        gPARAMS02.TipoCorteAusentismo = "A"
        SetVariablesDeEntorno(P)
        Assert.Equal(#1/11/2024#, gPARAMS02.FechaFaltaInicial)
        Assert.Equal(#1/25/2024#, gPARAMS02.FechaFaltaFinal)
    End Sub

    ''' <summary>A load that fails shows its message modally: closed, so that the test fails rather than waits.</summary>
    Private Shared Function CierraMensajes() As Timer
        Dim mensajes As New Timer With {.Interval = 500}
        AddHandler mensajes.Tick, Sub() Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList().ForEach(Sub(x) x.Close())
        mensajes.Start()
        Return mensajes
    End Function

    ''' <summary>
    ''' Overtime as NC380010 records it (CLS_TRABAJADOR.InsertTiempoExtraEmpresa, a row a day) reaches the engine
    ''' (MOD_TABLAS.SetHORAsEXTRA, a Friend module called by name, then CLS_TIEMPoEXTRA.GetTrabajadorTiempoExtraToCalculo)
    ''' a week an entry: the period's hours, holidays, rest days and fixed extras, and the week's hours of the period before;
    ''' its extra cuartos reach CLS_CALCULO.CalculoCuartosExtras.
    ''' </summary>
    <Fact>
    Public Sub CapturedOvertimeReachesTheEnginesWeeks()
        Dim T As New CLS_TRABAJADOR With {.Clave = "1001"}
        T.InsertTiempoExtraEmpresa("202401", #1/15/2024#, 3, 4, 0, 0, 0, 0, "01")
        T.InsertTiempoExtraEmpresa("202402", #1/16/2024#, 3, 6, 0, 1, 0, 0, "01")
        T.InsertTiempoExtraEmpresa("202402", #1/17/2024#, 3, 5, 1, 0, 1.5, 2, "01")
        T.InsertTiempoExtraEmpresa("202402", #1/22/2024#, 4, 2, 0, 0, 0, 0, "01")
        Dim mensajes As Timer = CierraMensajes()
        Try
            Dim tablas As Type = GetType(LORVAVEX.ESPIRIT.MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
            tablas.GetMethod("SetHORAsEXTRA").Invoke(Nothing, New Object() {"202402", "1", "01"})
            Dim semanas As CLS_TIEMPoEXTRA() = CLS_TIEMPoEXTRA.GetTrabajadorTiempoExtraToCalculo("1001").Cast(Of CLS_TIEMPoEXTRA).OrderBy(Function(x) x.Semana).ToArray()
            Assert.Equal({3, 4}, semanas.Select(Function(x) x.Semana))
            With semanas(0)
                Assert.Equal({11.0, 4.0, 15.0, 1.0, 1.0, 1.5}, {.HorasExtraActuales, .HorasExtraAnteriores, .HorasExtraTotales, .FestivoActual, .DescansoActuales, .HorasExtra_fijas})
                Assert.Equal("202402", .ClavePeriodo)
                Assert.False(.IsSemanaTrunca)
            End With
            Assert.Equal({2.0, 0.0}, {semanas(1).HorasExtraActuales, semanas(1).HorasExtraAnteriores})
            ' The extra cuartos of the period's days, at a cost of 50 each.
            Dim cuartos As DataRow = CLS_CALCULO.CalculoCuartosExtras("01", "1001", #1/16/2024#, #1/31/2024#, 50, "").Rows(0)
            Assert.Equal({2.0, 100.0}, {CDbl(cuartos("TOTAL_CUARTOS")), CDbl(cuartos("COSTO_TOTAL"))})
        Finally
            mensajes.Dispose()
            For Each r As DataRow In T.GetTiempoExtraByEjercicio(2024).Rows
                T.DeleteTiempoExtra(CDbl(r("ID")))
            Next
        End Try
    End Sub

    ''' <summary>
    ''' A teacher's class hours as NC850011 keeps them (CLS_GENERAL.ActualizaCapturasMaestros) are the engine's teachers'
    ''' hours of the period (MOD_TABLAS.SetMAESTROSHRS), one row a worker with the total of the classes.
    ''' </summary>
    <Fact>
    Public Sub TeachersClassHoursAreTheEnginesTeachersHours()
        LORVAVEX.ESPIRIT.CAPTURAS.CLS_GENERAL.ActualizaCapturasMaestros("01", "1002", "202402", "MAT1", 10, 150, 1500)
        LORVAVEX.ESPIRIT.CAPTURAS.CLS_GENERAL.ActualizaCapturasMaestros("01", "1002", "202402", "FIS1", 2, 180, 360)
        Dim tablas As Type = GetType(LORVAVEX.ESPIRIT.MOD_GLOBAL).Assembly.GetType("LORVAVEX.ESPIRIT.MOD_TABLAS")
        Using CierraMensajes()
            tablas.GetMethod("SetMAESTROSHRS").Invoke(Nothing, New Object() {"1", "01", "202402", "*"})
        End Using
        Dim maestro As DataRow = DirectCast(tablas.GetField("gdtMAESTROSHRS").GetValue(Nothing), DataTable).Select("CLAVE_TRABAJADOR = '1002'").Single()
        Assert.Equal(1860.0, CDbl(maestro("TOTAL")))
        For Each r As DataRow In LORVAVEX.ESPIRIT.CAPTURAS.CLS_GENERAL.GetCapturasMaestros("01", "202402", "1002").Rows
            LORVAVEX.ESPIRIT.CAPTURAS.CLS_GENERAL.BorrarCapturasMaestros(CInt(r("ID")))
        Next
    End Sub

    ''' <summary>
    ''' Runs CLS_CALCULO.CalculoIndividual on the workers in period 202402 as its caller does: the user, the current period
    ''' and its date ranges, which the engine's table loads read, are set first; the run shows no message.
    ''' </summary>
    Private Shared Sub CalculaIndividual(ByVal ParamArray Claves() As String)
        Dim P As CLS_PERIODO = CLS_PERIODO.GetPeriodoByClave("202402")
        g_PERIODO_ACTUAL = P.Clave
        gUSUARIO = LORVAVEX.PROCNASA.Classes.CLS_USUARIO.GetUsuaurioByLogin_("user")
        gPARAMS02.LoadParametrosByTrabajador(Claves(0), "01")
        SetVariablesDeEntorno(P)
        Dim dt As New DataTable
        dt.Columns.Add("CLAVE_TRABAJADOR")
        For Each clave As String In Claves
            dt.Rows.Add(clave)
        Next
        Dim vistos As New List(Of String)
        Using mensajes As New Timer With {.Interval = 500}, L As New Label, B As New ProgressBar
            AddHandler mensajes.Tick, Sub()
                                          For Each F As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList()
                                              Dim fi = F.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                              vistos.Add(If(fi Is Nothing, F.Text, CStr(fi.GetValue(F))))
                                              F.Close()
                                          Next
                                      End Sub
            mensajes.Start()
            CLS_CALCULO.CalculoIndividual(dt, P, L, B, "user", "01")
            mensajes.Stop()
        End Using
        Assert.Empty(vistos)
    End Sub

    ''' <summary>The worker's lines in period 202402 (concept, CAP1, TOTAL, EXENTO, CAPTURADO), by concept.</summary>
    Private Shared Function Lineas(ByVal Trabajador As String) As Dictionary(Of String, DataRow)
        Return SqlHelper.ExecuteDatatable("SELECT CLAVE_CONCEPTO, CAP1, TOTAL, EXENTO, CAPTURADO FROM dbTRABNOMI_ACT WHERE CLAVE_TRABAJADOR = '" & Trabajador &
            "' AND CLAVE_PERIODO = '202402'", gCONFIG.SystemConnectionString).Rows.Cast(Of DataRow).ToDictionary(Function(r) CStr(r("CLAVE_CONCEPTO")))
    End Function

    ''' <summary>
    ''' One worker's payroll through the formulario his parameters name (PAL): the engine loads the
    ''' period's tables, runs the formula class and keeps the concepts in the period's results, his
    ''' income tax and his net on the card he is paid by.
    ''' </summary>
    <Fact>
    Public Sub CalculoIndividualRunsTheWorkersFormulario()
        CalculaIndividual("1001")
        Dim L As Dictionary(Of String, DataRow) = Lineas("1001")
        ' PAL: the 16 vacation days captured (DIAS) leave no days worked of the 16; vacations 16 x 400,
        ' their premium 25% of them, exempt below 15 minimum wages of the branch's zone (A, 248.93);
        ' the perceptions add both.
        Assert.Equal(6400.0, CDbl(L("20")("TOTAL")))
        Assert.Equal({1600.0, 1600.0}, {CDbl(L("21")("TOTAL")), CDbl(L("21")("EXENTO"))})
        Assert.Equal(8000.0, CDbl(L("PERC")("TOTAL")))
        ' Only the vacations are taxed (rule 80): (6400 - 6382.81) x 17.92% + 583.65.
        Assert.Equal(586.73, CDbl(L("51")("TOTAL")))
        ' The net, rounded to whole pesos, goes to the card (CHEQ).
        Assert.Equal(629.0, CDbl(L("DEDU")("TOTAL")))
        Assert.Equal(7371.0, CDbl(L("CHEQ")("TOTAL")))
    End Sub

    ''' <summary>
    ''' A second run on the same period gives the same lines: the engine's own lines are kept as not captured, so they
    ''' are calculated again rather than read back as captures, and the captures (DIAS) stay captured.
    ''' </summary>
    <Fact>
    Public Sub RecalculationGivesTheSameLinesAndKeepsTheCaptures()
        Dim Texto = Function(clave As String) String.Join("; ", Lineas(clave).Values.Select(Function(r) String.Join(" ", r.ItemArray)).OrderBy(Function(x) x))
        CalculaIndividual("1001", "1002")
        Dim primera As String() = {Texto("1001"), Texto("1002")}
        CalculaIndividual("1001", "1002")
        Assert.Equal(primera, {Texto("1001"), Texto("1002")})
        Dim L As Dictionary(Of String, DataRow) = Lineas("1001")
        Assert.Equal(1600.0, CDbl(L("21")("TOTAL")))
        Assert.Equal(16.0, CDbl(L("DIAS")("CAP1")))
        Assert.True(CBool(L("DIAS")("CAPTURADO")))
        Assert.False(CBool(L("20")("CAPTURADO")))
        Assert.Equal(10862.5, CDbl(Lineas("1002")("PERC")("TOTAL")))
    End Sub

    ''' <summary>
    ''' A recalculation drops the engine's lines it no longer gives, also one holding a CAP1: worker 1002's salary (01, the day
    ''' he worked) goes once his vacations (DIAS) take the whole period.
    ''' </summary>
    <Fact>
    Public Sub RecalculationDropsTheLinesItNoLongerGives()
        Dim Dias = Sub(n As Integer) SqlHelper.ExecuteNonQuery("UPDATE dbTRABNOMI_ACT SET CAP1 = " & n & " WHERE CLAVE_TRABAJADOR = '1002' AND CLAVE_CONCEPTO = 'DIAS' AND CLAVE_PERIODO = '202402'", gCONFIG.SystemConnectionString)
        CalculaIndividual("1002")
        Assert.Equal(1.0, CDbl(Lineas("1002")("01")("CAP1")))
        Try
            Dias(16)
            CalculaIndividual("1002")
            Assert.False(Lineas("1002").ContainsKey("01"))
        Finally
            Dias(15)
        End Try
    End Sub

    ''' <summary>
    ''' An Infonavit credit that the employee capture keeps (CLS_TRABAJADOR.Modificacion, as NC100010's Grabar calls it) is the one the capture
    ''' shows back and the one the engine reads: a percentage credit gives PAL's 65, that percentage of the integrated salary over the paid days;
    ''' a credit of type NINGUNO (the capture's first item) gives none.
    ''' </summary>
    <Fact>
    Public Sub TheCapturedInfonavitCreditIsTheEnginesDeduction()
        Dim Graba = Sub(tipo As Integer)
                        Dim T As CLS_TRABAJADOR = CLS_TRABAJADOR.GetTrabajadorKardexTotal("1001")
                        T.FolioCredito = "1234567890"
                        T.FechaIniciaCredito = #1/1/2024#
                        T.ValorCredito = 20
                        T.TipoCredito = tipo
                        T.Modificacion()
                    End Sub
        Try
            Graba(1)
            With CLS_TRABAJADOR.GetTrabajadorKardexTotal("1001")
                Assert.Equal({"1234567890", "01/01/2024", "20", "1"}, {.FolioCredito, .FechaIniciaCredito.ToShortDateString, CStr(.ValorCredito), CStr(.TipoCredito)})
            End With
            CalculaIndividual("1001")
            ' 20% of the integrated salary (420.28) over the 16 days paid.
            Assert.Equal(1344.9, CDbl(Lineas("1001")("65")("TOTAL")))
            ' A settlement reads the same credit, and the type of its latest movement in the Infonavit movements tab (1, a suspension).
            Dim T As CLS_TRABAJADOR = CLS_TRABAJADOR.GetTrabajadorKardexTotal("1001")
            T.ActualizaMovimientoInfonavit("N", 0, "1234567890", #1/1/2024#, #1/1/2024#, 1, #1/1/2024#, 0, 20)
            T.ActualizaMovimientoInfonavit("A", 0, "1234567890", #1/1/2024#, #1/1/2024#, 1, #2/1/2024#, 1, 0)
            Dim finiquito As New CLS_TRABAJADORc With {.Clave = "1001"}
            finiquito.GetTrabajadorDatosInfonavit()
            Assert.Equal({1, 1}, {finiquito.TipoCredito, finiquito.Tipo_mov_infonavit})
            Graba(0)
            CalculaIndividual("1001")
            Assert.False(Lineas("1001").ContainsKey("65"))
        Finally
            SqlHelper.ExecuteNonQuery("UPDATE dbENC70 SET NUM_CRED_INFO = NULL, FECHA_I_CRED = NULL, PORC_CRED_INFO = NULL, TIPO_CREDITO_INFO = NULL WHERE NUM_DOC = 1; DELETE FROM dbMOVSINFONAVIT", gCONFIG.SystemConnectionString)
        End Try
    End Sub

    ''' <summary>
    ''' CLS_CALCULO.AfectaRemanenteExtras: an amount applied to a worker's remainder of extras changes it once, and the
    ''' remainder it gives back is the one kept.
    ''' </summary>
    <Fact>
    Public Sub CalculoAppliesAnAmountToTheExtrasRemainderOnce()
        SqlHelper.ExecuteNonQuery("INSERT INTO dbREMANENTE_EXTRAS (CLAVE_EMPRESA, CLAVE_TRABAJADOR, REMANENTE) VALUES ('01', '1001', 500)", gCONFIG.SystemConnectionString)
        Try
            Dim R As DataTable = CLS_CALCULO.AfectaRemanenteExtras("01", "1001", 200, "A")
            Assert.Equal(700.0, CDbl(R.Rows(0)("REMANENTE")))
            Assert.Equal(700.0, CDbl(SqlHelper.ExecuteScalar("SELECT REMANENTE FROM dbREMANENTE_EXTRAS WHERE CLAVE_TRABAJADOR = '1001'", gCONFIG.SystemConnectionString)))
        Finally
            SqlHelper.ExecuteNonQuery("DELETE FROM dbREMANENTE_EXTRAS WHERE CLAVE_TRABAJADOR = '1001'", gCONFIG.SystemConnectionString)
        End Try
    End Sub

End Class
