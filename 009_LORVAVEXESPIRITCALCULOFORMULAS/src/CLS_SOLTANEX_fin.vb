' Calculates a worker's settlement up to the leave date (FechaBaja) by reading and writing entries
' of a concept collection keyed by code strings such as "20A", "EX21" and "PGR1". Each entry holds
' Cap1–Cap3 inputs plus Total, Exento and Gravado results. ProcesarCalculoFiniquito drives the run
' in a fixed order: day-count entries first, then earnings, then the PERC, EXEN and PGR1 totals,
' then tax, contributions and other deductions, then provisions and final totals, so later steps
' read what earlier ones left in the shared collection. Many earnings follow one pattern: a
' captured entry takes its figure from the first nonzero Cap, otherwise a formula combines the
' daily wage, period and settlement data, gPARAMS02 parameters and global DataTables. Exempt parts
' are capped by multiples of UMA_Diario or SalarioMinimoDf, and several methods add the taxable
' rest to the running PGR1 total.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

''' <summary>
''' Each Function here declares no return type and never assigns a result, so callers get Nothing
''' back; every result is written into the collections passed in. Each method catches its own
''' exceptions and shows a MessageBox, so a failing step keeps whatever it had already written and
''' the caller carries on with the next step.
''' </summary>
Public Class CLS_SOLTANEX_fin : Inherits CLS_SOLTANEX

    Dim OPERACION As String
