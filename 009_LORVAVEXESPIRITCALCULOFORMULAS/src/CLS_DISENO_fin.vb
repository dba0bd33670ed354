' Computes the payroll concepts of a finiquito run for one worker, on top of the calculations
' inherited from CLS_DISENO. Every method reads and writes CLS_CONCEPTO entries in a
' CLS_COLLECTION_CONCEPTOS keyed by concept code, so later steps depend on the Total, Exento,
' Gravado and Cap values left by earlier ones. Accumulator entries such as PGR1, EXEN and EX44 are
' added to by several methods rather than assigned. ProcesarCalculoFiniquito sets the order: day
' counters, then perceptions with their exempt and taxable split, then summaries, deductions,
' provisions and final totals. Most concepts use a captured value (Capturado, Cap1 to Cap3) ahead
' of the computed one, and every method catches its own exceptions and shows a message box instead
' of rethrowing.
Option Strict Off
Option Explicit On
Imports Microsoft
Imports MINETRA.MODULO_ADMINISTRACION
Imports MINETRA
Imports System
Imports MINETRA.APPLICATION_SERVER
Imports System.Data
Imports MINETRA.WINFORM
Imports System.Security.Cryptography
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

Public Class CLS_DISENO_fin
Inherits CLS_DISENO

    Dim OPERACION As String


    ''' <summary>
    ''' Prices overtime concepts 10, 11, 17 and 18 and splits each into Exento and Gravado. Concepts
    ''' 10, 17 and 18 share one exempt ceiling, CVE1, and draw on it in that order: the test for 17
    ''' adds EX10 and the test for 18 adds EX10 and EX17. Calling them in another order would change
    ''' which concept gets the exempt room. Taxable parts are added to PGR1, which is accumulated
    ''' here, not assigned.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mCONCEPTOSHrs As CLS_TIEMPOEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim CVE1, Exento As Double
                Dim mCONCEPTO As CLS_CONCEPTO
                Dim oTrab As CLS_TRABAJADORc

                oTrab = mTRABAJADOR

                ' Only 10, 11 and EX10 are cleared on entry. 17, 18, EX17 and EX18 keep their
                ' entry values whenever their branches do not assign them.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                ' f doubles the exempt ceiling when concept 10 has 9 or more in Cap1, and the same
                ' f is used for 17 and 18. For example, Cap1 = 4 gives f = 1 and Cap1 = 12 gives f
                ' = 2.
                Dim f As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)
                '=== CARGAINRGESO HORA EXTRA DOBLES
                'param(14)=CVE1 PERCEPCION POR TIEMPO EXTRA
                If .Item("10").Capturado Then
                    ' Cap1 non-zero with Cap2 zero prices the hours as SueldoDiario / 8 × 2 ×
                    ' Cap1. For example, 400 / 8 × 2 × 4 = 400. Cap2 on its own is taken as an
                    ' amount. When both are non-zero, neither branch runs and Total stays at the 0
                    ' set above.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        .Item("10").Total = (oTrab.SueldoDiario / 8 * 2 * .Item("10").Cap1)

                    End If

                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If
                    '=== tope exento
                    CVE1 = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * f
                    ' CVE1, set just above, is 5 × f times the UMA or minimum daily value that
                    ' Exento_UMA selects. A worker earning at most SalarioMinimoDf has the whole
                    ' overtime exempt and adds nothing to PGR1. Otherwise half the total is
                    ' exempt, up to CVE1.
                    If oTrab.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        mCONCEPTOS.Item("EX10").Total = mCONCEPTOS.Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = (.Item("10").Total - .Item("10").Exento)
                    Else
                        '=== validar TOPA("EX10")
                        If .Item("10").Total / 2 <= CVE1 Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            mCONCEPTO = .Item("PGR1") : mCONCEPTO.Total += .Item("10").Total / 2
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = (.Item("10").Total - .Item("10").Exento)
                        Else
                            .Item("EX10").Total = CVE1
                            mCONCEPTO = .Item("PGR1") : mCONCEPTO.Total += (.Item("10").Total - CVE1)
                            .Item("10").Exento = CVE1
                            .Item("10").Gravado = (.Item("10").Total - .Item("10").Exento)
                        End If
                    End If


                End If

                '=== CARGA ENTRADA HRS TRIPLES
                If .Item("11").Capturado Then
                    ' Concept 11 has no Cap2 option and no exempt part. It is SueldoDiario / 8 × 3
                    ' × Cap1, and all of it goes to PGR1. For example, 400 / 8 × 3 × 2 = 300.
                    .Item("11").Total = (oTrab.SueldoDiario / 8 * 3 * .Item("11").Cap1)
                    mCONCEPTO = .Item("PGR1") : mCONCEPTO.Total += .Item("11").Total

                    .Item("11").Exento = 0
                    .Item("11").Gravado = (.Item("11").Total - .Item("11").Exento)
                End If

                If .Item("17").Capturado Then
                    '=== CALCULA HORAS EXTRAS DOBLES EX17
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        ' Unlike concept 10, concept 17 multiplies SueldoDiario itself by 2 ×
                        ' Cap1, with no division by 8. For example, 400 × 2 × 3 = 2400.
                        .Item("17").Total = oTrab.SueldoDiario * 2 * (.Item("17").Cap1)
                    End If

                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If

                    ' Same ceiling formula as concept 10, but with 17's own Exento_UMA flag. f
                    ' still comes from concept 10's Cap1.
                    CVE1 = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * f
                    If oTrab.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = (.Item("17").Total - .Item("17").Exento)
                    Else
                        '=== validar TOPA("EX17")
                        If .Item("17").Total / 2 + mCONCEPTOS.Item("EX10").Total <= CVE1 Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            mCONCEPTO = .Item("PGR1") : mCONCEPTO.Total += .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = (.Item("17").Total - .Item("17").Exento)
                        Else
                            ' EX17 is written before the PGR1 line because that line reads EX17
                            ' back to get the taxable remainder.
                            .Item("EX17").Total = CVE1 - mCONCEPTOS.Item("EX10").Total
                            mCONCEPTO = .Item("PGR1") : mCONCEPTO.Total += (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = CVE1 - mCONCEPTOS.Item("EX10").Total
                            .Item("17").Gravado = (.Item("17").Total - .Item("17").Exento)
                        End If
                    End If
                End If
                '=== CARGA PERCEPCION DE HORAS TRIPLES
                If .Item("18").Capturado Then
                    '=== ACTUALIZA HORAS EXTRAS DOBLES EX18
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        ' Concept 18 is priced with the same formula as 17: SueldoDiario × 2 ×
                        ' Cap1, or the Cap2 amount when Cap1 is zero.
                        .Item("18").Total = oTrab.SueldoDiario * 2 * .Item("18").Cap1
                    End If

                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = (.Item("18").Cap2)
                    End If

                    CVE1 = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * f
                    If oTrab.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = (.Item("18").Total - .Item("18").Exento)
                    Else
                        '=== validar TOPA("EX18")
                        If .Item("18").Total / 2 + mCONCEPTOS.Item("EX10").Total + mCONCEPTOS.Item("EX17").Total <= CVE1 Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            mCONCEPTO = .Item("PGR1") : mCONCEPTO.Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = (.Item("18").Total - .Item("18").Exento)
                        Else
                            .Item("EX18").Total = CVE1 - mCONCEPTOS.Item("EX10").Total - mCONCEPTOS.Item("EX17").Total
                            mCONCEPTO = .Item("PGR1") : mCONCEPTO.Total += .Item("18").Total - (.Item("EX18").Total)
                            .Item("18").Exento = CVE1 - mCONCEPTOS.Item("EX10").Total - mCONCEPTOS.Item("EX17").Total
                            .Item("18").Gravado = (.Item("18").Total - .Item("18").Exento)
                        End If
                        ' EX18 is floored at zero when EX10 and EX17 together already exceed CVE1.
                        If .Item("EX18").Total <= 0 Then .Item("EX18").Total = 0
                    End If
                End If
            End With

        Catch ex As Exception
            ' The error is shown and swallowed. Concepts already written stay as they are, and the
            ' caller carries on with its next step.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices concept 19 and its exempt part EX19. The first non-zero input wins: Cap3 is a fixed
    ''' amount, and Cap2 is a count priced at SueldoDiario × PrimaDominical. Cap1 uses the same
    ''' pricing, but only after the worker passes the exclusion checks. In every branch the exempt
    ''' part is capped at cve × the count, and the excess is added to PGR1. EX19 is then added to
    ''' EXEN.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    Dim DVI As Double = .Item("DVIG").Total
                    Dim DAU As Double = .Item("DAUS").Total
                    Dim cve, Exento As Double
                    Dim mC As CLS_CONCEPTO


                    '=== PUEDE CAPTURARSE DE EVENTUALES ES OTRO CONCEPTO PARA ESE CASO
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Cap3 <> 0 Or .Item("19").Capturado Then
                        If .Item("19").Cap3 <> 0 Then
                            .Item("19").Total = (.Item("19").Cap3)
                            cve = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' The Cap3 amount is taken as given, but its exempt limit uses Cap2 as
                            ' the multiplier. With Cap2 zero the limit is 0, so any positive Cap3
                            ' amount is entirely taxable.
                            If .Item("19").Total > cve * .Item("19").Cap2 Then

                                .Item("EX19").Total = cve * .Item("19").Cap2
                                mC = .Item("PGR1") : mC.Total += (.Item("19").Total - (cve * .Item("19").Cap2))
                                .Item("19").Exento = (cve * .Item("19").Cap2)
                                .Item("19").Gravado = (.Item("19").Total - .Item("19").Exento)

                            Else
                                .Item("EX19").Total = (.Item("19").Total)
                                .Item("19").Exento = (.Item("19").Total)
                                .Item("19").Gravado = (.Item("19").Total - .Item("19").Exento)

                            End If

                        ElseIf .Item("19").Cap2 <> 0 Then
                            ' Example: Cap2 2, SueldoDiario 500 and PrimaDominical 0.25 give a
                            ' total of 250. With cve 250 the limit is 500, so all 250 is exempt
                            ' and nothing goes to PGR1.
                            .Item("19").Total = (.Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical)
                            cve = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > cve * .Item("19").Cap2 Then
                                .Item("EX19").Total = (cve * .Item("19").Cap2)
                                mC = .Item("PGR1") : mC.Total += (.Item("19").Total - (cve * .Item("19").Cap2))
                                .Item("19").Exento = (cve * .Item("19").Cap2)
                                .Item("19").Gravado = (.Item("19").Total - .Item("19").Exento)

                            Else
                                .Item("EX19").Total = (.Item("19").Total)
                                .Item("19").Exento = (.Item("19").Total)
                                .Item("19").Gravado = (.Item("19").Total - .Item("19").Exento)
                            End If

                        ElseIf .Item("19").Cap1 <> 0 Then
                            ' InStr matches substrings. The worker is excluded when its trimmed
                            ' TipoTrabajador, department key or puesto key appears anywhere inside
                            ' the matching gPARAMS02 list. Each Exit Function also skips the EXEN
                            ' accumulation at the end of the method.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRABAJADOR.TipoTrabajador.Trim) <> 0 Then
                                Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTRABAJADOR.ClaveDepartamento.Trim) <> 0 Then
                                Exit Function
                            End If

                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTRABAJADOR.ClavePuesto.Trim) <> 0 Then
                                Exit Function
                            End If
                            ' The rest days are compared after trimming, with the default binary
                            ' comparison, so only the exact uppercase DOMINGO matches. A match on
                            ' either rest day leaves 19 unpriced and EX19 out of EXEN.
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                Exit Function
                            End If

                            '=== comienza calculo de prima dominical antes medio dia si aplica
                            .Item("19").Total = (.Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical)
                            cve = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > cve * .Item("19").Cap1 Then
                                .Item("EX19").Total = (cve * .Item("19").Cap1)

                                mC = .Item("PGR1") : mC.Total += (.Item("19").Total - (cve * .Item("19").Cap1))

                                .Item("19").Exento = (cve * .Item("19").Cap1)
                                .Item("19").Gravado = (.Item("19").Total - .Item("19").Exento)

                            Else
                                .Item("EX19").Total = (.Item("19").Total)
                                .Item("19").Exento = (.Item("19").Total)
                                .Item("19").Gravado = (.Item("19").Total - .Item("19").Exento)

                            End If

                        End If

                    End If

                    '=== asigna los exentos

                    mC = .Item("EXEN") : mC.Total += .Item("EX19").Total

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_FIN_: " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Sets concept 20A and the day count DVAC, then seeds concept 21 with the same days. A
    ''' captured 20A uses Cap1 days × SueldoDiario or the Cap2 amount. Otherwise, a ClaveFiniquito
    ''' other than F09 prorates PrestacionVacaciones over the days since the last anniversary. F09
    ''' instead reads a day count from FactoresDiferentes by completed years. 20A is entirely
    ''' taxable in every path.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(mTRABAJADOR As CLS_TRABAJADORc, _
                                         mPERIODO As CLS_PERIODO, _
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         mFINIQUITO As CLS_FINIQUITO)

        With mTRABAJADOR
            With mCONCEPTOS
                Try

                    If .Item("20A").Capturado Then

                        ' A non-zero Cap1 wins. With Cap1 zero, the Cap2 amount is used even when
                        ' it is also zero.
                        If .Item("20A").Cap1 <> 0 Then
                            .Item("20A").Total = (.Item("20A").Cap1 * mTRABAJADOR.SueldoDiario)
                        Else
                            .Item("20A").Total = (.Item("20A").Cap2)
                        End If
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = (.Item("20A").Total - .Item("20A").Exento)


                    Else
                        Dim DiasAusentismo As Integer

                        Dim mFechaUltimoAniversario As Date
                        '================== CALCULO DE ANTIGUEDAD DEL TRABAJADOR ================

                        If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                            Dim ValorPrima As Double = 0.0
                            'cargar ultimo aniversario y convertir a anios cumplidos(redondeo)
                            mFechaUltimoAniversario = fnUltimoAniversario(mFINIQUITO.FechaIngreso)


                            ' If the anniversary falls after FechaBaja, the previous year's
                            ' anniversary is used instead, so counting starts on or before the
                            ' leaving date.
                            If mFINIQUITO.FechaBaja < mFechaUltimoAniversario Then
                                mFechaUltimoAniversario = DateAdd(DateInterval.Year, -1, mFechaUltimoAniversario)
                            End If

                            ' Both ends count. An anniversary of 1 March and a FechaBaja of 25
                            ' July are 146 days apart, plus 1, which gives 147.
                            DiasAusentismo = (DateDiff(DateInterval.Day, mFechaUltimoAniversario, mFINIQUITO.FechaBaja)) + 1

                            Dim DvacXA, vacdiasprop, PrimaVac As Double
                            Dim ValorVaca As Double = 0

                            ' Days accrue at PrestacionVacaciones / 365 per counted day. With 12
                            ' days and 147 counted, 12 / 365 × 147 = 4.83 days. At a SueldoDiario
                            ' of 400 that is about 1933.15.
                            DvacXA = mTRABAJADOR.PrestacionVacaciones / 365
                            vacdiasprop = ValorPrima
                            vacdiasprop = vacdiasprop + (DvacXA * DiasAusentismo)

                            ValorVaca = vacdiasprop * mTRABAJADOR.SueldoDiario
                            PrimaVac = ValorVaca * (mTRABAJADOR.PrestacionPrimaVacacional / 100)

                            ' Cap1 keeps the fractional days, and DVAC is copied from it further
                            ' down.
                            .Item("20A").Cap1 = vacdiasprop
                            .Item("20A").Total = (ValorVaca)
                            .Item("20A").Exento = 0
                            .Item("20A").Gravado = (.Item("20A").Total - .Item("20A").Exento)

                            ' Concept 21 is cleared here so the seeding step below fills it from
                            ' these days. With Cap3 zero, concept 21 ends up Capturado with Cap1 =
                            ' vacdiasprop, which p_21_PRIMA_VACACIONAL_FIN_ then treats as a
                            ' captured entry.
                            mCONCEPTOS("21").Cap1 = 0
                            mCONCEPTOS("21").Capturado = False

                        ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                            Dim anticipoMeses As Integer
                            Dim mDiasVac As Double

                            ' anticipoMeses first holds the inclusive day count between
                            ' FechaIngreso and FechaBaja, and then the completed years.
                            anticipoMeses = (DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja)) + 1
                            ' Integer division keeps whole years only, so the Decimal.Truncate
                            ' below has nothing left to cut. 547 and 548 days both give 1.
                            anticipoMeses = anticipoMeses \ 365
                            anticipoMeses = Convert.ToInt32(Decimal.Truncate(anticipoMeses))
                            ' Under one completed year the lookup uses 1, so a worker with 200
                            ' days still reads the one-year row.
                            anticipoMeses = IIf(anticipoMeses <= 0, 1, anticipoMeses)

                            mDiasVac = 0

                            ' FactoresDiferentes is queried with the company, the fixed keys SAE
                            ' and SA, and the year count. Only the first row is read, and a DBNull
                            ' VACACIONES_DIF gives 0 days. A returned table with no rows raises at
                            ' Rows(0), which the handler below catches; 20A is then left without
                            ' this branch's values.
                            Dim dt As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", anticipoMeses)

                            If Not dt Is Nothing Then
                                Dim r As DataRow = dt.Rows(0)

                                mDiasVac = IIf(Not IsDBNull(r("VACACIONES_DIF")), r("VACACIONES_DIF"), 0)

                            End If

                            .Item("20A").Cap1 = mDiasVac
                            .Item("20A").Total = mDiasVac * mTRABAJADOR.SueldoDiario
                            .Item("20A").Exento = 0
                            .Item("20A").Gravado = (.Item("20A").Total - .Item("20A").Exento)

                        End If

                    End If

                    ' DVAC takes 20A's Cap1 on every path. In the captured path that is whatever
                    ' was entered, even when the amount itself came from Cap2.
                    mCONCEPTOS.Item("DVAC").Total = .Item("20A").Cap1

                    '=== SI DIAS AUS ES CERO
                    If mCONCEPTOS.Item("21").Cap3 = 0 And Not mCONCEPTOS.Item("21").Capturado Then

                        If mCONCEPTOS.Item("21").Cap1 = 0 And Not mCONCEPTOS.Item("21").Capturado Then
                            mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
                            mCONCEPTOS.Item("21").Capturado = True
                        End If
                    End If

                Catch ex As Exception
                    MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
                End Try


            End With
        End With
    End Function

    ''' <summary>
    ''' Prices concept 20B as saldo days × SueldoDiario, entirely taxable. The day count is the
    ''' captured Cap1, or, when PagaVac is SI, the SALDO of the first gdtVACACIONESSALDOS row for
    ''' the worker. With neither, the concept is zeroed.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(mTRABAJADOR As CLS_TRABAJADORc,
                                             mPERIODO As CLS_PERIODO,
                                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             mFINIQUITO As CLS_FINIQUITO)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim oRows() As DataRow
                    ' The saldo, prestación and duración values are Integers. A captured Cap1 of
                    ' 2.5 is therefore converted with VB's round-half-to-even rule to 2 before
                    ' pricing.
                    Dim vSaldo As Integer = 0
                    Dim Prestacion As Integer = 0
                    Dim Duracion As Integer = 0

                    If .Item("20B").Capturado Then
                        vSaldo = .Item("20B").Cap1
                    ElseIf mFINIQUITO.PagaVac = "SI" Then
                        ' Doubling apostrophes keeps ClaveTrabajador a single string literal
                        ' inside the DataTable filter expression.
                        oRows = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(mFINIQUITO.ClaveTrabajador, "'", "''") & "'")
                        If oRows.Length > 0 Then
                            vSaldo = oRows(0).Item("SALDO")
                            Prestacion = oRows(0).Item("PRESTACION")
                            Duracion = oRows(0).Item("DURACION")
                            .Item("20B").Cap1 = vSaldo
                            .Item("20B").Cap2 = Prestacion
                            .Item("20B").Cap3 = Duracion
                        End If
                    End If

                    ' These assignments run on every path. A captured 20B keeps Cap1 but has Cap2
                    ' and Cap3 reset to 0, and a missing saldo row sets all three to 0.
                    .Item("20B").Cap1 = vSaldo
                    .Item("20B").Cap2 = Prestacion
                    .Item("20B").Cap3 = Duracion
                    .Item("20B").Total = vSaldo * mTRABAJADOR.SueldoDiario
                    .Item("20B").Exento = 0
                    .Item("20B").Gravado = (.Item("20B").Total)

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses how concept 21 is computed. When 21 is flagged Capturado or has a Cap3, Cap2 is set
    ''' from the worker's f_pvaca and the captured routine runs. Otherwise the proportional routine
    ''' runs. Both routines receive the same four arguments.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES

                            ' Cap2 is overwritten before the captured routine, so an entered Cap2
                            ' for 21 does not survive into it.
                            If mCONCEPTOS.Item("21").Capturado Or mCONCEPTOS.Item("21").Cap3 <> 0 Then
                                mCONCEPTOS.Item("21").Cap2 = mTRABAJADOR.f_pvaca
                                p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            Else
                                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            End If

                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices concept 30 and splits it against an exempt ceiling of 30 × the UMA or minimum daily
    ''' value, less the EX30 already accumulated in the year. Captured values win. Otherwise, keys
    ''' other than F09 prorate PrestacionAguinaldo over this calendar year's days less absences. F09
    ''' reads AGUINALDO_DIF from FactoresDiferentes by completed years.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(mTRABAJADOR As CLS_TRABAJADORc, _
                                         mPERIODO As CLS_PERIODO, _
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         mFINIQUITO As CLS_FINIQUITO)

        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    If .Item("30").Capturado Then

                        ' Cap1 days × SueldoDiario has priority over a Cap2 amount. With both
                        ' zero, the total is 0.
                        If .Item("30").Cap1 <> 0 Then
                            .Item("30").Total = (mTRABAJADOR.SueldoDiario * .Item("30").Cap1)
                        ElseIf .Item("30").Cap2 <> 0 Then
                            .Item("30").Total = .Item("30").Cap2
                        Else
                            .Item("30").Total = 0
                        End If

                    Else
                        Dim DiasAusentismo As Integer

                        Dim DateIniEjer As Date
                        Dim dtAusentismos As DataTable
                        Dim mFiltro As String
                        Dim NumFaltas As Integer
                        Dim TotalDiasTrabajados As Double
                        '================== CALCULO DE ANTIGUEDAD DEL TRABAJADOR ================

                        '=== si es ingreso AÑO ACTUAL
                        If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                            ' The year start comes from FechaBaja. Day and month are both 01, so
                            ' the culture's date order does not matter.
                            DateIniEjer = CDate("01/01/" & mFINIQUITO.FechaBaja.Year.ToString)
                            ' A worker who started during FechaBaja's year is counted from
                            ' FechaIngreso instead of from 1 January.
                            If mFINIQUITO.FechaIngreso >= DateIniEjer Then
                                DateIniEjer = mFINIQUITO.FechaIngreso
                            End If

                            '=== calcula las faltas injustificadas
                            dtAusentismos = mTRABAJADOR.GetAusentismos()

                            If Not dtAusentismos Is Nothing Then

                                ' Dates inside # in a DataTable filter are read in month/day/year
                                ' order, which is why MM/dd/yyyy is used whatever the machine
                                ' culture. Absence types F, P, X and S are counted, and both
                                ' bounds are inclusive.
                                mFiltro = "(fecha_ausentismo>=#" &
                                   Format(DateIniEjer, "MM/dd/yyyy") & "#)" &
                                   " AND (fecha_ausentismo<=#" &
                                   Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#)" &
                                   " AND (tipo_ausentismo IN ('F','P','X','S'))"
                                ' Each matching row counts as one lost day. With no absences
                                ' table, NumFaltas stays 0.
                                NumFaltas = dtAusentismos.Select(mFiltro).Length

                            End If

                            ' Both ends count: one day is added below when FechaBaja is on or
                            ' after the start. Jan 1 to Jun 30 gives 180, minus absences, then
                            ' 181. With PrestacionAguinaldo 15, that is 15 / 365 × 181 = 7.44 days.
                            DiasAusentismo = (DateDiff(DateInterval.Day, DateIniEjer, mFINIQUITO.FechaBaja))
                            DiasAusentismo = DiasAusentismo - NumFaltas

                            '=== Devengado Vigencia +   Antigüedad
                            If mFINIQUITO.FechaBaja >= DateIniEjer Then
                                DiasAusentismo = DiasAusentismo + 1
                            Else
                                DiasAusentismo = 0
                            End If

                            Dim DaguiXA, agdiasprop, Aguin As Double
                            DaguiXA = (mTRABAJADOR.PrestacionAguinaldo / 365)
                            agdiasprop = DiasAusentismo
                            Aguin = DaguiXA * agdiasprop * mTRABAJADOR.SueldoDiario

                            ' Cap1 stores the days earned (for example 7.44), not the days counted
                            ' (181).
                            .Item("30").Cap1 = DaguiXA * agdiasprop
                            .Item("30").Total = (Aguin)

                        ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                            Dim anticipoMeses As Integer
                            ' mDiasAgui is an Integer, so a fractional AGUINALDO_DIF is rounded
                            ' half-to-even before pricing. For example, 7.5 becomes 8 and 6.5
                            ' becomes 6.
                            Dim mDiasAgui As Integer

                            anticipoMeses = (DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja)) + 1
                            ' Whole years as in p_20A_VacacionesProporcion: 548 days gives 1
                            ' completed year, so both concepts look up the same FactoresDiferentes row.
                            anticipoMeses = anticipoMeses \ 365
                            anticipoMeses = Convert.ToInt32(Decimal.Truncate(anticipoMeses))
                            anticipoMeses = IIf(anticipoMeses <= 0, 1, anticipoMeses)

                            mDiasAgui = 0

                            Dim dt As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", anticipoMeses)

                            If Not dt Is Nothing Then
                                Dim r As DataRow = dt.Rows(0)
                                mDiasAgui = IIf(Not IsDBNull(r("AGUINALDO_DIF")), r("AGUINALDO_DIF"), 0)

                            End If

                            .Item("30").Cap1 = mDiasAgui
                            .Item("30").Total = mDiasAgui * mTRABAJADOR.SueldoDiario

                        End If

                    End If

                    Dim uma As Double
                    ' The ceiling is 30 × the chosen daily value, less the year's accumulated
                    ' EX30, floored at 0. Example: UMA 100 gives 3000. With 1000 already exempt,
                    ' 2000 remains, so a total of 2500 splits into 2000 exempt and 500 taxable.
                    uma = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                    uma = uma - mANUALES.Item("EX30").AcumuladoAnual
                    uma = IIf(uma < 0, 0, uma)

                    ' The three cases cover every outcome: over a positive ceiling, within it, or
                    ' no ceiling left. In the last case EX30 is 0 and the whole total is taxable.
                    If .Item("30").Total > uma And uma > 0 Then
                        mCONCEPTOS.Item("EX30").Total = uma
                        .Item("30").Exento = uma
                        .Item("30").Gravado = (.Item("30").Total - .Item("30").Exento)
                    ElseIf .Item("30").Total <= uma And uma > 0 Then
                        mCONCEPTOS.Item("EX30").Total = .Item("30").Total
                        .Item("30").Exento = (.Item("30").Total)
                        .Item("30").Gravado = (.Item("30").Total - .Item("30").Exento)
                    ElseIf uma = 0 Then
                        mCONCEPTOS.Item("EX30").Total = (0)
                        .Item("30").Exento = (0)
                        .Item("30").Gravado = (.Item("30").Total - .Item("30").Exento)
                    End If

                Catch ex As Exception
                    MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
                End Try

            End With
        End With

    End Function
    'Indemnizacion
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mFINIQUITO As CLS_FINIQUITO)
        ' Prices concept 32. A captured value is used only when ClaveFiniquito is not F05: Cap1
        ' days × SueldoDiario, else the Cap2 amount, else 0. Otherwise the first non-zero of
        ' AntiguedadMonto, IndemnizacionMeses, IndeminizacionDias and AntiguedadDias decides Cap1
        ' and Total. With all four zero, both keep their entry values. F05 prices days at Cap3
        ' instead of SueldoDiario, so Cap3 must already hold the daily amount.
        Dim mC As CLS_CONCEPTO
        Try
            mC = mCONCEPTOS.Item("32")
            With mC

                If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If .Cap1 <> 0 Then
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If

                Else  'calcula indemnizacion
                    If mFINIQUITO.ClaveFiniquito <> "F05" Then
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            ' Cap1 is worked back into days. For example, an AntiguedadMonto of
                            ' 30000 at a SueldoDiario of 500 gives 60.
                            .Cap1 = (mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario)
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            ' Months become days at 30 each. For example, 3 months at 500 gives
                            ' Cap1 90 and Total 45000.
                            .Cap1 = (mFINIQUITO.IndemnizacionMeses * 30)
                            .Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = (mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario)
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = (mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario)
                        End If

                    ElseIf mFINIQUITO.ClaveFiniquito = "F05" Then
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            ' In the F05 branch Cap3 is the divisor and multiplier. A Cap3 of zero
                            ' makes this Double division non-finite instead of raising.
                            .Cap1 = (mFINIQUITO.AntiguedadMonto / .Cap3)
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            .Cap1 = (mFINIQUITO.IndemnizacionMeses * 30)
                            .Total = ((mFINIQUITO.IndemnizacionMeses * 30) * .Cap3)
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = (mFINIQUITO.IndeminizacionDias * .Cap3)
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = (mFINIQUITO.AntiguedadDias * .Cap3)
                        End If

                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices concept 32A, entirely taxable. A captured Cap1 days × SueldoDiario or a Cap2 amount
    ''' wins. Otherwise the years in AntiguedadDias / 365 are rounded up when the fraction is 0.49
    ''' or more, and kept fractional when it is less. Then Cap1 = years × Antiguedad × 365 and Total
    ''' = Cap1 × SueldoDiario. This runs for key F03 and again when Antiguedad is at least 15; when
    ''' both hold, the second pass gives the same numbers.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim mC As CLS_CONCEPTO
        Dim mUmaDiaria As Double
        Try
            mC = mCONCEPTOS.Item("32A")
            mUmaDiaria = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            With mC

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = (mTRABAJADOR.SueldoDiario * .Cap1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                Else  'calcula indemnizacion

                    Dim mAntiguedadMeses As Double

                    If mFINIQUITO.ClaveFiniquito = "F03" Then
                        mAntiguedadMeses = mFINIQUITO.AntiguedadDias
                        mAntiguedadMeses = mAntiguedadMeses / 365
                        ' Example: 1000 days is 2.74 years, and the fraction 0.74 is at least
                        ' 0.49, so 3 is used. 900 days is 2.47 years, and the fraction 0.47 is
                        ' below 0.49, so 2.47 is kept.
                        If (mAntiguedadMeses - Convert.ToDouble(Decimal.Truncate(mAntiguedadMeses))) >= 0.49 Then
                            mAntiguedadMeses = Decimal.Truncate(mAntiguedadMeses) + 1
                        Else
                            mAntiguedadMeses = mFINIQUITO.AntiguedadDias / 365
                        End If

                        mC.Cap1 = mAntiguedadMeses * (mTRABAJADOR.Antiguedad * 365)
                        mC.Total = (mTRABAJADOR.SueldoDiario * mC.Cap1)
                    End If

                    If mTRABAJADOR.Antiguedad >= 15 Then
                        mAntiguedadMeses = mFINIQUITO.AntiguedadDias
                        mAntiguedadMeses = mAntiguedadMeses / 365
                        If (mAntiguedadMeses - Convert.ToDouble(Decimal.Truncate(mAntiguedadMeses))) >= 0.49 Then
                            mAntiguedadMeses = Decimal.Truncate(mAntiguedadMeses) + 1
                        Else
                            mAntiguedadMeses = mFINIQUITO.AntiguedadDias / 365
                        End If

                        mC.Cap1 = mAntiguedadMeses * (mTRABAJADOR.Antiguedad * 365)
                        mC.Total = (mTRABAJADOR.SueldoDiario * mC.Cap1)
                    End If

                End If

                ' Exento and Gravado are reset on every path, including captured ones. When
                ' neither computing condition holds, Total keeps its entry value and all of it
                ' becomes Gravado.
                mC.Exento = 0
                mC.Gravado = mC.Total - mC.Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Only a captured 32B is set, from Cap1. Otherwise Total is left as it came in, and no Exento
    ''' or Gravado split is made here.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            With mCONCEPTOS
                If .Item("32B").Capturado Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices concept 33 with a daily rate capped at twice the UMA or minimum value that AplicaUma
    ''' selects. A captured Cap1 is multiplied by that capped rate, or else a Cap2 amount is taken.
    ''' Uncaptured, only key F03 computes rate × PrimaAntiguedad × CLS_FINIQUITO.Antiguedad. Any
    ''' other uncaptured key leaves the concept untouched.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim uma As Double = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            With mCONCEPTOS.Item("33")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Example: uma 250 caps the rate at 500. A SueldoDiario of 650 uses 500
                        ' and one of 450 uses 450, so Cap1 12 gives 6000 or 5400.
                        If mTRABAJADOR.SueldoDiario > (uma * 2) Then
                            .Total = (.Cap1 * (uma * 2))
                        Else
                            .Total = (.Cap1 * mTRABAJADOR.SueldoDiario)
                        End If
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                ElseIf mFINIQUITO.ClaveFiniquito = "F03" Then
                    Dim antig As Double = mFINIQUITO.Antiguedad
                    If mTRABAJADOR.SueldoDiario > (uma * 2) Then
                        .Cap1 = antig
                        .Total = ((uma * 2) * mFINIQUITO.PrimaAntiguedad) * antig
                    Else
                        .Cap1 = antig
                        .Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * antig
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 becomes 40B's total. 40B's total is then added to PGR1 whether or not it was
    ''' captured, so an amount already in Total from an earlier step is counted too. 40B is entirely
    ''' taxable.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPOEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("40B").Capturado Then
                    .Item("40B").Total = (.Item("40B").Cap1)
                End If
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = (.Item("40B").Total - .Item("40B").Exento)

            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 41A takes Cap2 if it is non-zero, else Cap1, and copies the total into 53E. The
    ''' total, captured or carried in, is added to PGR1 and is entirely taxable.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPOEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = (.Item("41A").Cap2)
                    Else
                        .Item("41A").Total = (.Item("41A").Cap1)
                    End If
                    .Item("53E").Total = .Item("41A").Total
                End If
                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0
                .Item("41A").Gravado = (.Item("41A").Total - .Item("41A").Exento)

            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try

    End Function

    '=== PREMIO DE ASISTENCIA CASOS ESPECIALES QUE REBAJE RETARDOS
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPOEXTRA_COLLECTION)
        ' A captured 41C is Cap1 × SueldoDiario. It also overwrites 40B's total with the same
        ' amount, entirely taxable. 41C's total, captured or carried in, is then added to PGR1.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("41C").Capturado Then


                        .Item("41C").Total = (.Item("41C").Cap1 * mTRABAJADOR.SueldoDiario)
                        mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("41C").Total

                        mCONCEPTOS.Item("40B").Exento = 0
                        mCONCEPTOS.Item("40B").Gravado = (mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento)
                    End If
                    .Item("PGR1").Total += .Item("41C").Total
                    .Item("41C").Exento = 0
                    .Item("41C").Gravado = (.Item("41C").Total - .Item("41C").Exento)

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function

    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Sets concept 44 entirely exempt and assigns EX44 from it. A captured 44 takes the first
        ' non-zero of Cap1, Cap2 and Cap3. Otherwise it is saldo 54 plus concept 42's total. EX44
        ' is assigned here but only added to by p_44A_LiquidacionFondoAhorroEmpresa, so this
        ' method has to run first or 44A's exempt share is overwritten.
        Dim mC As CLS_CONCEPTO
        Dim mSaldoFA44 As Double
        Try
            mC = mCONCEPTOS.Item("44")
            With mC
                If .Capturado Then
                    '=== PUDIERAN CAPTURARSE APORTACION EMPLEADOR EN OTRO CONCEPTO
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else

                    ' With no saldo 54 entry, 42's total is added on top of whatever Total and
                    ' Exento held on entry.
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Follows the same rules as concept 44, but uses saldo 54A and increases EX44 instead of
        ' replacing it. Concept 42's total is added to both 44 and 44A. For example, 44 exempt
        ' 5000 and 44A exempt 5000 leave EX44 at 10000.
        Dim mC As CLS_CONCEPTO
        Dim mSaldoFA44 As Double
        Dim mConcepto As CLS_CONCEPTO
        Try
            mC = mCONCEPTOS.Item("44A")
            With mC
                If .Capturado Then
                    '=== PUDIERAN CAPTURARSE APORTACION EMPLEADOR EN OTRO CONCEPTO
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                    .Exento = .Total
                    mConcepto = mCONCEPTOS.Item("EX44") : mConcepto.Total += .Exento
                Else

                    If mSALDOS.Item("54A") IsNot Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = mSALDOS.Item("54A").Saldo
                    End If
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mConcepto = mCONCEPTOS.Item("EX44") : mConcepto.Total += .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function

    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPOEXTRA_COLLECTION)

        ' Prices concept 45 as SueldoDiario × a day count × a rate chosen by worker type, or as a
        ' captured Cap1 amount. When that amount is non-zero and Cap2 is zero, it also sets EX49
        ' and concept 49's exempt split. The limit compares 45 plus the month's accumulated 45
        ' against 30 × the UMA or minimum daily value.
        Dim Mora As Integer
        With mPERIODO
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim UMA As Double
                    Dim DiasVig, DiasNom As String
                    Dim DVig As Double
                    Dim DNom As Integer
                    Dim PorcPrestacion As Double
                    Dim mOBTIENEvales As Double
                    Try
                        CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                        CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                        '=== dias vigencia
                        If .Item("DVIG").Total <> 0 And .Item("DNOM").Total = 0 Then
                            DNom = .Item("DVIG").Total
                            '=== dias nomina fija
                        ElseIf .Item("DVIG").Total = 0 And .Item("DNOM").Total <> 0 Then
                            DNom = .Item("DNOM").Total
                        ElseIf .Item("DVIG").Total <> 0 And .Item("DNOM").Total <> 0 Then
                            DNom = .Item("DNOM").Total
                        End If
                        ' Sumando días séptimo y pendientes
                        DNom = DNom + .Item("SEPD").Total + .Item("DPEND").Total

                        '======PARA VALES DESPENSA
                        UMA = IIf(.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                        PorcPrestacion = 0
                        .Item("45").Total = PorcPrestacion

                        If .Item("45").Capturado Then
                            PorcPrestacion = .Item("45").Cap1
                        ElseIf Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                            Dim Porc As Double
                            Porc = gPARAMS02.ValesDespensaSp
                            PorcPrestacion = mTRABAJADOR.SueldoDiario * DNom * Porc
                        Else
                            Dim Porc As Double
                            Porc = gPARAMS02.ValesDespensaCp
                            PorcPrestacion = mTRABAJADOR.SueldoDiario * DNom * Porc
                        End If

                        .Item("45").Total = PorcPrestacion

                        'start--- agrega el codigo para el tope
                        If PorcPrestacion <> 0 And .Item("45").Cap2 = 0 Then
                            ' -- agrego esta linea para que guarde el monto cuando haya alcanzado o superado el tope
                            If UMA > 0 Then
                                If PorcPrestacion + mANUALES.Item("45").AcumuladoMensual > UMA Then
                                    PorcPrestacion = UMA
                                End If
                            End If

                            'El monto de vales a la fecha de corte supera el tope mensual
                            Dim mTOPe As Double = IIf(.Item("45").Total + mANUALES.Item("45").AcumuladoMensual <= UMA, .Item("45").Total, UMA)
                            ' The exempt figure is the whole 45 total when total plus the month's
                            ' accumulated 45 stays within UMA, and the UMA figure otherwise. For
                            ' example, UMA 3000, accumulated 1000 and a total of 600 give 600
                            ' exempt.
                            mCONCEPTOS.Item("EX49").Total = mTOPe
                            .Item("49").Exento = mTOPe
                            .Item("49").Gravado = (.Item("49").Total - .Item("49").Exento)

                        End If
                    Catch ex As Exception
                        MessageBox.Show("p_45_ValesDespensa_FIN " & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
                    End Try
                End With
            End With
        End With


    End Function
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPOEXTRA_COLLECTION)

        ' Concept 45A starts at 0 and gets a value only when captured: Cap2 as a fixed amount, or
        ' Cap1 / 30 × the day count mDVG capped at mUMA. The result is added to PGR1 and is
        ' entirely taxable.
        Dim mComplementoVales As Double
        Dim mDVG As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        .Item("45A").Total = 0 'Captura y calculo de ImpValesD

                        mTRABAJADOR.LoadKardexBasico()

                        '=== total de días del corte
                        Dim mDiasPeriodo As Double = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                        '=== acumulado devocerado mensual vigencia
                        mDVG = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                        'Quitando los días de ausentismo, siendo que los días de permiso solidario no se quitan
                        mDVG -= .Item("DAUS").Total
                        ' mDVG is DVIG + DVAC + SEPD + DPEND − DAUS + DIASO. For example, 12 + 2 +
                        ' 2 + 0 − 1 + 0 = 15. These day columns have to be filled before this
                        ' method runs.
                        mDVG += .Item("DIASO").Total

                        '=== total devengado anual en el mes actual, no del mes anterior, ya que no todos los trabajadores se cargan
                        Dim mDVGAnual As Double
                        mDVGAnual = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                        'Quitando los días de ausentismo, siendo que los días de permiso solidario no se quitan
                        mDVGAnual -= mANUALES.Item("DAUS").AcumuladoMensual
                        mDVGAnual += mANUALES.Item("DIASO").AcumuladoMensual

                        '=== comienza logica
                        Dim mUMA As Double = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                        ' mUMA is rounded to a whole amount before it is used as a cap. Math.Round
                        ' rounds halves to even, so 3002.5 becomes 3002.
                        mUMA = Math.Round(mUMA, 0)

                        If .Item("45A").Capturado Then
                            If .Item("45A").Cap2 <> 0 Then
                                .Item("45A").Total = (.Item("45A").Cap2)
                            Else
                                ' Example: Cap1 900 with mDVG 15 gives 900 / 30 × 15 = 450, and an
                                ' mUMA of 300 reduces it to 300. A Cap2 amount is not capped.
                                .Item("45A").Total = (.Item("45A").Cap1 / 30) * mDVG

                                'tope
                                If .Item("45A").Total > mUMA Then
                                    .Item("45A").Total = mUMA
                                End If
                            End If
                        End If
                        mCONCEPTOS("PGR1").Total += .Item("45A").Total
                        .Item("45A").Exento = 0
                        .Item("45A").Gravado = (.Item("45A").Total - .Item("45A").Exento)

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    '=== LIQUIDACION DE CAJA DE AHORRO
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' A captured 49Y takes Cap1. Otherwise it takes saldo 64 when that entry exists, or else
        ' Total is left as it came in. No exempt split is made here.
        Dim mC As CLS_CONCEPTO
        Dim mSaldo As Double
        Try
            With mCONCEPTOS
                mC = .Item("49Y")
                If mC.Capturado Then
                    '=== PUDIERAN CAPTURARSE APORTACION EMPLEADOR EN OTRO CONCEPTO
                    mC.Total = mC.Cap1
                Else
                    If mSALDOS.Item("64") IsNot Nothing Then
                        mC.Total = mSALDOS.Item("64").Saldo
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Only a captured 49Z gets a value, from Cap1. Uncaptured, Total is untouched.
        Dim mC As CLS_CONCEPTO
        Dim mSaldo As Double
        Try
            With mCONCEPTOS
                mC = .Item("49Z")
                If mC.Capturado Then
                    '=== PUDIERAN CAPTURARSE APORTACION EMPLEADOR EN OTRO CONCEPTO
                    mC.Total = mC.Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function

    'INICIO PROCEDIMIENTOS DE DEDUCCIONES

    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                   ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal AplicaPagoSubs As Boolean)
        ' Delegates the whole calculation to CalculaISRFiniquitoIncisoC, passing the caller's
        ' AplicaPagoSubs flag. Because the method is Overridable, a subclass can replace the step.
        Try
            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' Concept 53 follows 45: captured Cap1 first, then 0 when 45 is negative, else
                ' 45's total. It reads 45 as p_45_ValesDespensa_FIN left it, so it belongs after
                ' that method.
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                ElseIf .Item("45").Total < 0 Then
                    .Item("53").Total = 0
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        ' An uncaptured 54B is saldo 54 + saldo 54A + twice concept 42's total − the year's
        ' accumulated 54B. For example, 5000 + 5000 + 2 × 200 − 1000 = 9400. A captured 54B takes
        ' the first non-zero of Cap1, Cap2 and Cap3, else 0.
        Try
            Dim mAcuAnualTrabajador As Double = mANUALES.Item("54B").AcumuladoAnual

            Dim mC As CLS_CONCEPTO = mCONCEPTOS.Item("54B")
            With mCONCEPTOS
                If mC.Capturado Then
                    If mC.Cap1 <> 0 Then
                        mC.Total = (mC.Cap1)
                    ElseIf mC.Cap2 <> 0 Then
                        mC.Total = mC.Cap2
                    ElseIf mC.Cap3 <> 0 Then
                        mC.Total = mC.Cap3
                    Else
                        mC.Total = 0
                    End If
                ElseIf mSALDOS.Item("54") IsNot Nothing Then
                    mC.Total = mSALDOS.Item("54").Saldo + mSALDOS.Item("54A").Saldo + .Item("42").Total * 2 - mAcuAnualTrabajador
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function


    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Total is reset to 0 first, so a worker with CategoriaFactor other than S, or with DVIG
        ' zero, gets no 58 deduction unless it was captured. For S workers, a non-zero
        ' CuotaSindicalMonto is a flat amount. Otherwise the deduction is SueldoDiario × 0.03 ×
        ' (DVIG + DPEND − DAUS); for example, 300 × 0.03 × 14 = 126.
        Dim mUma, dvig, dpend, daus As Double
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    mUma = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    .Item("58").Total = 0

                    If .Item("58").Capturado Then
                        .Item("58").Total = .Item("58").Cap1

                    ElseIf .Item("DVIG").Total <> 0 Then
                        If mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 Then
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                            dvig = .Item("DVIG").Total + .Item("DPEND").Total - .Item("DAUS").Total
                            .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * dvig
                        End If

                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Applies only to companies 009 and 012, CategoriaFactor S, and at least one DNOM day. A
        ' captured Cap1 wins. Otherwise the deduction tops the month's accumulated 58A up to 69;
        ' for example, 40 accumulated gives 29. At or above 69, and in every case that fails the
        ' gates, Total keeps its entry value.
        Dim mUma, dvig, dpend, daus As Double
        Try
            With mCONCEPTOS
                With mANUALES
                    With mTRABAJADOR
                        If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                            If .CategoriaFactor.Trim = "S" And mCONCEPTOS.Item("DNOM").Total >= 1 Then
                                If mCONCEPTOS.Item("58A").Capturado Then
                                    mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                                ElseIf mANUALES.Item("58A").AcumuladoMensual < 69 Then
                                    mCONCEPTOS.Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                                End If
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function

    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Uses the same gates as d_58A_SEGURO_VIDA_CROC_FIN_, but tops the month's accumulated 58B
        ' up to 5. For example, 2 accumulated gives 3, and 5 or more leaves Total unchanged.
        Dim mUma, dvig, dpend, daus As Double
        Try
            With mCONCEPTOS
                With mANUALES
                    With mTRABAJADOR
                        If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                            If .CategoriaFactor.Trim = "S" And mCONCEPTOS.Item("DNOM").Total >= 1 Then
                                If mCONCEPTOS.Item("58B").Capturado Then
                                    mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                                ElseIf mANUALES.Item("58B").AcumuladoMensual < 5 Then
                                    mCONCEPTOS.Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
                                End If
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        ' Applies only when concept 56 has a non-zero total, so 56 has to be computed first;
        ' otherwise 66 is set to 0. A captured Cap1 wins. Otherwise the deduction is
        ' PolizaSeguroInfonavit less the bimester's accumulated 66, and 0 once that reaches the
        ' policy amount. For example, a policy of 15 with 10 accumulated gives 5.
        Try
            With mANUALES
                With mCONCEPTOS
                    If .Item("56").Total <> 0 Then
                        If .Item("66").Capturado Then
                            .Item("66").Total = .Item("66").Cap1
                        ElseIf mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                        Else
                            .Item("66").Total = 0
                        End If

                    Else
                        .Item("66").Total = 0
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function
    '=== ===================================================================
    '=== FIN PROCEDIMIENTOS DE DEDUCCIONES
    '=== ===================================================================

    '=== ===================================================================
    '=== PROCEDIMIENTOS DE LLENADO DE COLUMNAS
    '=== ===================================================================

    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim dtAusentismos As DataTable
                        Dim dvrow() As DataRow
                        Dim strSQL As String
                        Dim FechaOrigen As Date
                        Dim FechaFin As Date
                        Dim NumFaltas As Integer = 0

                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                FechaOrigen = .FechaCorteInicial
                                FechaFin = .FechaCorteFinal
                            Else
                                FechaOrigen = .FechaInicial
                                FechaFin = .FechaFinal
                            End If

                            ' Example: for a period from the 1st to the 15th, a FechaUltimoMov on
                            ' the 9th counts from the 9th. A movement before the 1st leaves the
                            ' start unchanged.
                            If mTRABAJADOR.FechaUltimoMov >= FechaOrigen And mTRABAJADOR.FechaUltimoMov <= FechaFin Then
                                FechaOrigen = mTRABAJADOR.FechaUltimoMov
                            End If

                            dtAusentismos = mTRABAJADOR.GetAusentismos()

                            If Not dtAusentismos Is Nothing Then
                                strSQL = "(fecha_ausentismo>=#" & Format(FechaOrigen, "MM/dd/yyyy") & "#)" &
                                   " AND (fecha_ausentismo<=#" & Format(FechaFin, "MM/dd/yyyy") & "#)" &
                                   " AND (tipo_ausentismo IN ('I'))"
                                ' Each matching row counts as one day. With no absences table, the
                                ' count stays 0.
                                NumFaltas = dtAusentismos.Select(strSQL).Length

                            End If
                            mCONCEPTOS.Item("DINCAP").Total = NumFaltas

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' A captured Cap1 wins. Otherwise DIASF is counted only when PagoVigencia is NO; with any
        ' other value and no capture, DIASF keeps its entry value. The count is the number of
        ' gdtFALTAS rows whose cve146 equals the worker's trimmed key, with apostrophes doubled
        ' for the filter.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim strSQL As String
                        Dim FechaOrigen As Date
                        Dim FechaFin As Date
                        Dim NumFaltas As Integer = 0

                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1

                        Else
                            '=== si no hay pago por vigencia
                            If gPARAMS02.PagoVigencia = "NO" Then
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FechaOrigen = .FechaCorteInicial
                                    FechaFin = .FechaCorteFinal
                                Else
                                    FechaOrigen = .FechaInicial
                                    FechaFin = .FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= FechaOrigen And mTRABAJADOR.FechaUltimoMov <= FechaFin Then
                                    FechaOrigen = mTRABAJADOR.FechaUltimoMov
                                End If

                                strSQL = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "')"
                                NumFaltas = gdtFALTAS.Select(strSQL).Length
                                '=== ===================================================================
                                '=== NOV162017 SI EL TIPO DE NOMINA ES SEMANAL LIMITA LAS FALTAS A 6
                                '=== ===================================================================
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And NumFaltas > 6 Then NumFaltas = 6
                                ' After the cap for ClaveTipoNomina 1, both Cap1 and Total are
                                ' set. For example, 8 rows become 6; other payroll types keep the
                                ' full count.
                                mCONCEPTOS.Item("DIASF").Cap1 = NumFaltas
                                mCONCEPTOS.Item("DIASF").Total = NumFaltas
                                '=== ===================================================================
                            End If

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' DVIG is the entered Cap1 when Cap1 is non-zero or Capturado. Otherwise it is the worker's
    ''' DiasTrabajados less DVAC, so DVAC has to be filled first. When PagoConfianza is on, a worker
    ''' whose type is not SA has DiasTrabajados limited to 15 in a month-end period of at least 15
    ''' days. For example, 16 worked and 3 vacation days give 12, while 10 worked give 7.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPOEXTRA_COLLECTION)
        With mTRABAJADOR
            Try
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                            .Item("DVIG").Total = .Item("DVIG").Cap1
                        Else
                            If gPARAMS02.PagoConfianza Then
                                If mTRABAJADOR.TipoTrabajador.Trim <> "SA" And mPERIODO.IsMesFin Then
                                    'pago para trabajadores de confianza el dia 15 y el dia 30/31
                                    If mPERIODO.Dias >= 15 And mTRABAJADOR.DiasTrabajados > 15 Then
                                        .Item("DVIG").Total = 15 - .Item("DVAC").Total
                                    Else
                                        .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                                    End If
                                Else
                                    .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                                End If
                            Else
                                .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                            End If
                        End If
                        ' Floors DVIG at 0 when DVAC exceeds the days worked, for example 2 worked
                        ' and 3 on vacation.
                        If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
                    End With
                End With
            Catch ex As Exception
                MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & .Clave.Trim & "): " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Counts absences of types F, I, O, P, R, S and PE between the period's cut-off dates into
    ''' DAUS, then subtracts DAUS from DVIG, floored at 0. Because DVIG is reduced in place, this
    ''' has to run after DVIG is computed and only once per run; a second call subtracts again.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPOEXTRA_COLLECTION)
        With mCONCEPTOS
            With mPERIODO

                Try
                    Dim mMES, mAÑO As Integer
                    Dim mFECHA_MES_INI, mFECHA_MES_FIN, mFECHA_FIN As Date
                    mMES = CInt(.FechaCorteFinal.Month.ToString) - 1
                    mAÑO = CInt(.FechaCorteFinal.Year.ToString)

                    ' January wraps to December of the previous year: a cut-off month of 1 gives
                    ' mMES 12 and mAÑO one less.
                    If mMES <= 0 Then
                        mMES = 12
                        mAÑO = mAÑO - 1
                    End If

                    mFECHA_MES_INI = CDate("23/" & mMES & "/" & mAÑO)
                    mFECHA_MES_FIN = CDate("22/" & .FechaCorteFinal.Month.ToString & "/" & .FechaCorteFinal.Year.ToString)

                    '=== calcula las faltas injustificadas
                    Dim dtAusentismos As DataTable
                    Dim dvrow() As DataRow
                    Dim strSQL As String
                    Dim NumFaltas As Integer

                    dtAusentismos = mTRABAJADOR.GetAusentismos()

                    If Not dtAusentismos Is Nothing Then
                        strSQL = "(fecha_ausentismo>=#" & Format(.FechaCorteInicial, "MM/dd/yyyy") & "#)" &
                           " AND (fecha_ausentismo<=#" & Format(.FechaCorteFinal, "MM/dd/yyyy") & "#)" &
                           " AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                        NumFaltas = dtAusentismos.Select(strSQL).Length

                    End If
                    ' DAUS is assigned, not accumulated. With no absences table, NumFaltas keeps
                    ' its Integer default of 0, so DAUS becomes 0 and DVIG is unchanged.
                    mCONCEPTOS.Item("DAUS").Total = 0
                    mCONCEPTOS.Item("DAUS").Total = NumFaltas

                    'calcula DIAS TRABAJADOR REALES
                    mCONCEPTOS.Item("DVIG").Total -= mCONCEPTOS.Item("DAUS").Total
                    If mCONCEPTOS.Item("DVIG").Total < 0 Then mCONCEPTOS.Item("DVIG").Total = 0
                Catch ex As Exception
                    MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
                End Try
            End With
        End With
    End Function

    ''' <summary>
    ''' TOTA becomes PERC − DEDU rounded to a whole amount. The rounding difference is stored in
    ''' REDO and added to DEDU, so PERC − DEDU equals the new TOTA. For example, 800.37 rounds to
    ''' 800 with REDO 0.37, while 800.70 rounds to 801 with REDO −0.30, which lowers DEDU.
    ''' Math.Round rounds halves to even, so 800.50 becomes 800.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTotal As Double
        Try
            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total

                Dim mTotaNR, mTotaRD As Double
                mTotaNR = Math.Round(.Item("TOTA").Total, 0)
                mTotaRD = .Item("TOTA").Total - mTotaNR
                mTotaRD = Math.Round(mTotaRD, 2)

                .Item("REDO").Total = mTotaRD
                .Item("TOTA").Total = mTotaNR

                .Item("DEDU").Total += .Item("REDO").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates to EXENTOS_INDEMNIZACION_G_. In the main sequence it runs once concepts 32, 32A,
    ''' 32B and 33 have their totals.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the full calculation in a fixed order. Day counters come first, then the perception
    ''' concepts, then the PERC, EXEN and PGR1 summaries. Saldos and deductions follow, then
    ''' provisions and final totals. Later steps read Totals written by earlier ones, so moving a
    ''' call can change results without raising any error. Each method of this class that it calls
    ''' catches its own exceptions, so a failure there does not stop the run.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mHORAsEXTRAS As CLS_TIEMPOEXTRA_COLLECTION,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try

            '=== PARTE I CALCULOS PREVIOS

            c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '=== 03.- Dias de Incapacidad
            c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '=== 04.- Dias Permiso Solidario
            c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '=== 05.- Dias Permiso Sin Sueldo
            c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '=== 06.- Dias de Retardos
            c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '=== 08.- Dias Suspendidos
            c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '=== 09.- Ausentismo TOTAL
            c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '=== 10.- Dias Permiso Con Sueldo
            c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '=== 11.- Dias Descanso Vigencia
            c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '=== 12.- Dias Trabajados de Descanso Vigencia
            c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '=== 13.- Dias Vacaciones
            c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '=== 16B.- Dias Trabajados Morat. + Aviso
            c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '=== 17.- Dias de Nomina Fija
            c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '=== 18.- Dias Septimo Dia
            If mPERIODO.Categoria.Trim = "SEMANAL" Then
                ' SEPD is filled only for SEMANAL periods; other categories keep whatever SEPD
                ' held. p_45_ValesDespensa_FIN and p_45A_ComplementoVales_FIN_ both add SEPD into
                ' their day counts.
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            ' The trailing F argument goes to the inherited p_01_Sueldo. The same value is passed
            ' to fnAplicaPercepciones and fnAplicaSaldoSyDeducciones below.
            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            '=== 10.- HORAS EXTRAS  
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

            '=== 18.- TURNOS DOBLES COMPLEMENTO 16
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '=== 19.- PRIMA DOMINICAL
            p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '=== 20.- VACACIONES
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' 20A runs after the inherited p_20_VACACIONES_, sets DVAC, and may seed concept 21's
            ' Cap1. 20B follows it, and concept 21 is computed only after both.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            '=== 21.- PRIMA VACACIONAL
            p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            '=== 22.- PREMIO por PRODUCTIVIDAD
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '=== 29.- OTRAS PERCEPCIONES
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '=== 30.- AGUINALDO
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)

            '=== 32.- INDEMNIZACION LEGAL POR 90 DIAS
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            '=== 32A.- INDEMNIZACION LEGAL POR 20 DIAS POR AÑO
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            '=== 32B.-GRATIFICACION POR RETIRO
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '=== 33.- PRIMA DE ANTIGUEDAD
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            ' Placed after 32, 32A, 32B and 33 so those totals already exist when it runs.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '=== 40.- PREMIO DE PUNTUALIDAD
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            '=== 41.- PREMIO DE ASISTENCIA
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            '=== 44.- LIQUIDACION FONDO DE AHORRO
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            ' 44 has to come before 44A: 44 assigns EX44 and 44A adds to it, so the reverse order
            ' would lose 44A's exempt share.
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            '=== 45.- VALES DE DESPENSA
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            '=== 46.- Subsidio p/Incapacidad
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '=== 49.- PREVISION SOCIAL MULTIPLE
            c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '=== 49Y LIQUIDACIO SALGO CAJA DE AHORRO
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            ' 49Z and 49Y do not read each other's values, so their relative order does not change
            ' either result.
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            '=== 50.- AJUSTE SUELDO NETO
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Runs after every perception method. The PERC, EXEN and PGR1 summaries follow it so
            ' that they include whatever it sets.
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Saldos and deductions are applied after the perception summaries. LiqPrestamos is
            ' passed through unchanged.
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")


            '=== 50.- ISPT
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            '=== 52.- IMSS
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


            '=== 55.- PENSION ALIMENTICIA
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '=== 56INFONAVIT
            If mCONCEPTOS("DVIG").Total > 0 Then
                ' Concepts 56 and 66 are computed only when DVIG is positive.
                ' d_66_SEGURO_VIVIENDA_FIN_ also needs a non-zero 56, so it stays after
                ' d_56_CreditoInfonavit.
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If

            '=== 58 SINDICAL
            d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            '=== 59 COMEDOR DE EMPLEADOS
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '=== 61 ANTICIPO SUELDO
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '=== 66 SEGURO DE VIVIENDA
            If mCONCEPTOS("DVIG").Total > 0 Then
                d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If

            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '=== PROVISIONES ACTUALIZADAS A FINIQUITOS
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)  '=== siempre va abajo de todas las percepciones
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '=== PARTE III RESUMENES

            '=== Proceso RESUMEN RESULTADOS
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            ' PERC is summed a second time here, after the deductions and provisions, and DEDU is
            ' summed just before c_CHEQ_NOMINA_ELECTRONICA2_ runs.
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            ' Only exceptions that a step does not catch itself reach here. All remaining steps
            ' after the failing one are then skipped.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub

End Class
