' Computes the concepts of an employee settlement: day counters, perceptions such as overtime,
' Sunday premium, proportional vacations, year-end bonus, severance and savings-fund payouts, and
' deductions such as union dues and housing insurance. ProcesarCalculoFiniquito drives the run in
' a fixed order: day counters first, then perception formulas, then the PERC, EXEN and PGR1
' summaries, then ISR and the other deductions, provisions and final totals, so each formula finds
' the codes it reads already filled in. The formulas share state only through the concept
' collection, the gPARAMS02 parameters and the shared tables gdtFALTAS, gdtINCAPACIDADES and
' gdtVACACIONESSALDOS. Several formulas add into PGR1, EXEN or EX44 with +=, so calling one twice
' in a run adds its amount twice. Each formula catches its own exceptions and shows a message box,
' so the run goes on; only ProcesarCalculoFiniquito rethrows.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.DATA
Imports System.Windows.Forms


''' <summary>
''' Settlement formulas built on CLS_TALVITIA. Each routine reads and writes concepts by code in the
''' shared collection, using Total, Exento and Gravado. PGR1 gathers taxable amounts and EXEN
''' gathers exempt ones. Cap1 to Cap3 and Capturado hold manual input, which usually replaces the
''' computed value. The functions return nothing the callers use; all results live in the
''' collection.
''' </summary>
Public Class CLS_TALVITIA_fin
    Inherits CLS_TALVITIA

    Private OPERACION As String

    ''' <summary>
    ''' Sets DVIG, the days worked, from capture or from the worker's DiasTrabajados less the
    ''' vacation days already stored in DVAC, so DVAC must hold its final value before this runs.
    ''' The result is floored at zero, so more vacation days than days worked yield 0 rather than a
    ''' negative count.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CNCPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Because the test uses Or, a nonzero Cap1 wins even when Capturado is False, and a
            ' capture with Capturado True and Cap1 zero forces DVIG to zero.
            If CNCPTOS("DVIG").Cap1 <> 0 Or CNCPTOS("DVIG").Capturado Then
                CNCPTOS("DVIG").Total = CNCPTOS("DVIG").Cap1
            Else
                'Calcula dias trabajados = Dias trabajados - Dias de vacaciones
                If gPARAMS02.PagoConfianza Then
                    ' Not applies to the comparison alone, so the 15-day rule needs a worker type
                    ' other than SA and a period flagged as month end. In every other case, and
                    ' whenever PagoConfianza is off, the worker's full DiasTrabajados is used.
                    If Not TRABAJADOR.TipoTrabajador.Trim() = "SA" And PERIODO.IsMesFin Then
                        If PERIODO.Dias >= 15 Then
                            ' With a period of 15 or more days, a worker with more than 15 days
                            ' worked is paid 15 less vacation: 16 days worked and DVAC 3 give 12,
                            ' while 14 days worked and DVAC 3 give 11 through the next branch.
                            If TRABAJADOR.DiasTrabajados > 15 Then
                                CNCPTOS("DVIG").Total = 15 - CNCPTOS("DVAC").Total
                            Else
                                CNCPTOS("DVIG").Total = TRABAJADOR.DiasTrabajados - CNCPTOS("DVAC").Total
                            End If
                        Else
                            CNCPTOS("DVIG").Total = TRABAJADOR.DiasTrabajados - CNCPTOS("DVAC").Total
                        End If
                    Else
                        CNCPTOS("DVIG").Total = TRABAJADOR.DiasTrabajados - CNCPTOS("DVAC").Total
                    End If
                Else
                    CNCPTOS("DVIG").Total = TRABAJADOR.DiasTrabajados - CNCPTOS("DVAC").Total
                End If
            End If
            If CNCPTOS("DVIG").Total < 0 Then CNCPTOS("DVIG").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the absence records of types F, I, O, P, R, S and PE dated between the period's cut
    ''' dates, both ends included, stores the count in DAUS and subtracts it from DVIG, flooring
    ''' DVIG at zero. It therefore needs DVIG already computed, and a second call would subtract the
    ''' same days again.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            ' Takes the month before the cut end; January gives 0, which the next block turns into
            ' December of the previous year.
            Dim MES_ACTUAL As Integer = CInt(PERIODO.FechaCorteFinal.Month.ToString()) - 1
            Dim ANIO_ACTUAL As Integer = PERIODO.FechaCorteFinal.Year.ToString()
            If MES_ACTUAL <= 0 Then
                MES_ACTUAL = 12
                ANIO_ACTUAL = ANIO_ACTUAL - 1
            End If
            ' CDate reads these day-first strings with the current culture's date settings.
            Dim DIA_INI_AUSEN As Date = CDate("23" & "/" & MES_ACTUAL & "/" & ANIO_ACTUAL)
            Dim DIA_FIN_AUSEN As Date = CDate("22" & "/" & PERIODO.FechaCorteFinal.Month.ToString() & "/" & PERIODO.FechaCorteFinal.Year.ToString())
            Dim dtAUSENTISMOS As DataTable = TRABAJADOR.GetAusentismos()
            Dim Condicion As String
            Dim i As Integer
            Dim DIAS_AUSENTISMO As Integer
            If dtAUSENTISMOS IsNot Nothing Then
                ' DataTable.Select expects date literals between # signs in month/day/year order,
                ' which the Format calls produce regardless of culture. Each matching row counts
                ' as one day, so two records on the same date count twice.
                Condicion = "(fecha_ausentismo>=#" & Format(PERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(PERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                i = dtAUSENTISMOS.Select(Condicion).Length
                DIAS_AUSENTISMO = i
            End If
            ' DIAS_AUSENTISMO keeps its Integer default of 0 when the worker has no absence table,
            ' so DAUS becomes 0 and DVIG is left as it was.
            CONCEPTOS("DAUS").Total = 0
            CONCEPTOS("DAUS").Total = DIAS_AUSENTISMO
            With CONCEPTOS("DVIG")
                .Total -= CONCEPTOS("DAUS").Total
                If CONCEPTOS("DVIG").Total < 0 Then CONCEPTOS("DVIG").Total = 0
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets the net pay TOTA to PERC minus DEDU rounded to whole units and books the rounding
    ''' difference as REDO, which is then added to DEDU so that PERC minus DEDU still equals TOTA.
    ''' For PERC 1000.60 and DEDU 200: TOTA 800.60 rounds to 801, REDO is -0.40, DEDU becomes
    ''' 199.60, and 1000.60 - 199.60 = 801.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            CONCEPTOS("TOTA").Total = CONCEPTOS("PERC").Total - CONCEPTOS("DEDU").Total

            'Redondeo de Cantidades
            Dim _total As Double = Math.Round(CONCEPTOS("TOTA").Total, 0)
            ' _redo is the part dropped by the rounding, unrounded total minus rounded total:
            ' 800.60 - 801 = -0.40. Math.Round without a mode rounds halves to even, so 800.5
            ' gives 800 and 801.5 gives 802, making REDO +0.5 or -0.5 in those cases.
            Dim _redo As Double = CONCEPTOS("TOTA").Total - _total
            ' Rounding to two decimals trims the floating-point residue of the subtraction down to
            ' cents.
            _redo = CDbl(Math.Round(_redo, 2))
            CONCEPTOS("REDO").Total = _redo
            CONCEPTOS("TOTA").Total = _total
            ' DEDU is adjusted last, after TOTA was taken from the unadjusted DEDU, so the
            ' adjustment only restores PERC - DEDU = TOTA.
            CONCEPTOS("DEDU").Total += CONCEPTOS("REDO").Total

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Wraps the inherited EXENTOS_INDEMNIZACION_G_ so that its failures show as a message box
    ''' naming this formula; ProcesarCalculoFiniquito calls it after the severance concepts 32, 32A,
    ''' 32B and 33 have their totals.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Turns the food voucher amount of concept 45 into deduction 53, taking a negative 45 as 0,
    ''' unless 53 is captured, in which case Cap1 is used as is. It reads 45's Total, so 45 must be
    ''' computed first.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("53").Capturado Then
                CONCEPTOS("53").Total = CONCEPTOS("53").Cap1
            Else
                If CONCEPTOS("45").Total < 0 Then
                    CONCEPTOS("53").Total = 0
                Else
                    CONCEPTOS("53").Total = CONCEPTOS("45").Total
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ' ---------------------------------------------------------------------------- PERSEPCIONES ----------------------------------------------------------------------------
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim TRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
            Dim CNCPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Only 10, 11 and EX10 are reset; 17, 18, EX17 and EX18 keep whatever they held when
            ' their concepts are not captured.
            CNCPTOS("10").Total = 0
            CNCPTOS("11").Total = 0
            CNCPTOS("EX10").Total = 0
            ' CUOTA doubles the cap when concept 10's captured hours reach 9 or more. IIf
            ' evaluates both branches and returns Object, converted to Integer here. The same
            ' CUOTA is used for 17 and 18.
            Dim CUOTA As Integer = IIf(CNCPTOS("10").Cap1 < 9, 1, 2)
            'Horas extras dobles
            If CNCPTOS("10").Capturado Then
                ' Cap1 holds hours and Cap2 an amount; when both or neither are nonzero, Total
                ' stays at the 0 set above. Example: daily wage 400 and 6 hours give 400 / 8 * 2 *
                ' 6 = 600.
                If CNCPTOS("10").Cap1 <> 0 And CNCPTOS("10").Cap2 = 0 Then
                    CNCPTOS("10").Total = TRABAJADOR.SueldoDiario / 8 * 2 * CNCPTOS("10").Cap1
                End If
                If CNCPTOS("10").Cap1 = 0 And CNCPTOS("10").Cap2 <> 0 Then
                    CNCPTOS("10").Total = CNCPTOS("10").Cap2
                End If

                ' The daily base is UMA or minimum wage by the concept's Exento_UMA flag: with
                ' UMA_Diario at 100 and CUOTA 1 the cap is 500.
                Dim Exento As Double = CDbl(IIf(CNCPTOS("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * CUOTA
                ' A daily wage at or below the minimum wage makes the whole amount exempt and adds
                ' nothing to PGR1.
                If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    CNCPTOS("EX10").Total = CNCPTOS("10").Total
                    CNCPTOS("10").Exento = CNCPTOS("10").Total
                    CNCPTOS("10").Gravado = CNCPTOS("10").Total - CNCPTOS("10").Exento
                ElseIf CNCPTOS("10").Total / 2 <= Exento Then
                    CNCPTOS("EX10").Total = CNCPTOS("10").Total / 2
                    CNCPTOS("PGR1").Total += CNCPTOS("10").Total / 2
                    CNCPTOS("10").Exento = CNCPTOS("10").Total / 2
                    CNCPTOS("10").Gravado = CNCPTOS("10").Total - CNCPTOS("10").Exento
                Else
                    CNCPTOS("EX10").Total = Exento
                    CNCPTOS("PGR1").Total += CNCPTOS("10").Total - Exento

                    CNCPTOS("10").Exento = Exento
                    CNCPTOS("10").Gravado = CNCPTOS("10").Total - CNCPTOS("10").Exento
                End If
            End If
            'Horas extras triples
            If CNCPTOS("11").Capturado Then
                ' Triple hours are priced from Cap1 alone: daily wage 400 and 2 hours give 400 / 8
                ' * 3 * 2 = 300, all of it taxable.
                CNCPTOS("11").Total = TRABAJADOR.SueldoDiario / 8 * 3 * CNCPTOS("11").Cap1
                CNCPTOS("PGR1").Total += CNCPTOS("11").Total
                CNCPTOS("11").Exento = 0
                CNCPTOS("11").Gravado = CNCPTOS("11").Total - CNCPTOS("11").Exento
            End If

            If CNCPTOS("17").Capturado Then
                If CNCPTOS("17").Cap1 <> 0 And CNCPTOS("17").Cap2 = 0 Then
                    ' For 17 and 18 Cap1 counts days, not hours: 2 days at a daily wage of 400
                    ' give 400 * 2 * 2 = 1600.
                    CNCPTOS("17").Total = TRABAJADOR.SueldoDiario * 2 * CNCPTOS("17").Cap1
                End If
                If CNCPTOS("17").Cap1 = 0 And CNCPTOS("17").Cap2 <> 0 Then
                    CNCPTOS("17").Total = CNCPTOS("17").Cap2
                End If

                Dim Exento As Double = CDbl(IIf(CNCPTOS("17").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * CUOTA
                If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    CNCPTOS("EX17").Total = CNCPTOS("17").Total
                    CNCPTOS("17").Exento = CNCPTOS("17").Total
                    CNCPTOS("17").Gravado = CNCPTOS("17").Total - CNCPTOS("17").Exento
                ElseIf CNCPTOS("17").Total / 2 + CNCPTOS("EX10").Total <= Exento Then
                    CNCPTOS("EX17").Total = CNCPTOS("17").Total / 2
                    CNCPTOS("PGR1").Total += CNCPTOS("17").Total / 2

                    CNCPTOS("17").Exento = CNCPTOS("17").Total / 2
                    CNCPTOS("17").Gravado = CNCPTOS("17").Total - CNCPTOS("17").Exento
                Else
                    ' Otherwise 17's exempt part is the cap left after EX10, and the rest of its
                    ' total goes to PGR1.
                    CNCPTOS("EX17").Total = Exento - CNCPTOS("EX10").Total
                    CNCPTOS("PGR1").Total += CNCPTOS("17").Total - (CNCPTOS("EX17").Total)

                    CNCPTOS("17").Exento = Exento - CNCPTOS("EX10").Total
                    CNCPTOS("17").Gravado = CNCPTOS("17").Total - CNCPTOS("17").Exento
                End If
            End If
            If CNCPTOS("18").Capturado Then
                If CNCPTOS("18").Cap1 <> 0 And CNCPTOS("18").Cap2 = 0 Then
                    CNCPTOS("18").Total = TRABAJADOR.SueldoDiario * 2 * CNCPTOS("18").Cap1
                End If
                If CNCPTOS("18").Cap1 = 0 And CNCPTOS("18").Cap2 <> 0 Then
                    CNCPTOS("18").Total = CNCPTOS("18").Cap2
                End If

                Dim Exento As Double = CDbl(IIf(CNCPTOS("18").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * CUOTA
                If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    CNCPTOS("EX18").Total = CNCPTOS("18").Total
                    CNCPTOS("18").Exento = CNCPTOS("18").Total
                    CNCPTOS("18").Gravado = CNCPTOS("18").Total - CNCPTOS("18").Exento
                Else
                    ' Concept 18 sees the cap left after both EX10 and EX17.
                    If CNCPTOS("18").Total / 2 + CNCPTOS("EX10").Total + CNCPTOS("EX17").Total <= Exento Then
                        CNCPTOS("EX18").Total = CNCPTOS("18").Total / 2
                        CNCPTOS("PGR1").Total += CNCPTOS("18").Total / 2

                        CNCPTOS("18").Exento = CNCPTOS("18").Total / 2
                        CNCPTOS("18").Gravado = CNCPTOS("18").Total - CNCPTOS("18").Exento
                    Else
                        CNCPTOS("EX18").Total = Exento - CNCPTOS("EX10").Total - CNCPTOS("EX17").Total
                        CNCPTOS("PGR1").Total += CNCPTOS("18").Total - (CNCPTOS("EX18").Total)

                        CNCPTOS("18").Exento = Exento - CNCPTOS("EX10").Total - CNCPTOS("EX17").Total
                        CNCPTOS("18").Gravado = CNCPTOS("18").Total - CNCPTOS("18").Exento
                    End If

                    ' The floor applies only to EX18; 18's Exento and Gravado keep the values set
                    ' above.
                    If CNCPTOS("EX18").Total <= 0 Then
                        CNCPTOS("EX18").Total = 0
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays Sunday premium as Sundays times daily wage times the PrimaDominical factor, exempting
    ''' up to one UMA or minimum wage per Sunday and adding the excess to PGR1. Sundays in Cap2
    ''' bypass the exclusion checks; Sundays in Cap1 are paid only after the worker passes the type,
    ''' department, position and rest-day checks.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Capturado True with both Cap1 and Cap2 zero passes this test but reaches neither
            ' branch, leaving 19 as it was.
            If CONCEPTOS("19").Cap1 <> 0 Or CONCEPTOS("19").Cap2 <> 0 Or CONCEPTOS("19").Capturado Then
                If CONCEPTOS("19").Cap2 <> 0 Then
                    ' Example: 2 Sundays, daily wage 500, factor 0.25 give 250; with an exempt
                    ' base of 100 the cap is 200, so EX19 is 200 and 50 goes to PGR1. At or under
                    ' the cap the whole premium is exempt.
                    CONCEPTOS("19").Total = CONCEPTOS("19").Cap2 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                    Dim Exento As Double = IIf(CONCEPTOS("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    If CONCEPTOS("19").Total > Exento * CONCEPTOS("19").Cap2 Then
                        CONCEPTOS("EX19").Total = Exento * CONCEPTOS("19").Cap2
                        CONCEPTOS("PGR1").Total += CONCEPTOS("19").Total - (Exento * CONCEPTOS("19").Cap2)

                        CONCEPTOS("19").Exento = Exento * CONCEPTOS("19").Cap2
                        CONCEPTOS("19").Gravado = CONCEPTOS("19").Total - CONCEPTOS("19").Exento
                    Else
                        CONCEPTOS("EX19").Total = CONCEPTOS("19").Total

                        CONCEPTOS("19").Exento = CONCEPTOS("19").Total
                        CONCEPTOS("19").Gravado = CONCEPTOS("19").Total - CONCEPTOS("19").Exento
                    End If
                Else
                    If CONCEPTOS("19").Cap1 <> 0 Then
                        ' Each code is matched between commas, as p_19 of the payroll does, so a
                        ' code never matches inside a longer one.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & TRABAJADOR.TipoTrabajador.Trim() & ",") Then
                            CONCEPTOS("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & TRABAJADOR.ClaveDepartamento.Trim() & ",") Then
                            CONCEPTOS("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & TRABAJADOR.ClavePuesto.Trim() & ",") Then
                            CONCEPTOS("19").Capturado = False
                            Exit Function
                        End If
                        ' A worker whose first or second rest day is DOMINGO is also excluded.
                        If TRABAJADOR.Descanso1.Trim() = "DOMINGO" Or TRABAJADOR.Descanso2.Trim() = "DOMINGO" Then
                            CONCEPTOS("19").Capturado = False
                            Exit Function
                        End If
                        CONCEPTOS("19").Total = CONCEPTOS("19").Cap1 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim Exento As Double = IIf(CONCEPTOS("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If CONCEPTOS("19").Total > Exento * CONCEPTOS("19").Cap1 Then
                            CONCEPTOS("EX19").Total = Exento * CONCEPTOS("19").Cap1
                            CONCEPTOS("PGR1").Total += (CONCEPTOS("19").Total - (Exento * CONCEPTOS("19").Cap1))

                            CONCEPTOS("19").Exento = Exento * CONCEPTOS("19").Cap1
                            CONCEPTOS("19").Gravado = CONCEPTOS("19").Total - CONCEPTOS("19").Exento
                        Else
                            CONCEPTOS("EX19").Total = CONCEPTOS("19").Total

                            CONCEPTOS("19").Exento = CONCEPTOS("19").Total
                            CONCEPTOS("19").Gravado = CONCEPTOS("19").Total - CONCEPTOS("19").Exento
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices the proportional vacation days of the settlement and publishes the day count two
    ''' ways: as DVAC and, when concept 21 carries no capture of its own, as 21's Cap1 with
    ''' Capturado set, so the vacation premium formula that runs later uses these days. Captured and
    ''' computed amounts are both fully taxable.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim CNCPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try
            If CNCPTOS("20A").Capturado Then
                If CNCPTOS("20A").Cap1 <> 0 Then
                    ' Cap1 captures days priced at the daily wage; with Cap1 zero, Cap2 is taken
                    ' as the amount, and a zero Cap2 yields 0. The captured Cap1 is what later
                    ' goes to DVAC and to 21.
                    CNCPTOS("20A").Total = CNCPTOS("20A").Cap1 * TRABAJADOR.SueldoDiario
                Else
                    CNCPTOS("20A").Total = CNCPTOS("20A").Cap2
                End If
                CNCPTOS("20A").Exento = 0
                CNCPTOS("20A").Gravado = CNCPTOS("20A").Total - CNCPTOS("20A").Exento
            Else
                ' Settlements other than F09 accrue the yearly vacation entitlement day by day
                ' since the last anniversary; F09 reads a factor table by years of service
                ' instead.
                If mFINIQUITO.ClaveFiniquito.Trim() <> "F09" Then
                    Dim DIAS_VIGENCIA As Double = 0

                    Dim DIAS_TRABAJADOS As Integer
                    Dim PREST_VACACIONES_DIA As Double
                    Dim VAR_AUX_DIAS As Double
                    Dim ANIVERSARIO As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                    ' If the leaving date falls before the anniversary returned, the count starts
                    ' one year earlier. Both ends are included: an anniversary 183 days before the
                    ' leaving date gives 184 days.
                    If mFINIQUITO.FechaBaja < ANIVERSARIO Then ANIVERSARIO = DateAdd(DateInterval.Year, -1, ANIVERSARIO)
                    DIAS_TRABAJADOS = DateDiff(DateInterval.Day, ANIVERSARIO, mFINIQUITO.FechaBaja) + 1
                    ' With 12 days of yearly entitlement, 184 days give 12 / 365 * 184 ≈ 6.05
                    ' days, and at a daily wage of 400 an amount of about 2419.73. Cap1 keeps the
                    ' fractional days.
                    PREST_VACACIONES_DIA = TRABAJADOR.PrestacionVacaciones / 365
                    VAR_AUX_DIAS = DIAS_VIGENCIA
                    VAR_AUX_DIAS += (PREST_VACACIONES_DIA * DIAS_TRABAJADOS)
                    Dim VACACIONES_FACTOR As Double = VAR_AUX_DIAS * TRABAJADOR.SueldoDiario
                    Dim PRIMA_VACACIONES_TOTAL As Double = CNCPTOS("20A").Total
                    Dim PRIMA_VACACIONES_FACTOR As Double = TRABAJADOR.PrestacionPrimaVacacional / 100

                    CNCPTOS("20A").Cap1 = VAR_AUX_DIAS
                    CNCPTOS("20A").Total = VACACIONES_FACTOR
                    CNCPTOS("20A").Exento = 0
                    CNCPTOS("20A").Gravado = CNCPTOS("20A").Total - CNCPTOS("20A").Exento
                Else
                    If mFINIQUITO.ClaveFiniquito.Trim() = "F09" Then
                        Dim Antiguedad As Integer

                        'Antigüedad
                        Antiguedad = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        ' Integer division turns days into whole years: 1001 days give 2. Anything
                        ' under a full year is raised to 1 so the factor lookup has a year to
                        ' match.
                        Antiguedad = Antiguedad \ 365
                        Antiguedad = Fix(Antiguedad)
                        If Antiguedad <= 0 Then Antiguedad = 1
                        Dim VACACIONES_FACTOR As Double = 0
                        Dim DATAROW As DataRow
                        Dim DT_VACACIONES As DataTable
                        ' Only the first row's VACACIONES_DIF is read, DBNull counting as 0, and a
                        ' Nothing table leaves the factor at 0 days. An empty table makes Rows(0)
                        ' throw, and the Catch then leaves DVAC and 21 untouched.
                        DT_VACACIONES = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", Antiguedad)
                        If DT_VACACIONES IsNot Nothing Then
                            DATAROW = DT_VACACIONES.Rows(0)
                            VACACIONES_FACTOR = IIf(Not IsDBNull(DATAROW("VACACIONES_DIF")), DATAROW("VACACIONES_DIF"), 0)
                        End If
                        CNCPTOS("20A").Cap1 = VACACIONES_FACTOR
                        CNCPTOS("20A").Total = VACACIONES_FACTOR * TRABAJADOR.SueldoDiario
                        CNCPTOS("20A").Exento = 0
                        CNCPTOS("20A").Gravado = CNCPTOS("20A").Total - CNCPTOS("20A").Exento

                    End If

                End If
            End If
            ' DVAC is written on every path that completes, including the captured one.
            mCONCEPTOS("DVAC").Total = CNCPTOS("20A").Cap1

            ' Concept 21 is seeded only when it has no Cap3, no Cap1 and no capture flag; setting
            ' Capturado True here sends p_21_PRIMA_VACACIONAL_FIN_ down its captured branch.
            If mCONCEPTOS("21").Cap3 = 0 And mCONCEPTOS("21").Capturado = False Then
                If mCONCEPTOS("21").Cap1 = 0 And mCONCEPTOS("21").Capturado = False Then
                    mCONCEPTOS("21").Cap1 = CNCPTOS("20A").Cap1
                    mCONCEPTOS("21").Capturado = True
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the vacation balance still owed: captured days from Cap1, or, when the settlement's
    ''' PagaVac is SI, the SALDO of the worker's first row in gdtVACACIONESSALDOS. The day count is
    ''' priced at the daily wage and is fully taxable.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim CNCPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim FINIQUITO As FINIQUITOS.CLS_FINIQUITO = mFINIQUITO

            Dim drVac As DataRow()
            ' DVAC is an Integer, so a fractional captured Cap1 is rounded to whole days on
            ' assignment.
            Dim DVAC As Integer = 0 'Dias de vacaciones totales a pagar
            Dim PRESTACION As Integer = 0
            Dim DURACION As Integer = 0

            If CNCPTOS("20B").Capturado Then
                DVAC = CNCPTOS("20B").Cap1
            ElseIf FINIQUITO.PagaVac = "SI" Then
                ' Only the first row matching the worker key is used; CInt rounds its SALDO,
                ' PRESTACION and DURACION to whole numbers.
                drVac = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & FINIQUITO.ClaveTrabajador & "'")
                If drVac.Length > 0 Then
                    DVAC = CInt(drVac(0)("SALDO"))
                    PRESTACION = CInt(drVac(0)("PRESTACION"))
                    DURACION = CInt(drVac(0)("DURACION"))
                    CNCPTOS("20B").Cap1 = DVAC
                    CNCPTOS("20B").Cap2 = PRESTACION
                    CNCPTOS("20B").Cap3 = DURACION
                End If
            End If
            ' These writes run on every path, so a captured 20B ends with Cap2 and Cap3 at 0, and
            ' a worker with no balance row or a PagaVac other than SI ends with 0 days and a Total
            ' of 0.
            CNCPTOS("20B").Cap1 = DVAC
            CNCPTOS("20B").Cap2 = PRESTACION
            CNCPTOS("20B").Cap3 = DURACION
            CNCPTOS("20B").Total = DVAC * TRABAJADOR.SueldoDiario
            CNCPTOS("20B").Exento = 0
            CNCPTOS("20B").Gravado = CNCPTOS("20B").Total
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Chooses between the inherited captured and proportional prima vacacional formulas. A nonzero
    ''' Cap3 counts as a capture too; before the captured path runs, Cap2 is replaced with the
    ''' worker's f_pvaca.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CNCPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CNCPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            If CNCPTOS("21").Capturado Or CNCPTOS("21").Cap3 <> 0 Then
                CNCPTOS("21").Cap2 = TRABAJADOR.f_pvaca
                p_21_PRIMA_VACACIONAL_CAPTURADA_(TRABAJADOR, PERIODO, CNCPTOS, CNCPTOSANUALES)
            Else
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(TRABAJADOR, PERIODO, CNCPTOS, CNCPTOSANUALES)
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the year-end bonus of the settlement and splits it into exempt and taxable parts.
    ''' The bonus is captured (Cap1 amount first, then Cap2) or prorated over the days of the
    ''' leaving year, and the exempt cap of 30 days of UMA or minimum wage is reduced by what was
    ''' already exempt this year. It sets Exento, Gravado and EX30 but does not add to PGR1.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim TRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("30").Capturado Then
                If CONCEPTOS("30").Cap1 <> 0 Then
                    CONCEPTOS("30").Total = CONCEPTOS("30").Cap1
                ElseIf CONCEPTOS("30").Cap2 <> 0 Then
                    CONCEPTOS("30").Total = CONCEPTOS("30").Cap2
                Else
                    CONCEPTOS("30").Total = 0
                End If
            Else
                'Si no calculamos el aguinaldo proporcional
                Dim PREST_AGUIN_DIA, TOTAL As Double
                Dim VAR_AUX_DIAS, DIAS_TRABAJADOS As Integer

                'Dias trabajados este año
                Dim FECHA_INICIO_ANO As Date = CDate("01/01/" & mFINIQUITO.FechaBaja.Year.ToString)
                If mFINIQUITO.FechaIngreso >= FECHA_INICIO_ANO Then
                    FECHA_INICIO_ANO = mFINIQUITO.FechaIngreso
                End If
                Dim dtAUSENTISMOS As DataTable
                Dim Condicion As String
                Dim DIAS_AUSENTISMO As Integer = 0
                Dim DIAS_INCAP As Integer = 0
                dtAUSENTISMOS = TRABAJADOR.GetAusentismos()
                If dtAUSENTISMOS IsNot Nothing Then
                    ' Absences of types F, P, X and S in the span reduce the days, one per record,
                    ' as do the worker's incapacity rows in gdtINCAPACIDADES.
                    Condicion = "(fecha_ausentismo>=#" & Format(FECHA_INICIO_ANO, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                    DIAS_AUSENTISMO = dtAUSENTISMOS.Select(Condicion).Length
                End If
                If gdtINCAPACIDADES IsNot Nothing Then
                    Condicion = "(CLAVE_TRABAJADOR = '" & TRABAJADOR.Clave & "') and (fecha>='" & Format(FECHA_INICIO_ANO, "dd/MM/yyyy") & "' and fecha<='" & Format(mFINIQUITO.FechaBaja, "dd/MM/yyyy") & "')"
                    DIAS_INCAP = gdtINCAPACIDADES.Select(Condicion).Length
                End If
                ' Days from the start to the leaving date, both included, less those absences: 180
                ' days with a yearly entitlement of 15 and a daily wage of 400 give 15 / 365 * 180
                ' ≈ 7.40 days and ≈ 2958.90.
                VAR_AUX_DIAS = DateDiff(DateInterval.Day, FECHA_INICIO_ANO, mFINIQUITO.FechaBaja) + 1 - (DIAS_AUSENTISMO + DIAS_INCAP)

                'Prestacion de aguinaldo por año
                PREST_AGUIN_DIA = TRABAJADOR.PrestacionAguinaldo / 365
                DIAS_TRABAJADOS = VAR_AUX_DIAS 'Dias trabajados
                TOTAL = PREST_AGUIN_DIA * DIAS_TRABAJADOS * TRABAJADOR.SueldoDiario

                ' Cap1 keeps the bonus days rather than the amount.
                CONCEPTOS("30").Cap1 = PREST_AGUIN_DIA * DIAS_TRABAJADOS
                CONCEPTOS("30").Total = TOTAL
            End If

            ' Example: with UMA_Diario at 100 the cap is 3000; 1000 already exempt this year
            ' leaves 2000, so a bonus of 2958.90 has 2000 exempt and 958.90 taxable. A cap used up
            ' by earlier exemptions becomes 0 and the whole bonus is taxable.
            Dim TOPE_EXENTO_EX30 As Double = IIf(CONCEPTOS("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            'Restamos lo exento acumulado de empleos anteriores.
            TOPE_EXENTO_EX30 = TOPE_EXENTO_EX30 - mANUALES("EX30").AcumuladoAnual
            TOPE_EXENTO_EX30 = IIf(TOPE_EXENTO_EX30 < 0, 0, TOPE_EXENTO_EX30)
            ' When the total equals the cap exactly, the whole total is exempt.
            If CONCEPTOS("30").Total > TOPE_EXENTO_EX30 And TOPE_EXENTO_EX30 > 0 Then
                CONCEPTOS("EX30").Total = TOPE_EXENTO_EX30
                CONCEPTOS("30").Exento = TOPE_EXENTO_EX30
                CONCEPTOS("30").Gravado = CONCEPTOS("30").Total - CONCEPTOS("30").Exento
            ElseIf CONCEPTOS("30").Total <= TOPE_EXENTO_EX30 And TOPE_EXENTO_EX30 > 0 Then
                CONCEPTOS("EX30").Total = CONCEPTOS("30").Total
                CONCEPTOS("30").Exento = CONCEPTOS("30").Total
                CONCEPTOS("30").Gravado = CONCEPTOS("30").Total - CONCEPTOS("30").Exento
            ElseIf TOPE_EXENTO_EX30 = 0 Then
                CONCEPTOS("EX30").Total = 0
                CONCEPTOS("30").Exento = 0
                CONCEPTOS("30").Gravado = CONCEPTOS("30").Total - CONCEPTOS("30").Exento

            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the severance payment 32. Captured: Cap1 days at the daily wage, else Cap2 as amount.
    ''' Otherwise the settlement supplies it, checked in order: a fixed amount, months counted as 30
    ''' days, or days; Cap1 ends up holding the equivalent days. Example: 3 months at a daily wage
    ''' of 400 give Cap1 90 and Total 36000. When none of the three is set, 32 keeps its earlier
    ''' values. No exempt or taxable split is made here.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            If mCONCEPTOS("32").Capturado Then
                If mCONCEPTOS("32").Cap1 <> 0 Then
                    mCONCEPTOS("32").Total = mCONCEPTOS("32").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS("32").Cap2 <> 0 Then
                    mCONCEPTOS("32").Total = mCONCEPTOS("32").Cap2
                Else
                    mCONCEPTOS("32").Total = 0
                End If
            Else
                If mFINIQUITO.IndemnizacionMonto <> 0 Then
                    ' For a fixed amount the days come from dividing by the daily wage: 12000 at
                    ' 400 gives 30.
                    mCONCEPTOS("32").Cap1 = mFINIQUITO.IndemnizacionMonto / mTRABAJADOR.SueldoDiario
                    mCONCEPTOS("32").Total = mFINIQUITO.IndemnizacionMonto
                ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                    mCONCEPTOS("32").Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                    mCONCEPTOS("32").Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                    mCONCEPTOS("32").Cap1 = mFINIQUITO.IndeminizacionDias
                    mCONCEPTOS("32").Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("p_32_GRATIFICACION_RETIRO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets 32A from capture or, for an F03 settlement or a worker with 15 or more years of
    ''' Antiguedad, from a years-of-service factor; both conditions run the same computation, so
    ''' meeting both gives the same result. A settlement meeting neither leaves Total unchanged. The
    ''' last two lines mark the total fully taxable on every path.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim Exento As Double = IIf(mCONCEPTOS("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            If mCONCEPTOS("32A").Capturado Then
                If mCONCEPTOS("32A").Cap1 <> 0 Then
                    mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1
                ElseIf mCONCEPTOS("32A").Cap2 <> 0 Then
                    mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap2
                Else
                    mCONCEPTOS("32A").Total = 0
                End If
            Else
                Dim Factor As Double
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    Factor = mFINIQUITO.AntiguedadDias
                    Factor /= 365

                    ' Years are rounded up when the fraction is 0.49 or more, otherwise kept with
                    ' their fraction: 2010 days give 5.51 and become 6, while 2000 days give 5.48
                    ' and stay 5.48.
                    If Factor - CDbl(Fix(Factor)) >= 0.49 Then
                        Factor = Fix(Factor) + 1
                    Else
                        Factor = mFINIQUITO.AntiguedadDias / 365
                    End If

                    ' Cap1 is the factor times the worker's Antiguedad times 365, and Total prices
                    ' Cap1 at the daily wage.
                    mCONCEPTOS("32A").Cap1 = Factor * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1
                End If

                If mTRABAJADOR.Antiguedad >= 15 Then
                    Factor = mFINIQUITO.AntiguedadDias
                    Factor /= 365

                    If Factor - CDbl(Fix(Factor)) >= 0.49 Then
                        Factor = Fix(Factor) + 1
                    Else
                        Factor = mFINIQUITO.AntiguedadDias / 365
                    End If

                    mCONCEPTOS("32A").Cap1 = Factor * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1
                End If
            End If
            mCONCEPTOS("32A").Exento = 0
            mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a capture changes 32B: its Cap1 becomes the Total. Without a capture the Total stays as
    ''' it was, and no exempt or taxable split is set here.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Se captura el monto a pagar
            If mCONCEPTOS("32B").Capturado Then
                mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Seniority premium, priced at the daily wage capped at twice UMA or minimum wage, chosen by
    ''' AplicaUma being SI. Not captured: the settlement's PrimaAntiguedad goes to Cap1 and the
    ''' total is base times PrimaAntiguedad times the worker's Antiguedad. Example: daily wage 500
    ''' with UMA_Diario at 100 gives a base of 200; 12 and 5 give 200 * 12 * 5 = 12000. Captured:
    ''' Cap1 days at the same capped base, or Cap2 as amount.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim UMA_Diario As Double = IIf(mCONCEPTOS("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            If mCONCEPTOS("33").Capturado Then
                If mCONCEPTOS("33").Cap1 <> 0 Then
                    If mTRABAJADOR.SueldoDiario > UMA_Diario * 2 Then
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * (UMA_Diario * 2)
                    Else
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS("33").Cap2 <> 0 Then
                    mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap2
                Else
                    mCONCEPTOS("33").Total = 0
                End If
            Else
                If mTRABAJADOR.SueldoDiario > UMA_Diario * 2 Then
                    mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS("33").Total = UMA_Diario * 2 * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                Else
                    mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Punctuality bonus 40B: a capture sets the total from Cap1; either way the current Total is
    ''' added to PGR1 and marked fully taxable, so an uncaptured 40B contributes whatever another
    ''' formula, such as p_41C_PREMIO_ASISTENCIA_CC_FIN_, left in it.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("40B").Capturado Then
                CONCEPTOS("40B").Total = CONCEPTOS("40B").Cap1
            End If
            CONCEPTOS("PGR1").Total += CONCEPTOS("40B").Total

            CONCEPTOS("40B").Exento = 0
            CONCEPTOS("40B").Gravado = CONCEPTOS("40B").Total - CONCEPTOS("40B").Exento
            GoTo Fin
Fin:        'Finalizo la formula
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function

    'Premio de asistencia
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("41A").Capturado Then
                If CONCEPTOS("41A").Cap2 <> 0 Then
                    CONCEPTOS("41A").Total = CONCEPTOS("41A").Cap2
                Else
                    CONCEPTOS("41A").Total = CONCEPTOS("41A").Cap1
                End If
                CONCEPTOS("53E").Total = CONCEPTOS("41A").Total
            End If
            CONCEPTOS("PGR1").Total += CONCEPTOS("41A").Total
            CONCEPTOS("41A").Exento = 0
            CONCEPTOS("41A").Gravado = CONCEPTOS("41A").Total - CONCEPTOS("41A").Exento
            GoTo Fin
Fin:        'Finalizo la formula
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Attendance bonus 41C: a capture prices Cap1 days at the daily wage and copies the amount
    ''' into 40B as fully taxable. PGR1 receives 41C's Total here; 40B's copy reaches PGR1 only if
    ''' p_40B_PREMIO_PUNTUALIDAD_A_FIN_ runs afterwards.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            If CONCEPTOS("41C").Capturado Then
                CONCEPTOS("41C").Total = CONCEPTOS("41C").Cap1 * TRABAJADOR.SueldoDiario
                CONCEPTOS("40B").Total = CONCEPTOS("41C").Total
                CONCEPTOS("40B").Exento = 0
                CONCEPTOS("40B").Gravado = CONCEPTOS("40B").Total - CONCEPTOS("40B").Exento
            End If
            CONCEPTOS("PGR1").Total += CONCEPTOS("41C").Total
            CONCEPTOS("41C").Exento = 0
            CONCEPTOS("41C").Gravado = CONCEPTOS("41C").Total - CONCEPTOS("41C").Exento
            GoTo Fin
Fin:        'Finalizo la formula
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function

    ' ----------------------------------------

    '-----------Modificacion Finiquitos.
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS("44")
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
                    mCONCEPTOS("EX44").Total = .Exento
                Else
                    If mSALDOS("54") IsNot Nothing Then
                        'En este caso se esta considerando en el caso de que sea saldo positivo (+) que al empleado se le debe dar y va a liquidacion.
                        'Cuando sea saldo negativo(-)
                        'Entonces se le toma asi mismo en la liquidacion y/o pago.
                        .Total = mSALDOS("54").Saldo
                        .Exento = mSALDOS("54").Saldo 'Lo deja exento ya que no se le hace saldo a favor del empleado y tampoco se le cobra lo que se le presto
                    End If
                    'Se le suma al monto dado a favor del trabajador los intereses pagados por la cuenta bancaria personal.
                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total
                    mCONCEPTOS("EX44").Total = .Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same payout for the company fund 44A, from balance 54A plus concept 42; its exempt amount is
    ''' added to EX44, which then holds both funds.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS("44A")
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
                    mCONCEPTOS("EX44").Total += .Exento
                Else

                    If mSALDOS("54A") IsNot Nothing Then
                        'En este caso se esta considerando en el caso de que sea saldo positivo (+) que al empleado se le debe dar y va a liquidacion.
                        'Cuando sea saldo negativo(-)
                        'Entonces se le toma asi mismo en la liquidacion y/o pago.
                        .Total = mSALDOS("54A").Saldo
                        .Exento = mSALDOS("54A").Saldo 'Lo deja exento ya que no se le hace saldo a favor del empleado y tampoco se le cobra lo que se le presto
                    End If
                    'Se le suma al monto dado a favor del trabajador los intereses pagados por la cuenta bancaria personal.
                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total
                    mCONCEPTOS("EX44").Total += .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes food vouchers 45 for the settlement days and splits them against a monthly exempt
    ''' cap prorated by those days. Days are DNOM when nonzero, otherwise DVIG, plus SEPD and DPEND,
    ''' so those day counters must be set first. The exempt part goes to EX49 and EXEN and the rest
    ''' of 45's Total to PGR1.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Declared before Try so the Catch can show the worker key.
        Dim TRABAJADOR As CLS_TRABAJADORc = Nothing
        Try
            Dim PERIODO As CLS_PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR
            Dim mANUALS As CLS_COLLECTION_CONCEPTOS = mANUALES
            CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(TRABAJADOR.Clave.Trim, PERIODO.Ejercicio, PERIODO.MesAcumula)
            CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(TRABAJADOR.Clave.Trim, PERIODO.Ejercicio, PERIODO.MesAcumula)
            Dim DIAS_NOMINA As Integer
            ' When both DVIG and DNOM are 0 no branch runs and DIAS_NOMINA stays 0 before SEPD and
            ' DPEND are added.
            If mCONCEPTOS("DVIG").Total <> 0 And mCONCEPTOS("DNOM").Total = 0 Then
                DIAS_NOMINA = mCONCEPTOS("DVIG").Total
            ElseIf mCONCEPTOS("DVIG").Total = 0 And mCONCEPTOS("DNOM").Total <> 0 Then
                DIAS_NOMINA = mCONCEPTOS("DNOM").Total
            ElseIf mCONCEPTOS("DVIG").Total <> 0 And mCONCEPTOS("DNOM").Total <> 0 Then
                DIAS_NOMINA = mCONCEPTOS("DNOM").Total
            End If
            DIAS_NOMINA = DIAS_NOMINA + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total

            Dim TOPE_EXENTO_EX49 As Double
            ' The cap is 30 days of UMA or minimum wage prorated per payroll day: with UMA_Diario
            ' at 100 and 15 days, 3000 / 30 * 15 = 1500.
            TOPE_EXENTO_EX49 = CDbl(IIf(mCONCEPTOS("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30
            TOPE_EXENTO_EX49 = TOPE_EXENTO_EX49 / 30 * DIAS_NOMINA

            Dim TOTAL As Double = 0
            mCONCEPTOS("45").Total = TOTAL
            If mCONCEPTOS("45").Capturado Then
                TOTAL = mCONCEPTOS("45").Cap1
            Else
                Dim FACTOR As Double
                ' Worker types starting with S use ValesDespensaSp, all others ValesDespensaCp, as
                ' a fraction of wage times days: 400 * 15 * 0.1 = 600 for a factor of 0.1.
                If Mid(TRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "S" Then
                    FACTOR = gPARAMS02.ValesDespensaSp
                Else
                    FACTOR = gPARAMS02.ValesDespensaCp
                End If

                TOTAL = TRABAJADOR.SueldoDiario * DIAS_NOMINA * FACTOR

            End If

            mCONCEPTOS("45").Total = TOTAL
            ' A nonzero Cap2 or a zero total skips the split, leaving EX49, EXEN and PGR1
            ' unchanged.
            If TOTAL <> 0 And mCONCEPTOS("45").Cap2 = 0 Then
                If TOPE_EXENTO_EX49 > 0 Then
                    If TOTAL + mANUALS("45").AcumuladoMensual > TOPE_EXENTO_EX49 Then
                        TOTAL = TOPE_EXENTO_EX49
                    End If
                End If

                ' A fraction above .5 rounds up and exactly .5 rounds down: 600.5 gives 600, 600.6
                ' gives 601.
                If (TOTAL - CDbl(Fix(TOTAL))) > 0.5 Then
                    TOTAL = Fix(TOTAL) + 1
                Else
                    TOTAL = Fix(TOTAL)
                End If
                ' The exempt part is 45's Total while it plus this month's accumulated 45 stays
                ' within the cap, else the cap: a Total of 1000 with 400 accumulated fits under
                ' 1500, so 1000 is exempt and nothing is added to PGR1.
                Dim TOTAL_EXENTO As Double = IIf(mCONCEPTOS("45").Total + mANUALS("45").AcumuladoMensual <= TOPE_EXENTO_EX49, mCONCEPTOS("45").Total, TOPE_EXENTO_EX49)

                mCONCEPTOS("EX49").Total = TOTAL_EXENTO
                mCONCEPTOS("EXEN").Total += mCONCEPTOS("EX49").Total
                mCONCEPTOS("PGR1").Total += mCONCEPTOS("45").Total - mCONCEPTOS("EX49").Total

                ' The split is recorded on concept 49's Exento and Gravado, using 49's own Total.
                mCONCEPTOS("49").Exento = TOTAL_EXENTO
                mCONCEPTOS("49").Gravado = mCONCEPTOS("49").Total - mCONCEPTOS("49").Exento
            End If

            GoTo Fin
Fin:
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN " & TRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the voucher complement 45A, which is fully taxable and added to PGR1. Only a
    ''' capture sets an amount: Cap2 as amount, or Cap1 as a monthly amount prorated by the
    ''' settlement days and capped at 30 days of UMA or minimum wage rounded to whole units. Without
    ''' a capture the Total stays 0 from the reset.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim PERIODO As CLS_PERIODO = mPERIODO
            CONCEPTOS("45A").Total = 0
            TRABAJADOR.LoadKardexBasico()
            Dim DiasTotalesMes As Double = DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))

            ' Settlement days are DVIG + DVAC + SEPD + DPEND - DAUS + DIASO: 14 + 2 + 0 + 0 - 1 +
            ' 0 = 15, so a Cap1 of 900 gives 900 / 30 * 15 = 450.
            Dim DIAS_NOMINA As Double = CONCEPTOS("DVIG").Total + CONCEPTOS("DVAC").Total + CONCEPTOS("SEPD").Total + CONCEPTOS("DPEND").Total
            DIAS_NOMINA = DIAS_NOMINA - CONCEPTOS("DAUS").Total
            DIAS_NOMINA = DIAS_NOMINA + CONCEPTOS("DIASO").Total

            Dim DIAS_NOMINA_ACUMULADO As Double = ANUALES("DVIG").AcumuladoMensual + ANUALES("DVAC").AcumuladoMensual + ANUALES("SEPD").AcumuladoMensual + ANUALES("DPEND").AcumuladoMensual
            DIAS_NOMINA_ACUMULADO = DIAS_NOMINA_ACUMULADO - ANUALES("DAUS").AcumuladoMensual
            DIAS_NOMINA_ACUMULADO = DIAS_NOMINA_ACUMULADO + ANUALES("DIASO").AcumuladoMensual
            Dim TOPE_EXENTO_EX49 As Double = CDbl(IIf(CONCEPTOS("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30
            TOPE_EXENTO_EX49 = Math.Round(TOPE_EXENTO_EX49, 0)
            If CONCEPTOS("45A").Capturado Then
                If CONCEPTOS("45A").Cap2 <> 0 Then
                    CONCEPTOS("45A").Total = CONCEPTOS("45A").Cap2
                Else

                    CONCEPTOS("45A").Total = CONCEPTOS("45A").Cap1 / 30 * DIAS_NOMINA
                    If CONCEPTOS("45A").Total > TOPE_EXENTO_EX49 Then
                        CONCEPTOS("45A").Total = TOPE_EXENTO_EX49
                    End If
                End If
            End If

            CONCEPTOS("PGR1").Total += CONCEPTOS("45A").Total

            CONCEPTOS("45A").Exento = 0
            CONCEPTOS("45A").Gravado = CONCEPTOS("45A").Total - CONCEPTOS("45A").Exento
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays out the savings bank 49Y from Cap1 when captured, else from balance 64; with neither,
    ''' the Total is unchanged.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS("49Y")
                If .Capturado Then
                    .Total = .Cap1
                ElseIf mSALDOS("64") IsNot Nothing Then
                    .Total = mSALDOS("64").Saldo
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Interest 49Z comes only from capture; otherwise the Total is unchanged.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS("49Z")
                If .Capturado Then
                    .Total = .Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function

    ' ---------------------------------------------------------------------------- DEDUCCIONES -----------------------------------------------------------------------------
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean)
        Try
            Call CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction 54B returns the savings funds: captured, the first nonzero of Cap1 to Cap3;
    ''' otherwise balance 54 plus balance 54A plus twice the Total of 42, less what 54B already
    ''' deducted this year. Example: 5000 + 5000 + 2 * 200 - 1000 = 9400. With no entry for 54 and
    ''' no capture, 54B keeps its Total.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim ACUMULADO As Double = mANUALES("54B").AcumuladoAnual
            Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("54B")
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap1 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            ElseIf mSALDOS("54") IsNot Nothing Then
                CONCEPTO.Total = mSALDOS("54").Saldo + mSALDOS("54A").Saldo + CONCEPTOS("42").Total * 2 - ACUMULADO
            End If
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Union dues 58: a capture sets Cap1 as the amount; otherwise only workers with
    ''' CategoriaFactor S and a nonzero DVIG pay, either the fixed CuotaSindicalMonto when nonzero
    ''' or 3% of the daily wage for DVIG + DPEND - DAUS days. Example: 400 * 0.03 * 14 = 168.
    ''' Everyone else ends with 0 from the reset.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim tot_30 As Double
            Dim BaseCot As Double
            Dim cs_porcenta As Double
            Dim UMA As Double
            UMA = IIf(CONCEPTOS("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            tot_30 = 0
            CONCEPTOS("58").Total = 0
            'Capturado
            If CONCEPTOS("58").Capturado Then
                CONCEPTOS("58").Total = CONCEPTOS("58").Cap1
            Else
                If CONCEPTOS("DVIG").Total <> 0 Then
                    If TRABAJADOR.CategoriaFactor.Trim() = "S" And gPARAMS02.CuotaSindicalMonto <> 0 Then
                        CONCEPTOS("58").Total = gPARAMS02.CuotaSindicalMonto
                    ElseIf TRABAJADOR.CategoriaFactor.Trim() = "S" Then
                        Dim DIAS_VIGENCIA As Double
                        DIAS_VIGENCIA = (CONCEPTOS("DVIG").Total + CONCEPTOS("DPEND").Total) - CONCEPTOS("DAUS").Total

                        CONCEPTOS("58").Total = TRABAJADOR.SueldoDiario * 0.03 * DIAS_VIGENCIA
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Deduction 58A applies only to companies 009 and 012, CategoriaFactor S and at least one DNOM
    ''' day. Without a capture it tops the month's deductions up to 69: 40 already deducted this
    ''' month gives 29, and 69 or more leaves Total unchanged.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            If TRABAJADOR.ClaveCompania.Trim = "009" Or TRABAJADOR.ClaveCompania.Trim = "012" Then
                If TRABAJADOR.CategoriaFactor.Trim() = "S" And CONCEPTOS("DNOM").Total >= 1 Then
                    If CONCEPTOS("58A").Capturado Then
                        CONCEPTOS("58A").Total = CONCEPTOS("58A").Cap1
                    Else
                        If ANUALES("58A").AcumuladoMensual < 69 Then
                            CONCEPTOS("58A").Total = 69 - ANUALES("58A").AcumuladoMensual
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as 58A with a monthly ceiling of 5: 2 already deducted gives 3.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            If TRABAJADOR.ClaveCompania.Trim = "009" Or TRABAJADOR.ClaveCompania.Trim = "012" Then
                If TRABAJADOR.CategoriaFactor.Trim() = "S" And CONCEPTOS("DNOM").Total >= 1 Then
                    If CONCEPTOS("58B").Capturado Then
                        CONCEPTOS("58B").Total = CONCEPTOS("58B").Cap1
                    Else
                        If ANUALES("58B").AcumuladoMensual < 5 Then
                            CONCEPTOS("58B").Total = 5 - ANUALES("58B").AcumuladoMensual
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Housing insurance 66 is charged only while the housing credit 56 has a Total, so the 56
    ''' formula must run first. Without a capture it tops the bimonthly accumulated amount up to
    ''' PolizaSeguroInfonavit; once that is reached, or with no credit, 66 is 0.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            'Seguro de vivienda: solo si hay descuento de credito de vivienda
            If CONCEPTOS("56").Total <> 0 Then
                If CONCEPTOS("66").Capturado Then
                    CONCEPTOS("66").Total = CONCEPTOS("66").Cap1
                ElseIf ANUALES("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                    CONCEPTOS("66").Total = gPARAMS02.PolizaSeguroInfonavit - ANUALES("66").AcumuladoBimestral
                Else
                    CONCEPTOS("66").Total = 0
                End If
            Else
                CONCEPTOS("66").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function


    ' ---------------------------------------------------------------------------- CONCEPTOS CALCULADOS -----------------------------------------------------------------------------
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim varfechaini As Date
            Dim varfechafin As Date
            Dim dtAUSENTISMOS As DataTable
            Dim Condicion As String
            Dim DIAS_AUSENTISMO As Integer = 0
            If CONCEPTOS("DINCAP").Capturado Then
                CONCEPTOS("DINCAP").Total = CONCEPTOS("DINCAP").Cap1
            Else
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    varfechaini = PERIODO.FechaCorteInicial
                    varfechafin = PERIODO.FechaCorteFinal
                Else
                    varfechaini = PERIODO.FechaInicial
                    varfechafin = PERIODO.FechaFinal
                End If
                If TRABAJADOR.FechaUltimoMov >= varfechaini And TRABAJADOR.FechaUltimoMov <= varfechafin Then
                    varfechaini = TRABAJADOR.FechaUltimoMov
                End If
                dtAUSENTISMOS = TRABAJADOR.GetAusentismos()
                If dtAUSENTISMOS IsNot Nothing Then
                    ' Both ends are included and each record counts as one day.
                    Condicion = "(fecha_ausentismo>=#" & Format(varfechaini, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(varfechafin, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"
                    DIAS_AUSENTISMO = dtAUSENTISMOS.Select(Condicion).Length
                End If
                CONCEPTOS("DINCAP").Total = DIAS_AUSENTISMO
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts unjustified absences only when PagoVigencia is NO, from the rows of gdtFALTAS whose
    ''' cve146 matches the worker key, capping the count at 6 for payroll type 1. With another
    ''' PagoVigencia and no capture, DIASF is left unchanged. The count is mirrored into Cap1.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim query As String
            Dim varfechaini As Date
            Dim varfechafin As Date
            Dim DIAS_FALTAS As Integer = 0
            If CONCEPTOS("DIASF").Capturado Then
                CONCEPTOS("DIASF").Total = CONCEPTOS("DIASF").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        varfechaini = PERIODO.FechaCorteInicial
                        varfechafin = PERIODO.FechaCorteFinal
                    Else
                        varfechaini = PERIODO.FechaInicial
                        varfechafin = PERIODO.FechaFinal
                    End If
                    If TRABAJADOR.FechaUltimoMov >= varfechaini And TRABAJADOR.FechaUltimoMov <= varfechafin Then
                        varfechaini = TRABAJADOR.FechaUltimoMov
                    End If
                    query = "(cve146='" & TRABAJADOR.Clave.Trim & "')"

                    DIAS_FALTAS = gdtFALTAS.Select(query).Length
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And DIAS_FALTAS > 6 Then
                        DIAS_FALTAS = 6
                    End If
                    CONCEPTOS("DIASF").Cap1 = DIAS_FALTAS
                    CONCEPTOS("DIASF").Total = DIAS_FALTAS
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

#Region "Prov"

    ''' <summary>
    ''' Runs the settlement formulas in a fixed order over one concept collection. Day counters come
    ''' first because the perception formulas read DVIG, DNOM, DVAC and DAUS; perceptions come
    ''' before the PERC, EXEN and PGR1 summaries, which in turn come before ISR and the other
    ''' deductions. Unlike the formulas it calls, it rethrows, so the caller learns the run failed.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As FINIQUITOS.CLS_FINIQUITO, LiqPrestamos As Boolean)
        Try
            c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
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
            ' The seventh-day counter applies only to periods whose category is SEMANAL.
            If mPERIODO.Categoria.Trim() = "SEMANAL" Then
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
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
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Overwrites the DVAC set by c_DVAC_DiasDeVacaciones and may seed concept 21's Cap1
            ' and Capturado, so it runs before p_21_PRIMA_VACACIONAL_.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' Runs after 32, 32A, 32B and 33 have their totals.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            ' 44 before 44A: 44 assigns EX44 and 44A adds to it.
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            ' Runs after the day counters it reads and before the summaries, since it adds to EXEN
            ' and PGR1.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'Conceptos relacionados con la formula de TOTA
            ' The summaries are computed here for the ISR at d_51 and again at the end, after
            ' deductions and provisions, for the final PERC and DEDU.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Housing credit and its insurance run only with days worked; d_66 reads the 56 total
            ' set by d_56.
            If mCONCEPTOS("DVIG").Total > 0 Then
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If
            d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            If mCONCEPTOS("DVIG").Total > 0 Then
                d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
            ' Throw without an argument keeps the original stack trace.
            Throw
        End Try
    End Sub

#End Region
End Class