#Region "Metodos Calculo Finiquito"

    ''' <summary>
    ''' Turns pending days into the "05" amount. DPEND.Total is reset on every call, so it is
    ''' nonzero only when DPEND is captured with a nonzero Cap1. For a period whose Categoria starts
    ''' with "S" the days are scaled by 1.1666 first: Cap1 6 gives 6.9996 days, and at SueldoDiario
    ''' 400 the "05" Total is 2799.84. The days are also copied to "05".Cap1.
    ''' </summary>
    Function p_05_DiasPendientesFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                .Item("DPEND").Total = 0
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        If Mid(mPERIODO.Categoria, 1, 1) = "S" Then .Item("DPEND").Total = .Item("DPEND").Total * 1.1666
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                End If

                ' The "05" amount goes into PGR1 whether or not DPEND was captured, and the whole
                ' of it is taxable, since Exento is forced to 0.
                .Item("PGR1").Total += .Item("05").Total
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_05_DiasPendientesFIN : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices entries "10", "11", "17" and "18". For "10", "17" and "18" it splits the amount into
    ''' exempt and taxable parts, and all three share one exemption cap, EXE, which is recorded in
    ''' EX10, EX17 and EX18. The order of the blocks matters: "17" may use only the cap left after
    ''' EX10, and "18" only the cap left after EX10 plus EX17. Only the taxable parts are added to
    ''' PGR1.
    ''' </summary>
    Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0
                ' iph doubles the cap when "10".Cap1 is 9 or more, and it is taken from "10" even
                ' when "17" and "18" are priced. E.g. with UMA_Diario 100 and Exento_UMA set, EXE
                ' is 100 × 5 × 1 = 500 for Cap1 8 and 1000 for Cap1 9.
                Dim iph As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)
                Dim EXE As Double
                If .Item("10").Capturado Then
                    ' Cap1 on its own is a quantity priced at twice one eighth of SueldoDiario per
                    ' unit: SueldoDiario 400 and Cap1 5 give 400 / 8 × 2 × 5 = 500. Cap2 on its
                    ' own is taken as the amount. With both Caps set, or neither, Total stays at
                    ' the 0 assigned above.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then .Item("10").Total = mTRABAJADOR.SueldoDiario / 8 * 2 * .Item("10").Cap1
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then .Item("10").Total = .Item("10").Cap2
                    EXE = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * iph
                    ' When SueldoDiario is at or below SalarioMinimoDf, the whole amount is exempt
                    ' and nothing is added to PGR1.
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Otherwise half the amount is exempt, up to EXE, and the taxable rest
                        ' goes into PGR1. With Total 1200 and EXE 500, half is 600, which exceeds
                        ' the cap, so Exento is 500, Gravado is 700 and PGR1 grows by 700.
                        If .Item("10").Total / 2 <= EXE Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += (.Item("10").Total / 2)
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = EXE
                            .Item("PGR1").Total += (.Item("10").Total - EXE)
                            .Item("10").Exento = EXE
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If

                If .Item("11").Capturado Then
                    ' "11" is priced at three eighths of SueldoDiario per unit of Cap1. It is
                    ' fully taxable and has no Cap2 alternative, so its whole Total goes into
                    ' PGR1.
                    .Item("11").Total = mTRABAJADOR.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += (.Item("11").Total)
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                If .Item("17").Capturado Then
                    ' Unlike "10", "17" is priced per unit at twice the full SueldoDiario, not at
                    ' a fraction of it: SueldoDiario 400 and Cap1 2 give 1600.
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then .Item("17").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then .Item("17").Total = .Item("17").Cap2
                    EXE = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * iph
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' The exempt half of "17" is checked against the cap EX10 has already
                        ' used. With EXE 500 and EX10 300, a "17" Total of 600 has a half of 300,
                        ' and 300 + 300 exceeds 500, so EX17 becomes 200 and PGR1 grows by 400.
                        If (.Item("17").Total / 2) + .Item("EX10").Total <= EXE Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += (.Item("17").Total / 2)
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            .Item("EX17").Total = EXE - .Item("EX10").Total
                            .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = EXE - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If

                If .Item("18").Capturado Then
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then .Item("18").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then .Item("18").Total = .Item("18").Cap2
                    EXE = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * iph
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' "18" gets only what remains of EXE after EX10 and EX17. E.g. EXE 1000,
                        ' EX10 400 and EX17 300 leave 300, so an "18" Total of 800, with a half of
                        ' 400, gets Exento 300 and adds 500 to PGR1.
                        If (.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total <= EXE Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += (.Item("18").Total / 2)
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = EXE - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = EXE - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                        ' EX18 is floored at zero when the earlier entries have already used the
                        ' whole cap.
                        If .Item("EX18").Total <= 0 Then .Item("EX18").Total = 0
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
#Region "VACACIONES"
    ''' <summary>
    ''' Computes pro-rated vacation pay "20A" and its premium "21". Captured "20A" values take
    ''' priority. Otherwise, unless ClaveFiniquito is EXTRA, days accrue from the last anniversary
    ''' to FechaBaja at PrestacionVacaciones per 365 days, less absences. "21" is then split against
    ''' a 15-day cap of UMA_Diario or SalarioMinimoDf, reduced by this year's EX21 accumulation when
    ''' mANUALES is given. p_21_PRIMA_VACACIONAL_FIN_ runs after this method, reads "20A".Cap1 and
    ''' reprices "21".
    ''' </summary>
    Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mFINIQUITO As CLS_FINIQUITO, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim mT As CLS_TRABAJADORc = mTRABAJADOR
        Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim mP As CLS_PERIODO = mPERIODO
        Dim M As CLS_COLLECTION_CONCEPTOS = mANUALES

        Try
            With C

                '--------CALE PARA FINIQUITOS-----' 
                Dim UltimoAniversario As Date = "01/01/" & mFINIQUITO.FechaBaja.Year.ToString
                ' Absences are counted from January 1 of the year of FechaBaja, or from the hire
                ' date when that is later.
                If mFINIQUITO.FechaIngreso >= UltimoAniversario Then UltimoAniversario = mFINIQUITO.FechaIngreso
                ' When GetAusentismos returns Nothing, DiasAus and DiasIncap both stay 0.
                Dim tbl = mT.GetAusentismos()
                Dim DiasAus As Integer
                Dim DiasIncap As Integer
                If tbl IsNot Nothing Then
                    Dim tf = "(fecha_ausentismo>=#" & Format(UltimoAniversario, "MM/dd/yyyy") & "#) " & _
                                        "AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) " & _
                                        "AND (tipo_ausentismo IN ('F','P','X','S'))"
                    DiasAus = tbl.Select(tf).Length
                    tf = "(fecha_ausentismo>=#" & Format(UltimoAniversario, "MM/dd/yyyy") & "#) " & _
                                        "AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) " & _
                                        "AND (tipo_ausentismo IN ('I'))"
                    DiasIncap = tbl.Select(tf).Length
                End If

                '-------------------


                If .Item("20A").Capturado Then

                    ' In a captured "20A", Cap2 on its own is an amount, and Cap1 on its own is a
                    ' number of days priced at SueldoDiario that is also added to DVAC and copied
                    ' to "21".Cap1. When both Caps are nonzero, none of these branches runs and
                    ' Total keeps its earlier value.
                    If .Item("20A").Cap2 <> 0 And .Item("20A").Cap1 = 0 Then
                        .Item("20A").Total = .Item("20A").Cap2

                    ElseIf .Item("20A").Cap1 <> 0 And .Item("20A").Cap2 = 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mT.SueldoDiario
                        .Item("DVAC").Total += .Item("20A").Cap1
                        .Item("21").Cap1 = .Item("20A").Cap1

                    ElseIf .Item("20A").Cap1 = 0 And .Item("20A").Cap2 = 0 Then
                        .Item("20A").Total = 0
                        .Item("DVAC").Total = 0
                        .Item("21").Cap1 = 0
                    End If
                    ' The captured amount is fully taxable. "21" is set here only when "20A" is
                    ' nonzero, as f_pvaca percent of the "20A" amount; e.g. 2000 at 25 gives 500.
                    .Item("PGR1").Total += .Item("20A").Total
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    If .Item("20A").Total <> 0 Then
                        .Item("21").Cap2 = mT.f_pvaca
                        .Item("21").Total = (.Item("20A").Total * (mT.f_pvaca / 100))
                    End If

                ElseIf Not mFINIQUITO.ClaveFiniquito.Trim = "EXTRA" Then 'FINIQUITO EXTRA TIENE VACACIONES CAPTURADOR COMO CONCEPTO 20

                    ' DiasVaca is only a zero starting value; the pro-rated days come entirely
                    ' from prest × DiasAniv below.
                    Dim DiasVaca As Double = 0
                    Dim DiasAniv As Integer
                    ' The date from fnUltimoAniversario is moved back one year when it falls after
                    ' FechaBaja, so the counted span runs from an anniversary up to the leave
                    ' date.
                    Dim UltAniversario As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                    If mFINIQUITO.FechaBaja < UltAniversario Then UltAniversario = DateAdd(DateInterval.Year, -1, UltAniversario)
                    ' Both ends of the span count: from 01/06 to 30/06 DateDiff gives 29, so
                    ' DiasAniv is 30.
                    DiasAniv = DateDiff(DateInterval.Day, UltAniversario, mFINIQUITO.FechaBaja) + 1
                    'SI TIENE CONFIGURADA LA FECHA EN EL FICHERO SE TOMARA LA FECHA DEL USUARIO
                    If mT.Dias_AntiguedadVig > 0 Then DiasAniv = mT.Dias_AntiguedadVig
                    'Descontar ausentismos
                    If mT.TipoFactor <> "CE" And mT.TipoFactor <> "SA" And mT.TipoFactor <> "SE" And mT.TipoFactor <> "CH" Then
                        If mPERIODO.TipoNomina = "3" Or mPERIODO.TipoNomina = "5" Or mPERIODO.TipoNomina = "6" Then
                            DiasAniv = DiasAniv - (DiasAus + DiasIncap)
                        End If
                    Else
                        DiasAniv = DiasAniv - DiasAus
                    End If
                    ' Each day of service accrues PrestacionVacaciones / 365 vacation days. With
                    ' PrestacionVacaciones 12 and DiasAniv 30, DiasProp is 360 / 365 ≈ 0.9863
                    ' days, and at SueldoDiario 400 ImporteProp is ≈ 394.52.
                    Dim prest As Double = mT.PrestacionVacaciones / 365
                    Dim DiasProp As Double = DiasVaca
                    DiasProp += prest * DiasAniv
                    Dim ImporteProp As Double = DiasProp * mT.SueldoDiario
                    Dim primaP As Double = .Item("20A").Total * (mT.PrestacionPrimaVacacional / 100)


                    ' DVAC is added to, not reset, so days it already holds are kept. "20A".Cap1
                    ' stores the fractional days that p_21_PRIMA_VACACIONAL_PROPORCIONAL_FIN_
                    ' reads later.
                    .Item("DVAC").Total += DiasProp
                    .Item("20A").Cap1 = DiasProp
                    .Item("20A").Total = ImporteProp

                    ' The pro-rated amount is fully taxable and goes into PGR1 in full.
                    .Item("PGR1").Total += ImporteProp
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento


                    ' A captured "21" uses the first nonzero Cap: Cap1 is days at the worker's
                    ' f_pvaca, Cap2 is a percentage applied to DiasProp × SueldoDiario, and Cap3
                    ' is a fixed amount. When "21" is not captured, it uses DiasProp at f_pvaca:
                    ' 0.9863 × 400 × 25 / 100 ≈ 98.63.
                    If .Item("21").Capturado Then
                        If .Item("21").Cap1 <> 0 Then
                            .Item("21").Total = .Item("21").Cap1 * mT.SueldoDiario * (mT.f_pvaca / 100)
                            .Item("21").Cap2 = mT.f_pvaca

                        ElseIf .Item("21").Cap2 <> 0 Then
                            .Item("21").Total = DiasProp * mT.SueldoDiario * (.Item("21").Cap2 / 100)

                        ElseIf .Item("21").Cap3 <> 0 Then
                            .Item("21").Total = .Item("21").Cap3
                        End If
                    Else
                        .Item("21").Cap1 = DiasProp
                        .Item("21").Cap2 = mT.f_pvaca
                        .Item("21").Total = DiasProp * mT.SueldoDiario * (mT.f_pvaca / 100)
                    End If

                End If

                ' The "21" exemption is 15 days of UMA_Diario or SalarioMinimoDf. When annual
                ' totals exist, the EX21 already accumulated this year is deducted, unless the
                ' period starts the year. E.g. a 1500 cap with 1200 used leaves 300, so a "21"
                ' Total of 500 gets Exento 300 and adds 200 to PGR1. A negative remainder is
                ' raised to 0, which makes the whole premium taxable.
                If .Item("21").Total > 0 Then
                    Dim EXE, extra As Double
                    EXE = (IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15))
                    If M IsNot Nothing Then
                        'LIQUIDACION POR ANIVERSARIO
                        Dim ex As CLS_CONCEPTO = M("EX21")
                        If mP.IsAnioInicio Then extra = EXE Else extra = EXE - ex.AcumuladoAnual
                        If extra < 0 Then extra = 0
                        If extra > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = extra
                            .Item("PGR1").Total += (.Item("21").Total - extra)
                            .Item("21").Exento = extra
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    Else
                        ' With no annual totals, the full 15-day cap applies to this calculation
                        ' alone: a Total of 1800 against 1500 gives Exento 1500 and adds 300 to
                        ' PGR1.
                        If .Item("21").Total > EXE Then
                            .Item("EX21").Total = EXE
                            .Item("PGR1").Total += (.Item("21").Total - EXE)
                            .Item("21").Exento = EXE
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                        Else
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Pays the outstanding vacation balance "20B" at SueldoDiario, fully taxable and not added to
    ''' PGR1. A captured Cap1 is the balance in days. Otherwise, when PagaVac is "SI", SALDO,
    ''' PRESTACION and DURACION come from the first gdtVACACIONESSALDOS row for ClaveTrabajador.
    ''' With no such row, or with PagaVac not "SI", the balance is 0. E.g. a balance of 6 days at
    ''' 400 pays 2400.
    ''' </summary>
    Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mFINIQUITO As CLS_FINIQUITO)

        Try
            With mCONCEPTOS
                Dim mT As CLS_TRABAJADORc = mTRABAJADOR
                Dim F As CLS_FINIQUITO = mFINIQUITO
                Dim rwSaldo() As DataRow
                Dim Saldo As Integer = 0
                Dim Prestacion As Integer = 0
                Dim Duracion As Integer = 0
                If .Item("20B").Capturado Then
                    Saldo = .Item("20B").Cap1
                Else
                    If F.PagaVac = "SI" Then
                        rwSaldo = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & F.ClaveTrabajador & "'")
                        If rwSaldo.Length > 0 Then
                            Saldo = rwSaldo(0).Item("SALDO")
                            Prestacion = rwSaldo(0).Item("PRESTACION")
                            Duracion = rwSaldo(0).Item("DURACION")
                            .Item("20B").Cap1 = Saldo
                            .Item("20B").Cap2 = Prestacion
                            .Item("20B").Cap3 = Duracion
                        End If
                    End If
                End If
                ' Cap1–Cap3 are rewritten on every path, so a captured entry keeps its Cap1 but
                ' has Cap2 and Cap3 set to 0.
                .Item("20B").Cap1 = Saldo
                .Item("20B").Cap2 = Prestacion
                .Item("20B").Cap3 = Duracion
                .Item("20B").Total = Saldo * mT.SueldoDiario
                .Item("20B").Exento = 0
                .Item("20B").Gravado = .Item("20B").Total
            End With

        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Reprices the vacation premium "21" after p_20A. A captured "21" is priced by the first
    ''' nonzero of Cap3 (an amount), Cap1 (days at f_pvaca) or Cap2 (a percentage of the "20" plus
    ''' "20A" totals). It is then split against the plain 15-day cap, with no deduction for this
    ''' year's EX21. When "21" is not captured, and ClaveFiniquito is not EXTRA, the pro-rated
    ''' method is used. No path here adds to PGR1.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mFINIQUITO As CLS_FINIQUITO)

        Try
            '/////////////////////////////////////////////////////////////////////////
            With mCONCEPTOS
                Dim mT As CLS_TRABAJADORc = mTRABAJADOR
                Dim mP As CLS_PERIODO = mPERIODO
                Dim M As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                If .Item("21").Capturado Then
                    ' All three Caps at zero clears the amount. Cap3 is tested before Cap1 here,
                    ' whereas p_20A tests Cap1 first.
                    If .Item("21").Cap1 = 0 And .Item("21").Cap2 = 0 And .Item("21").Cap3 = 0 Then
                        .Item("21").Total = 0 : .Item("21").Cap2 = 0
                    ElseIf .Item("21").Cap3 <> 0 Then
                        .Item("21").Total = .Item("21").Cap3
                    ElseIf .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mT.SueldoDiario * (mT.f_pvaca / 100) : .Item("21").Cap2 = mT.f_pvaca
                    ElseIf .Item("21").Cap2 <> 0 Then
                        ' E.g. "20" at 3000 plus "20A" at 1000, with Cap2 25, gives 1000.
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap2 / 100)
                    End If

                    Dim EXE As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                    If .Item("21").Total > EXE Then
                        .Item("EX21").Total = EXE
                        .Item("21").Exento = EXE
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If


                ElseIf Not mFINIQUITO.ClaveFiniquito.Trim = "EXTRA" Then 'FINIQUITO EXTRA TIENE LA PRIMA VACACIONAL CAPTURADA COMO CONCEPTO 21 
                    If .Item("21").Capturado Then
                        .Item("21").Cap2 = mT.f_pvaca
                        p_21_PRIMA_VACACIONAL_CAPTURADA_(mT, mP, mCONCEPTOS, M)
                    Else
                        ' The pro-rated method reads "20A".Cap1, which p_20A_VacacionesProporcion
                        ' left.
                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_FIN_(mT, mP, mCONCEPTOS, M)
                    End If
                End If
            End With
            '/////////////////////////////////////////////////////////////////////////

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds "21" from the pro-rated vacation days in "20A".Cap1 at the worker's f_pvaca. When
    ''' those days are 0, it instead takes f_pvaca percent of the "20" plus "20A" amounts and keeps
    ''' that base in Cap3. The exemption is 15 days of UMA_Diario or SalarioMinimoDf, less this
    ''' year's EX21 accumulation when annual totals are given and the period does not start the
    ''' year.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim mT As CLS_TRABAJADORc = mTRABAJADOR
                Dim mP As CLS_PERIODO = mPERIODO
                Dim M As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                Dim RemanenteExento As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                Dim DiasVacasPro1 As Double = .Item("20A").Cap1

                ' E.g. 0.9863 days at 400 with f_pvaca 25 give ≈ 98.63. Cap3 is cleared, which
                ' records that the days-based method was used.
                If DiasVacasPro1 <> 0 Then
                    .Item("21").Total = DiasVacasPro1 * mT.SueldoDiario * (mT.f_pvaca / 100)
                    .Item("21").Cap1 = DiasVacasPro1
                    .Item("21").Cap2 = mT.f_pvaca
                    .Item("21").Cap3 = 0
                Else
                    ' E.g. "20" at 3000 and "20A" at 0, at f_pvaca 25, give 750, with 3000 stored
                    ' in Cap3.
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mT.f_pvaca / 100)
                    .Item("21").Cap1 = 0
                    .Item("21").Cap2 = mT.f_pvaca
                    .Item("21").Cap3 = .Item("20").Total + .Item("20A").Total
                End If

                If M IsNot Nothing Then
                    Dim ex As CLS_CONCEPTO = M("EX21")
                    Dim extra As Double
                    ' A 1500 cap with 1600 already used gives a negative remainder, which is
                    ' raised to 0, so the whole "21" becomes taxable through the last branch.
                    If mP.IsAnioInicio Then extra = RemanenteExento Else extra = RemanenteExento - ex.AcumuladoAnual
                    If extra < 0 Then extra = 0
                    If extra > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    ElseIf extra > 0 Then
                        .Item("EX21").Total = extra
                        .Item("21").Exento = extra
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = 0
                        .Item("21").Exento = 0
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                Else
                    If .Item("21").Total > RemanenteExento Then
                        .Item("EX21").Total = RemanenteExento
                        .Item("21").Exento = RemanenteExento
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try

    End Function
#End Region
#Region "AGUINALDO"
    ''' <summary>
    ''' Prices "30" and splits it against a 30-day exemption cap, net of this year's EX30
    ''' accumulation. A captured Cap1 is days at SueldoDiario and a captured Cap2 is an amount. When
    ''' "30" is not captured and ClaveFiniquito is not EXTRA, days run from 1 January of the
    ''' FechaBaja year (or the later FechaIngreso) to FechaBaja inclusive, less F, P, X and S
    ''' absences, and accrue at PrestacionAguinaldo / 365. An uncaptured "30" on an EXTRA settlement
    ''' keeps its earlier amount. Nothing is added to PGR1 here.
    ''' </summary>
    Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mFINIQUITO As CLS_FINIQUITO)

        Try
            With mCONCEPTOS

                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    If Not mFINIQUITO.ClaveFiniquito.Trim = "EXTRA" Then

                        Dim UltimoAniversario As Date = "01/01/" & mFINIQUITO.FechaBaja.Year.ToString
                        If mFINIQUITO.FechaIngreso >= UltimoAniversario Then UltimoAniversario = mFINIQUITO.FechaIngreso

                        Dim diasAusentismos As Integer = 0
                        Dim tbl = mTRABAJADOR.GetAusentismos()
                        If tbl IsNot Nothing Then
                            Dim tf = "(fecha_ausentismo>=#" & Format(UltimoAniversario, "MM/dd/yyyy") & "#) " & _
                                                "AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) " & _
                                                "AND (tipo_ausentismo IN ('F','P','X','S'))"
                            diasAusentismos = tbl.Select(tf).Length
                        End If

                        Dim diasIncapacidades As Integer = 0
                        If gdtINCAPACIDADES IsNot Nothing Then
                            Dim tf = "(CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "') and " & _
                                     "(fecha>='" & Format(UltimoAniversario, "dd/MM/yyyy") & "' and fecha<='" & Format(mFINIQUITO.FechaBaja, "dd/MM/yyyy") & "')"
                            diasIncapacidades = gdtINCAPACIDADES.Select(tf).Length
                        End If
                        Dim DiasProp As Integer
                        Dim prestacion, importe As Double

                        '---------------------------------------------------CALC

                        DiasProp = DateDiff(DateInterval.Day, UltimoAniversario, mFINIQUITO.FechaBaja) + 1 - diasAusentismos
                        ' E.g. from 01/01 to 31/03 of a leap year DateDiff gives 90, so 91 days;
                        ' one absence leaves 90. With PrestacionAguinaldo 15, Cap1 is 15 / 365 ×
                        ' 90 ≈ 3.6986 days, and at SueldoDiario 400 the Total is ≈ 1479.45.
                        prestacion = mTRABAJADOR.PrestacionAguinaldo / 365
                        importe = prestacion * DiasProp * mTRABAJADOR.SueldoDiario

                        .Item("30").Cap1 = prestacion * DiasProp
                        .Item("30").Total = importe
                    End If
                End If

                'LIQ_EXTRAORDINARIA
                Dim extra, EXE As Double
                ' The cap is 30 days of UMA_Diario or SalarioMinimoDf, less the EX30 already
                ' accumulated this year, floored at 0. mANUALES is read without a Nothing check.
                ' E.g. a 3000 cap with 2000 used leaves 1000, so a Total of 1479.45 gets Exento
                ' 1000 and Gravado 479.45.
                EXE = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                EXE = EXE - mANUALES("EX30").AcumuladoAnual
                EXE = IIf(EXE < 0, 0, EXE)
                '--------
                If .Item("30").Total > EXE And EXE > 0 Then
                    .Item("EX30").Total = EXE
                    .Item("30").Exento = EXE
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf .Item("30").Total <= EXE And EXE > 0 Then
                    .Item("EX30").Total = .Item("30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf EXE = 0 Then
                    ' With the cap used up, the whole "30" is taxable.
                    .Item("EX30").Total = 0
                    .Item("30").Exento = 0
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Prices "32" in days of pay, with no exempt/taxable split. For F05 settlements the Capturado
    ''' flag is ignored and "32".Cap3 is the daily rate in place of SueldoDiario. For other
    ''' settlements, a captured entry takes Cap1 days at SueldoDiario, or Cap2 or Cap3 as an amount.
    ''' When not captured, the settlement fields are tried in order: AntiguedadMonto,
    ''' IndemnizacionMeses at 30 days each, IndeminizacionDias, AntiguedadDias; Cap1 records the
    ''' resulting days. If all of them are zero, the entry keeps its earlier values.
    ''' </summary>
    Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS.Item("32")
                If .Capturado And Not mFINIQUITO.ClaveFiniquito = "F05" Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                ElseIf Not mFINIQUITO.ClaveFiniquito = "F05" Then

                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' A fixed amount is turned back into days: 12000 at SueldoDiario 400
                        ' stores Cap1 30.
                        .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        ' E.g. 3 months give Cap1 90 and, at SueldoDiario 400, a Total of 36000.
                        .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        .Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' For F05, Cap3 must already hold the daily rate when this runs: 90 days at a
                    ' Cap3 of 500 give 45000.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        .Total = (mFINIQUITO.IndemnizacionMeses * 30) * .Cap3
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = mFINIQUITO.IndeminizacionDias * .Cap3
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = mFINIQUITO.AntiguedadDias * .Cap3
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured Cap1 or Cap2 is taken as an amount. Otherwise the days are AntiguedadDias / 365 ×
    ''' Antiguedad × 365, which reduces to AntiguedadDias × Antiguedad: 20 and 5 give Cap1 100 and,
    ''' at SueldoDiario 400, a Total of 40000. The amount is fully taxable and is added to PGR3, not
    ''' PGR1.
    ''' </summary>
    Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mFINIQUITO As CLS_FINIQUITO)

        Try
            With mCONCEPTOS
                Dim SueldoDiario As Double = IIf(.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                If mCONCEPTOS.Item("32A").Capturado Then
                    If mCONCEPTOS.Item("32A").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap1
                    ElseIf mCONCEPTOS.Item("32A").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                    Else
                        mCONCEPTOS.Item("32A").Total = 0
                    End If
                Else
                    mCONCEPTOS.Item("32A").Cap1 = (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)
                End If

                .Item("PGR3").Total += .Item("32A").Total
                mCONCEPTOS.Item("32A").Exento = 0
                mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_32A_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Only a captured "32B" is priced, from Cap1. When it is not captured its Total stays as it
    ''' was, and no exempt or taxable split is set here.
    ''' </summary>
    Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("32B").Capturado Then
                    mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Prices "33" at a daily rate capped at twice UMA_Diario or SalarioMinimoDf, chosen by
    ''' AplicaUma. A captured Cap1 is days at that capped rate and a captured Cap2 is an amount.
    ''' When not captured, "33" is paid only when Antiguedad is 15 or more, as rate ×
    ''' PrimaAntiguedad × Antiguedad, with Cap1 recording PrimaAntiguedad. E.g. base 100 and
    ''' SueldoDiario 400 cap the rate at 200, and PrimaAntiguedad 12 with Antiguedad 16 gives 38400.
    ''' Below 15 the entry is left untouched.
    ''' </summary>
    Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mFINIQUITO As CLS_FINIQUITO)
        Try

            Dim UMA_Diario As Double = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            If mCONCEPTOS.Item("33").Capturado Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    If mTRABAJADOR.SueldoDiario > (UMA_Diario * 2) Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (UMA_Diario * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If
            Else
                If mTRABAJADOR.Antiguedad >= 15 Then
                    If mTRABAJADOR.SueldoDiario > (UMA_Diario * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (UMA_Diario * 2) * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' A captured Cap1, Cap2 or Cap3 is an amount. Otherwise the day base is DVIG, "20".Cap1,
    ''' DPEND, DIASC, DIASZ and SEPD, capped at DVenta (15 when Categoria starts with Q, else 6),
    ''' less DINCAP, DIASJ, DIASR, DIASS and DIASX, and floored at 0. Total is SueldoDiario × days ×
    ''' Porciento, where Porciento is chosen by CategoriaFactor. Any DIASF or DIASS days cancel the
    ''' amount. The result is fully taxable and not added to PGR1.
    ''' </summary>
    Function p_40_PremioPuntualidad_fin(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim EXE As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


            With mCONCEPTOS.Item("40")
                Dim Sueldo, Porciento, Dias, DiasBase As Double
                Dim DVenta As Double = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 15, 6)
                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then Porciento = gPARAMS02.PremioPuntualidadCp Else Porciento = gPARAMS02.PremioPuntualidadSp
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If


                Else
                    DiasBase = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("20").Cap1 + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DIASZ").Total + mCONCEPTOS.Item("SEPD").Total
                    ' The cap applies before the deductions, so deducted days come off the capped
                    ' figure: 16 days capped to 15, less 1 DIASR, at 400 and Porciento 0.1, give
                    ' 14 × 400 × 0.1 = 560.
                    DiasBase = IIf(DiasBase > DVenta, DVenta, DiasBase)
                    DiasBase = DiasBase - mCONCEPTOS.Item("DINCAP").Total
                    DiasBase = DiasBase - mCONCEPTOS.Item("DIASJ").Total
                    DiasBase = DiasBase - mCONCEPTOS.Item("DIASR").Total
                    DiasBase = DiasBase - mCONCEPTOS.Item("DIASS").Total
                    DiasBase = DiasBase - mCONCEPTOS.Item("DIASX").Total
                    DiasBase = IIf(DiasBase < 0, 0, DiasBase)

                    Sueldo = mTRABAJADOR.SueldoDiario * DiasBase
                    .Total = Sueldo * Porciento

                    If mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASS").Total > 0 Then .Total = 0
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad_fin : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same day count as p_40_PremioPuntualidad_fin, but prices the days at UMA_Diario or
    ''' SalarioMinimoDf (chosen by AplicaUma) instead of SueldoDiario, times PremioAsistenciaCp or
    ''' PremioAsistenciaSp by CategoriaFactor. DIASF and DIASS do not cancel it. E.g. 14 days at
    ''' base 100 and 0.1 give 140. The result is fully taxable and not added to PGR1.
    ''' </summary>
    Function p_41_PremioAsistencia_Fin(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim Sueldo, Porciento, Dias, DiasBase As Double
            Dim EXE As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            With mCONCEPTOS.Item("41")
                Dim DVenta As Double = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 15, 6)
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    DiasBase = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("20").Cap1 + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DIASZ").Total + mCONCEPTOS.Item("SEPD").Total
                    DiasBase = IIf(DiasBase > DVenta, DVenta, DiasBase)
                    DiasBase = DiasBase - mCONCEPTOS.Item("DINCAP").Total
                    DiasBase = DiasBase - mCONCEPTOS.Item("DIASJ").Total
                    DiasBase = DiasBase - mCONCEPTOS.Item("DIASR").Total
                    DiasBase = DiasBase - mCONCEPTOS.Item("DIASS").Total
                    DiasBase = DiasBase - mCONCEPTOS.Item("DIASX").Total
                    DiasBase = IIf(DiasBase < 0, 0, DiasBase)

                    Sueldo = EXE * DiasBase
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then .Total = Sueldo * gPARAMS02.PremioAsistenciaCp Else .Total = Sueldo * gPARAMS02.PremioAsistenciaSp

                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia_Fin : " & ex.Message)
        End Try
    End Function
#Region "FONDO DE AHORRO"
    ''' <summary>
    ''' A captured entry takes the first nonzero Cap. Otherwise the amount is the "54" balance from
    ''' mSALDOS plus this period's "42" amount. Either way the whole amount is exempt, and EX44 is
    ''' assigned, not added to, here. That is why p_44A_LiquidacionFondoAhorroEmpresa must run after
    ''' this method to add its own exempt share.
    ''' </summary>
    Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try


            With mCONCEPTOS.Item("44")
                If .Capturado Then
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
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If
                    ' When mSALDOS has no "54" entry, Total and Exento keep their earlier values
                    ' before "42" is added on top.
                    .Total += mCONCEPTOS.Item("42").Total               'Generar concepto 42 
                    .Exento += mCONCEPTOS.Item("42").Total              'Generar concepto 42 
                    mCONCEPTOS.Item("EX44").Total = .Exento
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies the same rules to "44A", using the "54A" balance. Its exempt amount is added to the
    ''' EX44 value p_44 left; e.g. 5200 plus 5200 gives an EX44 of 10400.
    ''' </summary>
    Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try


            With mCONCEPTOS.Item("44A")
                If .Capturado Then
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
                    mCONCEPTOS.Item("EX44").Total += .Exento

                Else
                    If mSALDOS.Item("54A") IsNot Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = mSALDOS.Item("54A").Saldo
                    End If
                    .Total += mCONCEPTOS.Item("42").Total               'Generar concepto 42 
                    .Exento += mCONCEPTOS.Item("42").Total              'Generar concepto 42 
                    mCONCEPTOS.Item("EX44").Total += .Exento

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Prices "45" against a monthly cap and mirrors its exempt part into EX49 and "49". The day
    ''' count is DNOM, DFXV, DPEND and DIASC, less the absence entries subtracted below. With zero
    ''' or negative days, nothing is written, and "45", EX49 and "49" keep their earlier values.
    ''' </summary>
    Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            ' Inside the nested With blocks, a leading dot refers to mCONCEPTOS, the innermost
            ' one; the period and worker are reached through their own variables.
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim V45, DiasDespensa, PorcDiasDespensa, _
                        ValeMes, ValeDias As Double
                        Dim DiasMes As Integer
                        'BASE
                        DiasDespensa = .Item("DNOM").Total + .Item("DFXV").Total + .Item("DPEND").Total + .Item("DIASC").Total

                        'MENOS
                        DiasDespensa -= .Item("DINCAP").Total
                        DiasDespensa -= .Item("DIASF").Total
                        DiasDespensa -= .Item("DIASJ").Total
                        DiasDespensa -= .Item("DIASM").Total
                        DiasDespensa -= .Item("DIAST").Total
                        DiasDespensa -= .Item("DIASP").Total
                        DiasDespensa -= .Item("DIASR").Total
                        DiasDespensa -= .Item("DIASS").Total
                        DiasDespensa -= .Item("DIASX").Total

                        If DiasDespensa > 0 Then
                            DiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                            ' ValeMes is 30.4 days of UMA_Diario or SalarioMinimoDf, rounded to a
                            ' whole amount: fractions above .5 go up and exactly .5 goes down. It
                            ' is then pro-rated by DiasDespensa over the calendar days of
                            ' FechaInicial's month and rounded the same way. E.g. base 101.5 gives
                            ' 3085.6 → 3086, and 15 days of a 31-day month give 1493.23 → 1493.
                            ValeMes = IIf(.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30.4
                            If ValeMes - Convert.ToDouble(Decimal.Truncate(ValeMes)) > 0.5 Then ValeMes = Decimal.Truncate(ValeMes) + 1 Else ValeMes = Decimal.Truncate(ValeMes)
                            ValeMes = ValeMes / DiasMes * DiasDespensa
                            If ValeMes - Convert.ToDouble(Decimal.Truncate(ValeMes)) > 0.5 Then ValeMes = Decimal.Truncate(ValeMes) + 1 Else ValeMes = Decimal.Truncate(ValeMes)


                            ' A captured entry, or any nonzero Cap1, is paid as Cap1, with only
                            ' the part up to ValeMes exempt: Cap1 1800 against 1493 gives Exento
                            ' 1493 and Gravado 307.
                            If .Item("45").Capturado = True Or Not .Item("45").Cap1 = 0 Then
                                .Item("45").Total = .Item("45").Cap1
                                V45 = IIf(.Item("45").Total <= ValeMes, .Item("45").Total, ValeMes)
                                .Item("45").Exento = V45
                                .Item("45").Gravado = .Item("45").Total - V45

                                .Item("EX49").Total = V45
                                .Item("49").Exento = V45
                                .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                            Else
                                'TOTAL
                                Dim ValeTotal, Porciento, PorcDiasDespensaRes As Double
                                PorcDiasDespensaRes = 0
                                .Item("45").Total = 0
                                Porciento = 0
                                ' Porciento is ValesDespensaSp when TipoTrabajador starts with S,
                                ' and ValesDespensaCp otherwise.
                                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then Porciento = gPARAMS02.ValesDespensaSp Else Porciento = gPARAMS02.ValesDespensaCp
                                'NUEVO     
                                PorcDiasDespensaRes = mTRABAJADOR.SueldoDiario * DiasDespensa * Porciento 'REGLAMENTO 79
                                ' SueldoDiario × days × Porciento is rounded the same way and then
                                ' capped at ValeMes, so in this branch the whole "45" is exempt:
                                ' 400 × 15 × 0.1 = 600 stays 600, all of it exempt.
                                If PorcDiasDespensaRes - Convert.ToDouble(Decimal.Truncate(PorcDiasDespensaRes)) > 0.5 Then PorcDiasDespensaRes = Decimal.Truncate(PorcDiasDespensaRes) + 1 Else PorcDiasDespensaRes = Decimal.Truncate(PorcDiasDespensaRes)

                                If PorcDiasDespensaRes > ValeMes Then PorcDiasDespensaRes = ValeMes

                                .Item("45").Total = PorcDiasDespensaRes
                                V45 = IIf(.Item("45").Total <= ValeMes, .Item("45").Total, ValeMes)

                                .Item("45").Exento = V45
                                .Item("45").Gravado = .Item("45").Total - V45

                                .Item("EX49").Total = V45
                                .Item("49").Exento = V45
                                .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                            End If
                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' A captured entry takes the first nonzero Cap as an amount. Otherwise the amount is the "64"
    ''' balance from mSALDOS; when that balance is absent, the entry keeps its earlier value. No
    ''' exempt or taxable split is made.
    ''' </summary>
    Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mCONCEPTOS.Item("49Y")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                ElseIf mSALDOS.Item("64") IsNot Nothing Then
                    .Total = mSALDOS.Item("64").Saldo

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured "49Z" is priced, from its first nonzero Cap; otherwise it keeps its earlier
    ''' value.
    ''' </summary>
    Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("49Z")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured entry takes Cap1. Otherwise "818" is paid only when the annual "60" accumulation
    ''' is nonzero, because that number is tested as a Boolean. The amount is three times
    ''' SueldoDiario, capped at 350: SueldoDiario 100 gives 300, and 200 gives 350.
    ''' </summary>
    Function p_818_UNIFORME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim T As CLS_TRABAJADORc = mTRABAJADOR
        Try
            With C
                If .Item("818").Capturado Then
                    .Item("818").Total = .Item("818").Cap1
                Else
                    If mANUALES("60").AcumuladoAnual Then .Item("818").Total = IIf(T.SueldoDiario * 3 < 350, T.SueldoDiario * 3, 350)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_818_UNIFORME_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes a projected monthly tax; ProcesarCalculoFiniquito calls
    ''' d_51_ISPT_ProyectaSUBSMen_FIN instead. The days used are DVIG + DVAC + DPEND. On the last
    ''' period of the month, the income is the month's accumulated PGR1 plus this PGR1. Otherwise
    ''' PGR1 is divided by the days and scaled to DiasProyecta. A nonzero PGR1 Cap replaces PGR1 and
    ''' always uses the scaled form.
    ''' </summary>
    Overridable Function d_51_ISPT_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        'FINIQUITOS
        Dim mT As CLS_TRABAJADORc = mTRABAJADOR
        Try
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim S As CLS_PERIODO = mPERIODO
            Dim A As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim lim, cf, perc, basegrav, impdet As Double
            Dim DiasProyecta As Double
            Dim DiasTotalMesFinTrab, DiasTotalMesFinTrabAcu, IngAcu, IngMes As Double

            With S
                DiasProyecta = gPARAMS02.DiasProyecta
                DiasTotalMesFinTrab = C.Item("DVIG").Total + C.Item("DVAC").Total + C.Item("DPEND").Total
                DiasTotalMesFinTrabAcu = A.Item("DVIG").AcumuladoMensual + A.Item("DVAC").AcumuladoMensual + A.Item("DPEND").AcumuladoMensual

                'Aqui revisar para ultimo mes el respectivo a esta situacion
                If .IsMesFin Then
                    IngMes = A.Item("PGR1").AcumuladoMensual + C.Item("PGR1").Total
                Else
                    ' With zero days the scaling is skipped and IngMes stays 0.
                    If DiasTotalMesFinTrab > 0 Then
                        IngMes = (C.Item("PGR1").Total / DiasTotalMesFinTrab) * DiasProyecta
                    Else
                        IngMes = 0
                    End If
                End If

                '/////////
                If C.Item("PGR1").Cap1 <> 0 Then
                    C.Item("PGR1").Total = C.Item("PGR1").Cap1
                    IngMes = (C.Item("PGR1").Total / DiasTotalMesFinTrab) * DiasProyecta

                ElseIf C.Item("PGR1").Cap2 <> 0 Then
                    C.Item("PGR1").Total = C.Item("PGR1").Cap2
                    IngMes = (C.Item("PGR1").Total / DiasTotalMesFinTrab) * DiasProyecta

                ElseIf C.Item("PGR1").Cap3 <> 0 Then
                    C.Item("PGR1").Total = C.Item("PGR1").Cap3
                    IngMes = (C.Item("PGR1").Total / DiasTotalMesFinTrab) * DiasProyecta
                End If

                Dim TablaISR As CLS_TABLAS_IMPUESTOS
                Dim TablaSUBS As CLS_TABLAS_IMPUESTOS
                Dim TablaCRE As CLS_TABLAS_IMPUESTOS

                TablaISR = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(IngMes)
                TablaSUBS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(IngMes)
                TablaCRE = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(IngMes)

                ' The tax is (IngMes − LimiteInferior) × Excedente% + CuotaFija, then pro-rated
                ' back to the days worked. E.g. IngMes 10000, a limit of 8000, 20% and a fixed 600
                ' give 1000; with DiasProyecta 30.4 and 15 days, IMP1 is ≈ 493.42.
                lim = TablaISR.LimiteInferior
                cf = TablaISR.CuotaFija
                perc = TablaISR.Excedente / 100
                basegrav = IngMes - lim
                impdet = basegrav * perc
                impdet = impdet + cf

                C.Item("IMP1").Total = (impdet / DiasProyecta) * DiasTotalMesFinTrab

                If C.Item("IMP1").Capturado Then
                    C.Item("IMP1").Total = C.Item("IMP1").Cap1
                End If

                ' SUBS is zeroed. The credit is TablaCRE.CuotaFija, pro-rated the same way, and a
                ' captured CRED.Cap1 replaces it.
                C.Item("SUBS").Total = 0
                Dim CRE As Double = TablaCRE.CuotaFija
                C.Item("CRED").Total = (CRE / DiasProyecta) * DiasTotalMesFinTrab

                If C.Item("CRED").Capturado Then
                    C.Item("CRED").Total = C.Item("CRED").Cap1
                End If

                ' A positive net goes to "51". A negative net is stored as it is, still negative,
                ' in "51A"; e.g. IMP1 493.42 and CRED 600 give a "51A" of −106.58.
                Dim ISPT As Double
                ISPT = C.Item("IMP1").Total - C.Item("CRED").Total
                If ISPT > 0 Then
                    C.Item("51").Total = ISPT
                    C.Item("51A").Total = 0
                Else
                    C.Item("51").Total = 0
                    C.Item("51A").Total = ISPT
                End If


                ' Captured "51" and "51A" values are applied last, so they replace the amounts
                ' computed from the tables.
                If C.Item("51").Capturado Then C.Item("51").Total = C.Item("51").Cap1
                If C.Item("51A").Capturado Then C.Item("51A").Total = C.Item("51A").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_FIN_ (" & mT.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Entry point for the settlement tax used by ProcesarCalculoFiniquito.
    ''' CalculaISRFiniquitoIncisoC does all the work with the settlement's AplicaPagoSubs flag; this
    ''' method only labels the error message.
    ''' </summary>
    Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal AplicaPagoSubs As Boolean)
        'CALCULADO METODO MARZO 2020 
        Try
            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the "52" contribution from the newest rate row in MOD_TABLAS.dbPORCIMSS dated up to
    ''' now. A captured "52" simply takes Cap1. Otherwise each branch is a percentage rate × a daily
    ''' base × its own day count, and the branches are summed. A worker at or below SalarioMinimoDf
    ''' gets "52" = 0, with the sum put in PCOSM instead. Any other worker gets the sum in "52", and
    ''' "52A" is zeroed.
    ''' </summary>
    Function d_52_Imss_fin(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim f As CLS_CONCEPTO
        Dim T As CLS_TRABAJADORc
        Dim C, A As CLS_COLLECTION_CONCEPTOS
        Dim rwIMSS() As DataRow
        Dim rw As DataRow
        Dim Sueldo, SueldoGen, SueldoPat, SueldoCv, SueldoIp, SueldoIv As Double
        Dim SUBST, IVST As Integer
        Dim IessIP, IessIV As Double
        Dim DiasMesCesantia As Double
        Dim DiasAUS_Tope As Double

        Try
            C = mCONCEPTOS : T = mTRABAJADOR
            A = mANUALES
            Dim SalMin As Double = IIf(C.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim Uma As Double = IIf(C.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim diasImss As Double

            DiasMesCesantia = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            Dim DiasAUS_Acum As Double = A.Item("DAUS").AcumuladoMensual - A.Item("DIASP").AcumuladoMensual
            DiasAUS_Acum -= (A.Item("DIASM").AcumuladoMensual + A.Item("DIAST").AcumuladoMensual)
            If DiasAUS_Tope >= 7 Then DiasAUS_Acum -= 7 Else DiasAUS_Acum = 0
            Dim DiasAUS As Double = C.Item("DAUS").Total
            Dim DiasPagoConfianza As Double = DiasAUS_Acum + DiasAUS
            DiasPagoConfianza = IIf(DiasPagoConfianza < 0, 0, DiasPagoConfianza)
            DiasPagoConfianza = 0
            '---------------------------------------------
            Dim DiasTotalBase As Double = C.Item("DNOM").Total + C.Item("DPEND").Total + C.Item("DIASC").Total + C.Item("SEPD").Total + C.Item("DFXV").Total + C.Item("DPXP").Total + C.Item("DIASZ").Total
            Dim PagoConfianza As Boolean = DiasMesCesantia = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(T.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza
            f = C("52")


            ' The first three day counts are DiasTotalBase (DNOM, DPEND, DIASC, SEPD, DFXV, DPXP
            ' and DIASZ) less DINCAP, DIASM and DIAST. DiasIP and DiasIV also take off this
            ' period's DAUS.
            Dim DiasCar As Double = (DiasTotalBase - (C.Item("DINCAP").Total + C.Item("DIASM").Total + C.Item("DIAST").Total))
            Dim DiasSub_EMG As Double = (DiasTotalBase - (C.Item("DINCAP").Total + C.Item("DIASM").Total + C.Item("DIAST").Total))
            Dim DiasEyM As Double = (DiasTotalBase - (C.Item("DINCAP").Total + C.Item("DIASM").Total + C.Item("DIAST").Total))
            Dim DiasIP As Double = (DiasTotalBase - DiasAUS - (C.Item("DINCAP").Total + C.Item("DIASM").Total + C.Item("DIAST").Total))
            Dim DiasIV As Double = (DiasTotalBase - DiasAUS - (C.Item("DINCAP").Total + C.Item("DIASM").Total + C.Item("DIAST").Total))
            If f.Capturado Then
                f.Total = f.Cap1
            Else
                Dim SueldoImss As Double = T.SueldoIntegrado
                ' Sorting by FECHA descending makes rwIMSS(0) the latest rate set. Null columns
                ' read as 0, and with no row every rate and ceiling stays 0, which makes every
                ' branch 0.
                rwIMSS = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                If rwIMSS.Length > 0 Then
                    rw = rwIMSS(0)
                    ' The mapping crosses names: ivt feeds SueldoIp and cvt feeds SueldoIv, while
                    ' cvst and ivst become the ceilings SUBST and IVST, which are multiples of
                    ' Uma.
                    SueldoPat = IIf(Not IsDBNull(rw("cpt")), rw("cpt"), 0)
                    SueldoGen = IIf(Not IsDBNull(rw("pdt")), rw("pdt"), 0)
                    SueldoCv = IIf(Not IsDBNull(rw("crpt")), rw("crpt"), 0)
                    SueldoIp = IIf(Not IsDBNull(rw("ivt")), rw("ivt"), 0)
                    SueldoIv = IIf(Not IsDBNull(rw("cvt")), rw("cvt"), 0)

                    SUBST = IIf(Not IsDBNull(rw("cvst")), rw("cvst"), 0)
                    IVST = IIf(Not IsDBNull(rw("ivst")), rw("ivst"), 0)
                End If

                ' Only the part of SueldoIntegrado above three times Uma is charged, floored at 0:
                ' 500 with Uma 100 leaves 200, which at a 1% rate over 15 days gives 30.
                Dim IssCar As Double = (SueldoImss - (Uma * 3)) * (SueldoPat / 100) * DiasCar
                If IssCar < 0 Then IssCar = 0

                Dim IssSub_EMG As Double = SueldoImss * (SueldoGen / 100) * DiasSub_EMG
                Dim IssEyM As Double = SueldoImss * (SueldoCv / 100) * DiasEyM


                ' IessIP uses SueldoIntegrado capped at IVST × Uma, and IessIV the same capped at
                ' SUBST × Uma; with a ceiling of 25 and Uma 100, the base is at most 2500.
                If T.SueldoIntegrado >= (IVST * Uma) Then
                    IessIP = (Uma * IVST) * (SueldoIp / 100) * DiasIP
                Else
                    IessIP = (T.SueldoIntegrado) * (SueldoIp / 100) * DiasIP
                End If
                If T.SueldoIntegrado >= (SUBST * Uma) Then
                    IessIV = (Uma * SUBST) * (SueldoIv / 100) * DiasIV
                Else
                    IessIV = (T.SueldoIntegrado) * (SueldoIv / 100) * DiasIV
                End If

                If IssCar < 0 Then IssCar = 0

                If T.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    C("52").Total = 0
                    C("PCOSM").Total = (IssCar + IssSub_EMG + IssEyM + IessIP + IessIV)
                Else

                    C("52").Total = (IssCar + IssSub_EMG + IssEyM + IessIP + IessIV)
                    C("52A").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_52_Imss_fin : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors the "45" amount into "53" unless "53" is captured, so it must run after
    ''' p_45_ValesDespensa_FIN.
    ''' </summary>
    Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured entry takes the first nonzero Cap. Otherwise the amount is the "54" and "54A"
    ''' balances, plus "42" counted twice, less what "54B" has already accumulated this year: 5000 +
    ''' 5000 + 2 × 200 − 1000 = 9400.
    ''' </summary>
    Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                          ByVal mPERIODO As CLS_PERIODO, _
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim DevFA_Acu As Double = mANUALES.Item("54B").AcumuladoAnual
            With mCONCEPTOS.Item("54B")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                ElseIf mSALDOS.Item("54") IsNot Nothing Then
                    .Total = mSALDOS.Item("54").Saldo + mSALDOS.Item("54A").Saldo + (mCONCEPTOS.Item("42").Total * 2) - DevFA_Acu
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured entry takes the first nonzero Cap. When not captured, nothing is charged if
    ''' Tipo_mov_infonavit is 1. For TipoCredito 1 to 4, a day count is built and priced according
    ''' to the credit type. Any other TipoCredito leaves "56" unchanged.
    ''' </summary>
    Function d_56_CreditoInfonavit_fin(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim c56 As CLS_CONCEPTO
        Dim P As CLS_PERIODO
        Dim T As CLS_TRABAJADORc
        Dim DiasBimestre, Dias, DiasPeriodo, Importe As Double
        Dim Porc As Double
        Dim DPF As Double

        Try
            P = mPERIODO
            T = mTRABAJADOR
            ' DiasBimestre holds the calendar days of FechaInicial's month and is the divisor for
            ' TipoCredito 2.
            DiasBimestre = DateTime.DaysInMonth(P.FechaInicial.Year, P.FechaInicial.Month)
            c56 = mCONCEPTOS.Item("56")

            If c56.Capturado Then
                If c56.Cap1 <> 0 Then
                    c56.Total = c56.Cap1
                ElseIf c56.Cap2 <> 0 Then
                    c56.Total = c56.Cap2
                ElseIf c56.Cap3 <> 0 Then
                    c56.Total = c56.Cap3
                Else
                    c56.Total = 0
                End If
            Else
                If Not mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then

                        If mTRABAJADOR.InfonavitProporcional Then
                            Dim l As Double = 0D
                            ' Proportional mode starts from DiasCalculoInfonavit plus DFXV. It
                            ' subtracts one day for each gdtFALTAS row of types F, O, P, R or S
                            ' and each gdtINCAPACIDADES row of types I, M or T between
                            ' FechaIniciaCredito and FechaFinal, floored at 0. E.g. 15 + 0 days
                            ' with 2 rows give 13.
                            DiasPeriodo = (mTRABAJADOR.DiasCalculoInfonavit + mCONCEPTOS("DFXV").Total)
                            Dim f As String
                            f = "(cve146='" & T.Clave.Trim & "') and (fha194>='" & Format(T.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(P.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            Dim r() As DataRow = gdtFALTAS.Select(f)
                            l += r.Length
                            f = "(CLAVE_TRABAJADOR='" & T.Clave.Trim & "') and (FECHA>='" & Format(T.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(P.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            Dim ri() As DataRow = gdtINCAPACIDADES.Select(f)
                            l += ri.Length

                            DiasPeriodo = DiasPeriodo - l
                            If DiasPeriodo <= 0 Then DiasPeriodo = 0

                        Else
                            ' Otherwise the days are the period's paid-day entries plus "20".Cap1,
                            ' less DAUS and DINCAP.
                            DiasPeriodo = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DFXV").Total + mCONCEPTOS.Item("20").Cap1
                            DiasPeriodo = DiasPeriodo - mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DINCAP").Total
                        End If
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then

                            'Validacion para usar tabla de desglose Vs tabla actual
                            'SI EL CREDITO ES MENOR A 1998
                            Dim DiasVsalMin As Double
                            Dim SDImssDTA As Double
                            Dim TDE, NV As Double
                            Dim rwd As DataRow()
                            ' Credits granted on or before the cutoff get their percentage from
                            ' gdtDESCUENTOsINFONAVIT. TDE is SueldoIntegrado as a multiple of the
                            ' base, and the row whose range contains TDE is chosen. A ValorCredito
                            ' of 20, 25 or 30 selects the matching column, and any other value is
                            ' used directly. With no matching row, NV stays 0.
                            If T.FechaOtorgamiento <= CDate("30/1/1998") Then
                                DiasVsalMin = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                TDE = T.SueldoIntegrado / DiasVsalMin
                                rwd = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & TDE & " AND Rango_superior >= " & TDE)
                                If rwd.Length > 0 Then
                                    If mTRABAJADOR.ValorCredito = 20 Then
                                        NV = rwd(0)("20%")
                                    ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                        NV = rwd(0)("25%")
                                    ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                        NV = rwd(0)("30%")
                                    Else
                                        NV = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                NV = mTRABAJADOR.ValorCredito
                            End If

                            ' NV is a percentage of SueldoIntegrado over the days: 20 × 500 × 15 /
                            ' 100 = 1500.
                            c56.Total = NV * (mTRABAJADOR.SueldoIntegrado * DiasPeriodo) / 100
                            SDImssDTA = mTRABAJADOR.SueldoIntegrado
                            DPF = NV / 100

                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' TipoCredito 2 spreads ValorCredito over the days of the month: 3000
                            ' / 30 × 15 = 1500.
                            If DiasBimestre > 0 Then c56.Total = (mTRABAJADOR.ValorCredito / DiasBimestre) * DiasPeriodo Else c56.Total = 0
                            DPF = mTRABAJADOR.ValorCredito / 30
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            Dim UMA_Diario As Double = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' TipoCredito 3 takes twice ValorCredito times the base, over
                            ' P.Dias_Bim days: base 100 and 25 give 5000, and over 61 days with 15
                            ' paid days the charge is ≈ 1229.51.
                            c56.Total = ((UMA_Diario * mTRABAJADOR.ValorCredito * 2) / P.Dias_Bim) * DiasPeriodo
                            DPF = UMA_Diario * mTRABAJADOR.ValorCredito / 30
                        End If
                    End If
                Else
                    c56.Total = 0
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_56_CreditoInfonavit_fin : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total is reset first, so only the paths below set it. A captured entry takes Cap1. Otherwise
    ''' the days are DVIG, "20".Cap1, DPEND, DIASC and DIASZ, capped at DVenta, less DINCAP, DFXV,
    ''' DIASM and DIAST, and are stored in Cap2. The charge is Alimentos × days when
    ''' DescuentoComedor is on and the worker's uso_comedor in gdtDATOsEXTRAS does not start with N;
    ''' a missing row or a null value counts as not N. E.g. 12 days at 20 give 240.
    ''' </summary>
    Function d_59_COMEDOREMPLEADOS_Fin(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim SM As Double = IIf(.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim DVenta As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 15, 6)
                Dim DAlimentos As Integer
                Dim DA As String
                Dim rwx() As DataRow
                Dim NumDias As Integer
                .Item("59").Total = 0
                If .Item("59").Capturado Then
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    Else
                        .Item("59").Total = 0
                    End If
                Else
                    NumDias = .Item("DVIG").Total + mCONCEPTOS("20").Cap1 + .Item("DPEND").Total + .Item("DIASC").Total + .Item("DIASZ").Total
                    NumDias = IIf(NumDias > DVenta, DVenta, NumDias)
                    NumDias = NumDias - (.Item("DINCAP").Total + .Item("DFXV").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                    .Item("59").Cap2 = NumDias
                    DA = ""
                    rwx = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "'")
                    If rwx.Length > 0 Then DA = IIf(Not IsDBNull(rwx(0).Item("uso_comedor")), rwx(0).Item("uso_comedor"), "")
                    If gPARAMS02.DescuentoComedor And Mid(DA.Trim.ToUpper, 1, 1) <> "N" Then
                        .Item("59").Total = (gPARAMS02.Alimentos) * NumDias
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_Fin : " & ex.Message)
        End Try
    End Function

#Region "C O N C E P T O S     D E   C O N T R O L"
    Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO
            Dim DiasIncap As Integer = 0
            With C
                If .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim f As String : Dim i As Date : Dim f1 As Date
                        ' In this one-line If, both assignments after Then belong to the "A" case,
                        ' and both after Else belong to the other case.
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then i = P.FechaCorteInicial : f1 = P.FechaCorteFinal Else i = P.FechaInicial : f1 = P.FechaFinal
                        If T.FechaUltimoMov >= i And T.FechaUltimoMov <= f1 Then i = T.FechaUltimoMov
                        'Buscamos las faltas
                        f = "(cve146='" & T.Clave.Trim & "') and (fha194>='" & Format(i, "dd/MM/yyyy") & "' and fha194<='" & Format(f1, "dd/MM/yyyy") & "') and (tipo ='I')"
                        Dim r() As DataRow = gdtFALTAS.Select(f)
                        DiasIncap = r.Length
                        ' INCAPACIDADES DE 6 SE PONEN EN 7
                        If Mid(P.Categoria.Trim, 1, 1) = "S" And DiasIncap >= 6 Then DiasIncap = 7
                        .Item("DINCAP").Cap1 = DiasIncap
                        .Item("DINCAP").Total = DiasIncap
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' ProcesarCalculoFiniquito calls c_DVIG_DiasTrabajados rather than this method. A captured
    ''' entry or a nonzero Cap1 wins. Otherwise DVIG is DiasTrabajados less DVAC. The exception is
    ''' when PagoConfianza is on, TipoTrabajador is not SA, the period ends the month, P.Dias is at
    ''' least 15 and more than 15 days were worked: then DVIG is 15 less DVAC. E.g. 16 days worked
    ''' and 3 of vacation give 12. Negative results become 0.
    ''' </summary>
    Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mT As CLS_TRABAJADORc
        Try
            mT = mTRABAJADOR
            Dim mP As CLS_PERIODO = mPERIODO
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With C
                If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then

                    .Item("DVIG").Total = .Item("DVIG").Cap1

                Else
                    'SI APLICA P. CONFIANZA Y EL TIPO DE TRABAJADOR ES SINDICALIZADO 
                    If gPARAMS02.PagoConfianza Then
                        If mT.TipoTrabajador.Trim <> "SA" And mP.IsMesFin Then ' APLICA PARA DIAS DEL MES COMPLETO Y ES ULTIMO PERIODO 
                            If mP.Dias >= 15 And mT.DiasTrabajados > 15 Then
                                .Item("DVIG").Total = 15 - .Item("DVAC").Total
                            Else
                                .Item("DVIG").Total = mT.DiasTrabajados - .Item("DVAC").Total
                            End If
                        Else
                            .Item("DVIG").Total = mT.DiasTrabajados - .Item("DVAC").Total
                        End If
                    Else
                        .Item("DVIG").Total = mT.DiasTrabajados - .Item("DVAC").Total
                    End If
                End If

                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0

            End With

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mT.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' ProcesarCalculoFiniquito calls c_DAUS_DiasDeAusentismos rather than this method. Absences of
    ''' types F, I, O, P, R, S and PE between FechaCorteInicial and FechaCorteFinal are counted one
    ''' per row into DAUS and taken off DVIG, floored at 0. With no absence table, DAUS is 0. DVIG
    ''' must already be set; e.g. 15 less 2 absences leaves 13.
    ''' </summary>
    Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO
            Dim Mes As Integer = CInt(P.FechaCorteFinal.Month.ToString) - 1
            Dim Anio As Integer = P.FechaCorteFinal.Year.ToString
            If Mes <= 0 Then Mes = 12 : Anio = Anio - 1

            Dim fci As Date = "23/" & Mes & "/" & Anio
            Dim fcf As Date = "22/" & P.FechaCorteFinal.Month.ToString & "/" & P.FechaCorteFinal.Year.ToString

            Dim tbl = T.GetAusentismos()
            Dim tf As String
            Dim f1 As Integer
            If tbl IsNot Nothing Then
                tf = "(fecha_ausentismo>=#" & Format(P.FechaCorteInicial, "MM/dd/yyyy") & "#) " & _
                   "AND (fecha_ausentismo<=#" & Format(P.FechaCorteFinal, "MM/dd/yyyy") & "#) " & _
                   "AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                f1 = tbl.Select(tf).Length
            End If

            With C
                'SE AGRUPO EN EL DIAS AUSENTISMO LAS SUSPENSIONES IMSS VACACIONES 
                .Item("DAUS").Total = 0
                .Item("DAUS").Total = f1
                .Item("DVIG").Total -= .Item("DAUS").Total
                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0

            End With

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rounds the net pay to whole units and books the difference in REDO. REDO is then folded into
    ''' DEDU so that PERC − DEDU equals the rounded TOTA. E.g. a net of 1234.56 gives TOTA 1235 and
    ''' REDO −0.44, which lowers DEDU by 0.44. Math.Round here rounds halves to even, so a net of
    ''' 1234.5 gives 1234.
    ''' </summary>
    Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                       ByVal mPERIODO As CLS_PERIODO, _
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                Dim TOTA As Double = Math.Round(.Item("TOTA").Total, 0)
                Dim REDO As Double = .Item("TOTA").Total - TOTA
                REDO = Math.Round(REDO, 2)
                .Item("REDO").Total = REDO
                .Item("TOTA").Total = TOTA
                .Item("DEDU").Total += .Item("REDO").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Wrapper only: EXENTOS_INDEMNIZACION_G_ does the work on the collection, and this method just
    ''' labels the error message.
    ''' </summary>
    Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function
#End Region


#End Region

#Region "Metodos Calculo Reestructurado"
    ''' <summary>
    ''' Runs the whole settlement calculation in a fixed order on the shared collections. The
    ''' day-count entries come first because later steps such as p_40, p_45, d_52 and d_59 read
    ''' them. Earnings follow, then the percepciones step with the "F" mode flag, the totals, taxes
    ''' and deductions, provisions, and the final PERC/DEDU/CHEQ steps. The steps defined in this
    ''' class trap their own errors, so the run continues past a failing step; this Try catches only
    ''' what escapes from the calls.
    ''' </summary>
    Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mFINIQUITO As CLS_FINIQUITO, _
                           ByVal LiqPrestamos As Boolean)
        Try


            'DIAS CONTROL
            c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'DIAS GROUPWISE
            c_DIASJ_DiasFaltaJustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' DINCAP is filled early here, and c_DINCAP_DiasIncapacidad runs again after DVIG and
            ' DNOM, this time with the annual, balance and extra-time collections.
            c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DINCAP_DiasIncapacidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '#PERCEPCIONES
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
            p_02J_DESCANSO_X_VAC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            P_02K_PERMISOS_AL_50(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02L_FaltaJust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02M_DiasPagadosMas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04A_DESPENSA_CONTRATO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' p_05 runs after the day-count entries and sets DPEND.Total, which p_40, p_41, p_45,
            ' d_52 and d_59 read later.
            p_05_DiasPendientesFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            P_05A_DESC_FESTIVO_VAC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            P_05B_DEVOLUCION_DIAS(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


            p_06_IncentivoProductividad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_07_PremioEficiencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_09_HorasNoTrabajadas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

            p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            P_12A_BONOS_EJECT_2006(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            P_15A_TRANSPORTE(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            P_16C_CAMAS_EXTRAS(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            P_16D_TURNO_SENCILLO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


            P_17A_DESC_FECT_X_VAC_SDO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' p_20A must come before p_21_PRIMA_VACACIONAL_FIN_, which reprices "21" from
            ' "20A".Cap1 and replaces the "21" split that p_20A made.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO, mANUALES)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20C_VACACIONSEPTIMODIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)

            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23A_SEGURO_DE_VIDA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_25_VACACIONES_NO_DISPONIBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_26_RembolsoResponsabilidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29A_DIF_DE_SALARIO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


            ''CONCEPTOS DE PERCEPCION EXT.
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_31A_GRATIFICACION_ESPECIAL(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' "32" reads its daily rate from "32".Cap3 for F05 settlements, so any captured rate
            ' must already be in the collection at this point.
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_35_PROPINAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Runs after "32", "32A", "32B", "33" and "35" have been priced in this sequence.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_40_PremioPuntualidad_fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_40A_DESPENSA_C_MONTO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia_Fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' p_44 assigns EX44 and p_44A adds to it, so these two calls must stay in this order.
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            ' "45" must be final here, because d_53_VALES_DESPENSA_FIN later copies its Total into
            ' "53".
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_47_REMBOLSO_GAS_MEDI(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_48_INDEM_X_RIESGO_ENFE(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)


            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_57A_FONACOT2(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_818_UNIFORME_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            '''''''''''''''''''''''''''''''''''''''''''''''''''''
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS) ' para percepcion gravada 
            ' fnAplicaPercepciones is wrapped by a p_890Z_AJUSTE_ call before and after it, and
            ' receives the "F" mode flag like p_01_Sueldo.
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS) ' para percepcion gravada 

            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' c_PGR1_PERCEPCION_GRAVADA_ runs before the tax step, which reads PGR1.
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            ' The tax step takes AplicaPagoSubs from the settlement record rather than from the
            ' worker or period.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_Imss_fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


            d_53A_CUOTA_SIND_EXTRAORD(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_53B_C_SINDICAL_ORDINARIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            d_53C_CUOTASINDPRODEFUNCION(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_55A_PENSION_ALIMENTICIA2(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' d_56A_AJUSTE_INFONAVIT_ and d_56C_ComplementoInfonavit run right after the "56"
            ' charge is set.
            d_56_CreditoInfonavit_fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58B_CUOTA_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_59_COMEDOREMPLEADOS_Fin(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65A_Descuento_Tintoreria_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_65B_Retroactivo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65C_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65F_ReposicionTarjeta_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            d_67B_DEUDORES_DIVERSOS2(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_69_NotasConsumo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_73_CuotaEMME_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            ' PERC is rebuilt and DEDU computed after every deduction has been set, and then
            ' c_CHEQ_NOMINA_ELECTRONICA_ runs.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub


#End Region


End Class
